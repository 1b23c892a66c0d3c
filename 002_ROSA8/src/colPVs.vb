Option Strict Off
Option Explicit On
''' <summary>
''' The pressure vessels of a stage (cStage.PressureVessels).
''' Reached by position from 1 or by key; an empty key adds without a key. A failed Add (a key
''' already there) is noted in EH.colMsg and leaves the collection as it was.
''' PVs hands out a new empty cPV.
''' </summary>
Public Class colPVs
    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cPV, ByVal sKey As String)
        On Error GoTo lb
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        Exit Sub
lb:
        EH.colMsg.Add("colPVs:Add: " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cPV
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property PVs() As cPV
        Get
            PVs = New cPV
        End Get
    End Property

End Class
