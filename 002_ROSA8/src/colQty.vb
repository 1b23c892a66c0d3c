Option Strict Off
Option Explicit On
''' <summary>
''' A unit list: one cQty per unit, reached by position from 1 (the position is the unit index).
''' Qty hands out a new empty cQty for the caller to fill and Add.
''' </summary>
Public Class colQty
    Private mCol As New Collection

    Public Sub Add(ByVal oQty As cQty)
        mCol.Add(oQty)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cQty
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public ReadOnly Property Qty() As cQty
        Get
            Qty = New cQty
        End Get
    End Property

End Class
