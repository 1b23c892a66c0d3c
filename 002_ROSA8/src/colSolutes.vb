Option Strict Off
Option Explicit On
''' <summary>
''' The solutes of a water (cWater.Impurities, cWater.SaturatedChems), reached by position from 1
''' or by key. sFrom names the caller; a failed Add (e.g. a duplicate key, as when a water is
''' copied onto one that already holds saturations) is noted in EH.colMsg with it and the solute
''' is not added. Solute hands out a new empty cSolute for the caller to fill and Add.
''' </summary>
Public Class colSolutes
    Implements System.Collections.IEnumerable

    Private mCol As New Collection

    Public Sub Add(ByVal oSolute As cSolute, ByVal sKey As String, ByVal sFrom As String)
        On Error GoTo lb
        mCol.Add(oSolute, sKey)
        Exit Sub
lb:
        EH.colMsg.Add("colSolutes:Add from " & sFrom & ": " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cSolute
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Short
        Get
            Count = mCol.Count
        End Get
    End Property

    Public ReadOnly Property Solute() As cSolute
        Get
            Solute = New cSolute
        End Get
    End Property

    Public Sub Remove(ByVal vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

End Class
