' Stand-in for the COM class Scripting.FileSystemObject: only the member BraviRia calls.
Namespace Scripting
    Public Class FileSystemObject
        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return File.Exists(FileSpec)
        End Function
    End Class
End Namespace
