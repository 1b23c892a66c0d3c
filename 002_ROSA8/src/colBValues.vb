Option Strict Off
Option Explicit On
''' <summary>
''' The B values of one ion in a membrane (cMembrane.B_value_*_stream).
''' Reached by position from 1 or by key; an empty key adds without a key.
''' Bvalue hands out a new empty cBValue.
''' </summary>
Public Class colBValues
    Implements System.Collections.IEnumerable

    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cBValue, ByVal sKey As String)
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cBValue
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public ReadOnly Property Bvalue() As cBValue
        Get
            Bvalue = New cBValue
        End Get
    End Property

    Public Sub Remove(ByVal vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

End Class
