' Stand-in for Dart PowerTCP Zip's Archive class (namespace Dart.PowerTCP.Zip), written on
' System.IO.Compression. Callers: ZipFile.vb (project files, configuration database: one XML entry
' per archive) and frmNewMain.ScalingChecksAndLists.vb UnZip (sf.key, extracted into the program folder).
' Only the members those callers use.
Imports System.IO
Imports System.IO.Compression

Public Class Archive

    Private ReadOnly mItems As New List(Of ArchiveItem)

    ' Reads every entry of the zip in source. The caller closes the stream right after extracting,
    ' so the entries' bytes are read here.
    Public Sub Open(ByVal source As Stream)
        mItems.Clear()
        Using zip As New ZipArchive(source, ZipArchiveMode.Read, True)
            For Each entry As ZipArchiveEntry In zip.Entries
                Dim buffer As New MemoryStream
                Using s As Stream = entry.Open()
                    s.CopyTo(buffer)
                End Using
                mItems.Add(New ArchiveItem(entry.FullName, buffer.ToArray()))
            Next
        End Using
    End Sub

    ' Entry at index, in archive order.
    Public ReadOnly Property Item(ByVal index As Integer) As ArchiveItem
        Get
            Return mItems(index)
        End Get
    End Property

    Public Sub Add(ByVal item As ArchiveItem)
        mItems.Add(item)
    End Sub

    ' Writes all items as a zip to fileName, replacing the file.
    Public Sub Zip(ByVal fileName As String)
        Using fs As New FileStream(ArchiveItem.LocalPath(fileName), FileMode.Create, FileAccess.Write)
            Using zip As New ZipArchive(fs, ZipArchiveMode.Create)
                For Each item As ArchiveItem In mItems
                    Dim data As Byte() = item.GetData()
                    Using s As Stream = zip.CreateEntry(item.Name, CompressionLevel.Optimal).Open()
                        s.Write(data, 0, data.Length)
                    End Using
                Next
            End Using
        End Using
    End Sub

    ' Extracts every entry into directory, replacing existing files.
    Public Sub Unzip(ByVal directory As String)
        Dim folder As String = ArchiveItem.LocalPath(directory)
        For Each item As ArchiveItem In mItems
            Dim target As String = Path.Combine(folder, ArchiveItem.LocalPath(item.Name))
            If item.Name.EndsWith("/") Then
                System.IO.Directory.CreateDirectory(target)
            Else
                System.IO.Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.WriteAllBytes(target, item.GetData())
            End If
        Next
    End Sub

End Class
