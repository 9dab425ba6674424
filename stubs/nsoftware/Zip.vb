' Stand-in for the IPWorks ZIP component (nsoftware.IPWorksZip): the members BraviRia calls.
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

        Public Sub Scan()
            Throw New NotImplementedException("Zip is filled by the offline issue")
        End Sub

        Public Sub ExtractAll()
            Throw New NotImplementedException("Zip is filled by the offline issue")
        End Sub

        Public Sub Compress()
            Throw New NotImplementedException("Zip is filled by the offline issue")
        End Sub

        Public Sub Reset()
            Files.Clear()
            ArchiveFile = ""
            ExtractToPath = ""
        End Sub
    End Class
End Namespace
