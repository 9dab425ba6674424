' Stand-in for the IPWorks ZIP component (nsoftware.IPWorksZip): the members BraviRia calls,
' handing on to System.IO.Compression.
Imports System.IO.Compression

Namespace nsoftware.IPWorksZip
    Public Class ZIPFile
        Public Sub New()
        End Sub

        Public Sub New(ByVal compressedName As String, ByVal decompressedName As String)
            Me.CompressedName = compressedName
            Me.DecompressedName = decompressedName
        End Sub

        Public Property CompressedName As String = ""
        Public Property DecompressedName As String = ""
    End Class

    Public Class Zip
        Inherits System.ComponentModel.Component

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property About As String = ""
        Public Property ArchiveFile As String = ""
        Public Property ExtractToPath As String = ""
        Public ReadOnly Property Files As New List(Of ZIPFile)

        ''' <summary>Lists the archive's entries into Files, extracting nothing.</summary>
        Public Sub Scan()
            Files.Clear()
            Using archive = System.IO.Compression.ZipFile.OpenRead(ArchiveFile)
                For Each entry In archive.Entries
                    Files.Add(New ZIPFile(entry.FullName, Path.Combine(ExtractToPath, entry.FullName)))
                Next
            End Using
        End Sub

        ''' <summary>Writes every entry of the archive under ExtractToPath, overwriting.</summary>
        Public Sub ExtractAll()
            Using archive = System.IO.Compression.ZipFile.OpenRead(ArchiveFile)
                For Each entry In archive.Entries
                    Dim target = Path.Combine(ExtractToPath, entry.FullName)
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    If entry.Name <> "" Then entry.ExtractToFile(target, True)
                Next
            End Using
        End Sub

        ''' <summary>Writes the files in Files into ArchiveFile under their compressed names.</summary>
        Public Sub Compress()
            If File.Exists(ArchiveFile) Then File.Delete(ArchiveFile)
            Using archive = System.IO.Compression.ZipFile.Open(ArchiveFile, ZipArchiveMode.Create)
                For Each f In Files
                    archive.CreateEntryFromFile(f.DecompressedName, f.CompressedName)
                Next
            End Using
        End Sub

        Public Sub Reset()
            Files.Clear()
            ArchiveFile = ""
            ExtractToPath = ""
        End Sub
    End Class
End Namespace
