' Stand-in for the FarPoint Spread model enums (FarPoint.Win.Spread.Model), written for this project.
Namespace Model

    ''' <summary>How formulas are written; the program ends every sheet in A1 style.</summary>
    Public Enum ReferenceStyle
        A1 = 0
        R1C1 = 1
    End Enum

    ''' <summary>Which headers SaveExcel writes: BothCustomOnly writes header labels only where they were set.</summary>
    Public Enum IncludeHeaders
        None = 0
        BothCustomOnly = 3
    End Enum

End Namespace
