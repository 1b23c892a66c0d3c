' Stand-in for the enumerations of C1 TrueDBGrid for WinForms (namespace C1.Win.C1TrueDBGrid) that
' the program names: in code (AlignHorzEnum.Far, AddCellStyle's flag) and in the designer files.

' Horizontal alignment of a column's cells (Style.HorizontalAlignment).
Public Enum AlignHorzEnum
    General = 0
    Near = 1
    Center = 2
    Far = 3
End Enum

' Which cells AddCellStyle applies to; the program passes 15, all cells.
<Flags()>
Public Enum CellStyleFlag
    AllCells = 15
End Enum

' Designer-only settings; stored by the grid.
Public Enum MarqueeEnum
    DottedCellBorder = 0
End Enum

Public Enum LineStyleEnum
    None = 0
    [Single] = 1
End Enum

Public Enum DirectionAfterEnterEnum
    MoveNone = 0
    MoveDown = 1
End Enum

Public Enum ExposeCellModeEnum
    ScrollOnSelect = 0
End Enum

Public Enum FlatModeEnum
    Standard = 0
End Enum
