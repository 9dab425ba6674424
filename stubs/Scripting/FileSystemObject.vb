' Stand-in for the COM class Scripting.FileSystemObject: only the member BraviRia calls. It takes
' Windows paths, as the COM class does: "\" separates folders.
Namespace Scripting
    Public Class FileSystemObject
        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return File.Exists(FileSpec.Replace("\"c, Path.DirectorySeparatorChar))
        End Function
    End Class
End Namespace
