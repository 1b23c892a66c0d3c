' Stand-in for Dart PowerTCP Zip's ArchiveItem class (namespace Dart.PowerTCP.Zip): one entry of an
' Archive, made from a file on disk (ZipFile.vb SaveProject) or read from a zip (Archive.Open).
' Only the members the callers use.
Imports System.IO

Public Class ArchiveItem

    Private ReadOnly mName As String
    Private ReadOnly mSourceFile As String
    Private mData As Byte()

    ' An item for the file fileName, stored under its bare file name. The file is read when the
    ' archive is written.
    Public Sub New(ByVal fileName As String)
        mSourceFile = LocalPath(fileName)
        mName = Path.GetFileName(mSourceFile)
    End Sub

    Friend Sub New(ByVal entryName As String, ByVal data As Byte())
        mName = entryName
        mData = data
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Friend Function GetData() As Byte()
        If mData Is Nothing Then Return File.ReadAllBytes(mSourceFile)
        Return mData
    End Function

    ' Writes the entry's uncompressed bytes into destination, which is left positioned after them.
    Public Sub Unzip(ByVal destination As Stream)
        Dim data As Byte() = GetData()
        destination.Write(data, 0, data.Length)
    End Sub

    ' Callers build Windows paths ("\temp\ROSAfile.xml"); turn the separators into this system's.
    Friend Shared Function LocalPath(ByVal p As String) As String
        Return p.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
    End Function

End Class
