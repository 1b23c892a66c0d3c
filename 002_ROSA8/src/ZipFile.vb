' Reads and writes project and configuration XML documents stored as zip archives through the
' PowerTCP Zip Archive type. The loaders unzip an archive's first entry into memory and load it
' into a caller-supplied XmlDocument. SaveProject stages the document in a temporary file and zips
' that, and CreateProject loads the template archive through LoadProject. Errors are caught by On
' Error handlers and reported through EH.
Imports Dart.PowerTCP.Zip
Imports System.IO
Imports System.Environment
Imports System.Xml.Schema
Friend Class ZipFile
    Private mvarXMLFile As String = System.Windows.Forms.Application.StartupPath & "\ROSAfile.xml"
    Private mvarProjectSchema As XmlSchemaCollection
    Private mvarCFGSchema As XmlSchemaCollection

    ''' <summary>
    ''' Loads both XDR schemas from the application folder; if the first Add fails, control jumps to
    ''' the handler and the CFG collection is never created.
    ''' </summary>
    Public Sub New()

        On Error GoTo Err_Handler

        mvarProjectSchema = New XmlSchemaCollection()
        mvarProjectSchema.Add("", System.Windows.Forms.Application.StartupPath & "\ROSAProjectv2.xdr")

        mvarCFGSchema = New XmlSchemaCollection()
        mvarCFGSchema.Add("", System.Windows.Forms.Application.StartupPath & "\ROSACFGv2.xdr")

        Exit Sub

Err_Handler:
        EH.LogError(Err, "cZipFile:New")

    End Sub

    ''' <summary>
    ''' Only archive item 0 is read; on failure the error is shown to the user before it is logged.
    ''' </summary>
    Public Sub LoadCFG(ByRef xDoc As Xml.XmlDocument, ByRef sFileName As String)
        Dim objStream As Stream

        Dim thisZip As New Dart.PowerTCP.Zip.Archive
        Dim thisMemStream As New MemoryStream

        On Error GoTo Err_Handler

        objStream = File.Open(sFileName, FileMode.Open, FileAccess.Read)

        thisZip.Open(objStream)
        thisZip.Item(0).Unzip(thisMemStream)
        ' Unzipping leaves the stream positioned after the written data; without rewinding, Load
        ' would start at the end and find no XML.
        thisMemStream.Position = 0
        xDoc.Load(thisMemStream)

        objStream.Close()
        thisMemStream.Close()
        Exit Sub
Err_Handler:
        If objStream IsNot Nothing Then objStream.Close()
        MessageBox.Show(Err.Description, "cZipFile:LoadCFG", MessageBoxButtons.OK, MessageBoxIcon.Error)
        EH.LogError(Err, "cZipFile:LoadCFG")
    End Sub

    Public Sub SaveProject(ByRef xDoc As Xml.XmlDocument, ByRef sFileName As String)
        Dim sTmpFile As String
        Dim MyZip As New Dart.PowerTCP.Zip.Archive

        On Error GoTo Err_Handler

        ' The archive item is built from a file path, so the document is first saved here; the
        ' temp subfolder must already exist.
        sTmpFile = Application.StartupPath & "\temp\ROSAfile.xml"
        xDoc.Save(sTmpFile)

        Dim MyItem As New Dart.PowerTCP.Zip.ArchiveItem(sTmpFile)
        MyZip.Add(MyItem)

        MyZip.Zip(sFileName)
        File.Delete(sTmpFile)
        Exit Sub
Err_Handler:
        EH.LogError(Err, "cZipFile:SaveProject")
    End Sub


    ''' <summary>
    ''' Same steps as LoadCFG, but reports success as True or False; Return True leaves before the
    ''' handler label.
    ''' </summary>
    Public Function LoadProject(ByRef xDoc As Xml.XmlDocument, ByRef sFileName As String)
        Dim objStream As Stream
        Dim thisZip As New Dart.PowerTCP.Zip.Archive
        Dim thisMemStream As New MemoryStream

        On Error GoTo Err_Handler

        objStream = File.Open(sFileName, FileMode.Open, FileAccess.Read)

        thisZip.Open(objStream)
        thisZip.Item(0).Unzip(thisMemStream)
        thisMemStream.Position = 0
        xDoc.Load(thisMemStream)

        objStream.Close()
        thisMemStream.Close()
        Return True

Err_Handler:
        EH.LogError(Err, "cZipFile:LoadProject")
        If objStream IsNot Nothing Then objStream.Close()
        MessageBox.Show(Err.Description, "ROSA File Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function


    ''' <summary>
    ''' Reverses a repeating-mask XOR: each element is XORed with the code of the next mask
    ''' character. With a three-character mask, nTemp runs 1, 2, 3, 1, so the fourth element reuses
    ''' the first character.
    ''' </summary>
    Private Function RecoverString(ByRef InpArray As Object, ByRef strMask As String) As String

        On Error GoTo Err_Handler

        Dim nIdx As Short
        Dim nKey As Short
        Dim nOutput As Short
        Dim nTemp As Short
        Dim sRet As String = ""
        Dim nDOC As Short
        Dim nDOM As Short
        Dim strTemp As String

        ' Find out dimensions of the array to decrypt
        nDOC = UBound(InpArray)
        nDOM = Len(strMask)

        ' Initialize temporarily Key index
        nTemp = 1

        For nIdx = LBound(InpArray) To nDOC
            ' Read one corresponding char from the Mask
            nKey = Asc(Mid(strMask, nTemp, 1))
            ' Reset temporarily Key index if needed
            nTemp = (nTemp Mod nDOM) + 1
            nOutput = InpArray(nIdx) Xor nKey
            ' Add corresponding character to the returning string
            sRet = sRet & Chr(nOutput)
        Next

        RecoverString = sRet

        Exit Function
Err_Handler:
        EH.colMsg.Add(Err.Description)
        RecoverString = strTemp

    End Function

    Public Function CreateProject() As System.Xml.XmlDocument

        On Error GoTo Err_Handler
        Dim xDoc As New Xml.XmlDocument
        ' LoadProject handles its own errors and returns False, which is not checked here, so xDoc
        ' is returned either way.
        LoadProject(xDoc, Application.StartupPath & "\template.rosa")
        Return xDoc

Err_Handler:
        EH.colMsg.Add(Err.Description)
        Exit Function
    End Function


End Class
