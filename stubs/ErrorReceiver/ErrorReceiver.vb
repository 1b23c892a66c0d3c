' Stand-in for the maker's error-report upload server, which receives the log that the crash dialog
' (frmErrorMgr) sends with WebClient.UploadFile to the /URLS/ErrorUpload address of urls.xml.
' Listens on localhost and saves each uploaded file of a multipart/form-data POST into a folder, as
' <time>_<file name>, with <time>_<file name>.txt beside it holding what came with it: the request
' line, the headers and any other form fields.
'   mono ErrorReceiver.exe [folder (default: received)] [prefix (default: http://localhost:8016/)]
Module ErrorReceiver

    Sub Main(ByVal args() As String)
        Dim sFolder As String = If(args.Length > 0, args(0), "received")
        Dim sPrefix As String = If(args.Length > 1, args(1), "http://localhost:8016/")
        Directory.CreateDirectory(sFolder)
        Dim oListener As New HttpListener
        oListener.Prefixes.Add(sPrefix)
        oListener.Start()
        Console.WriteLine("Receiving on " & sPrefix & ", saving into " & Path.GetFullPath(sFolder))
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Dim sSaved As String = Receive(oContext.Request, sFolder)
            Console.WriteLine(oContext.Request.HttpMethod & " " & oContext.Request.RawUrl & " -> " & sSaved)
            Dim bReply() As Byte = Encoding.UTF8.GetBytes(If(sSaved = "", "No file received.", "Received."))
            oContext.Response.StatusCode = If(sSaved = "", 400, 200)
            oContext.Response.OutputStream.Write(bReply, 0, bReply.Length)
            oContext.Response.Close()
        Loop
    End Sub

    ''' <summary>Saves the files of one request; returns their saved names, "" when it held none.</summary>
    Private Function Receive(ByVal oRequest As HttpListenerRequest, ByVal sFolder As String) As String
        Dim oBody As New MemoryStream
        oRequest.InputStream.CopyTo(oBody)
        ' Latin-1 maps each byte to one character and back, so file contents stay as sent
        Dim oLatin1 As Encoding = Encoding.GetEncoding(28591)
        Dim sBody As String = oLatin1.GetString(oBody.ToArray())
        Dim sInfo As New StringBuilder
        sInfo.AppendLine(oRequest.HttpMethod & " " & oRequest.RawUrl & " from " & oRequest.RemoteEndPoint.ToString())
        For Each sKey As String In oRequest.Headers.AllKeys
            sInfo.AppendLine(sKey & ": " & oRequest.Headers(sKey))
        Next
        Dim mBoundary As Match = Regex.Match(oRequest.ContentType & "", "boundary=""?([^"";]+)")
        If Not mBoundary.Success Then Return ""

        Dim sFiles As New List(Of String)
        For Each sPart As String In sBody.Split({"--" & mBoundary.Groups(1).Value}, StringSplitOptions.None)
            Dim iHead As Integer = sPart.IndexOf(vbCrLf & vbCrLf)
            If iHead < 0 Then Continue For
            Dim sHead As String = sPart.Substring(0, iHead)
            ' the part's content ends with the line break before the next boundary
            Dim sContent As String = sPart.Substring(iHead + 4, Math.Max(0, sPart.Length - iHead - 6))
            Dim sName As String = Regex.Match(sHead, "\bname=""([^""]*)""").Groups(1).Value
            Dim mFile As Match = Regex.Match(sHead, "filename=""([^""]*)""")
            If mFile.Success Then
                sFiles.Add(Now.ToString("yyyyMMdd-HHmmss-fff") & "_" & Path.GetFileName(mFile.Groups(1).Value.Replace("\"c, "/"c)))
                File.WriteAllBytes(Path.Combine(sFolder, sFiles(sFiles.Count - 1)), oLatin1.GetBytes(sContent))
                sInfo.AppendLine("file " & sName & ": " & mFile.Groups(1).Value & " (" & sContent.Length & " bytes)")
            Else
                sInfo.AppendLine("field " & sName & ": " & Encoding.UTF8.GetString(oLatin1.GetBytes(sContent)))
            End If
        Next
        For Each sFile As String In sFiles
            File.WriteAllText(Path.Combine(sFolder, sFile & ".txt"), sInfo.ToString())
        Next
        Return String.Join(", ", sFiles)
    End Function

End Module
