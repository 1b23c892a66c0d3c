' Stand-in for the COM class Scripting.FileSystemObject (Windows Script Runtime), which the program
' creates late-bound with CreateObject("Scripting.FileSystemObject") (cReport.vb SupportedLanguages).
' Only FileExists is called. Mono's CreateObject loads the .dll/.exe files of the program folder and
' takes the class whose ProgId attribute (or else full name) equals the requested ProgId.
<System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ' Callers pass Windows paths (StartupPath & "\" & name); on Linux the separator is "/".
    Public Function FileExists(ByVal FileSpec As String) As Boolean
        Return System.IO.File.Exists(FileSpec.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Function

End Class
