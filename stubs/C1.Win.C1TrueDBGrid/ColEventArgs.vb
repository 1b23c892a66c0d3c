' Stand-in for C1 TrueDBGrid's ColEventArgs (namespace C1.Win.C1TrueDBGrid), the argument of the
' AfterColUpdate event (handled in frmNewMain.FeedwaterInputs.vb, which reads ColIndex).
Public Class ColEventArgs
    Inherits EventArgs

    Private ReadOnly mColIndex As Integer

    Public Sub New(ByVal colIndex As Integer)
        mColIndex = colIndex
    End Sub

    ' Index of the edited column (its position in the bound DataTable).
    Public ReadOnly Property ColIndex() As Integer
        Get
            Return mColIndex
        End Get
    End Property

End Class
