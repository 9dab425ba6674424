Imports System
Imports System.Collections
Public Class clsCompareFileInfo
    Implements IComparer

    ''' <summary>
    ''' Orders FileInfo objects by LastWriteTime, oldest first; both arguments must be FileInfo
    ''' instances or the casts below throw.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim FileInfo1 As System.IO.FileInfo = CType(x, System.IO.FileInfo)
        Dim FileInfo2 As System.IO.FileInfo = CType(y, System.IO.FileInfo)

        Compare = Date.Compare(FileInfo1.LastWriteTime, FileInfo2.LastWriteTime)
    End Function
End Class
