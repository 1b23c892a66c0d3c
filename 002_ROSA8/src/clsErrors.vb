Option Explicit On 

Public Class clsErrors
    Public colMsg As New Collection

    ''' <summary>
    ''' Every message goes into the collection. It is written to the log file only when not in
    ''' read-only mode. Example output: "*Exception in Calc: Overflow [#6]".
    ''' </summary>
    Public Sub LogError(ByVal E As ErrObject, ByVal sLocation As String)

        ''''''''''''''''''''''''''''''''''''''
        ' LogError - Builds description and
        ' writes to "log" file
        ''''''''''''''''''''''''''''''''''''''

        Dim sTemp As String

        'build error description
        sTemp = "*Exception in " & sLocation & ": " & Err.Description & " [#" & Err.Number & "]"

        'write to collection - can retrieve manually from immed. window if a bug occurs
        RosaMain.EH.colMsg.Add(sTemp)
        'write to "log" file
        If Not cState.bReadOnly Then
            PrintLine(RosaMain.LogFile, sTemp)
        End If

    End Sub
End Class
