' Stand-in for C1 TrueDBGrid's Style class (namespace C1.Win.C1TrueDBGrid): the font and horizontal
' alignment the program sets on a display column (DisplayColumns(i).Style) or passes to
' AddCellStyle. The designer files create many Styles and assign them to the grid's style slots.
Public Class Style

    Private mFont As Font
    Private mAlignment As AlignHorzEnum
    ' The cell style of the column this Style belongs to, if any; changes are applied to it at once.
    Friend Target As DataGridViewCellStyle

    Public Property Font() As Font
        Get
            Return mFont
        End Get
        Set(ByVal value As Font)
            mFont = value
            If Target IsNot Nothing Then Target.Font = value
        End Set
    End Property

    Public Property HorizontalAlignment() As AlignHorzEnum
        Get
            Return mAlignment
        End Get
        Set(ByVal value As AlignHorzEnum)
            mAlignment = value
            If Target IsNot Nothing Then
                Select Case value
                    Case AlignHorzEnum.Near
                        Target.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Case AlignHorzEnum.Center
                        Target.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Case AlignHorzEnum.Far
                        Target.Alignment = DataGridViewContentAlignment.MiddleRight
                    Case Else
                        Target.Alignment = DataGridViewContentAlignment.NotSet
                End Select
            End If
        End Set
    End Property

End Class
