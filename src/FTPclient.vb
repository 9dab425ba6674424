Namespace Syverio.ftp
    ''' <summary>One entry of a server listing.</summary>
    Public Class FTPfileInfo
        Public Property Filename As String = ""
        Public Property FullName As String = ""
    End Class

    ''' <summary>The entries of one listed folder.</summary>
    Public Class FTPdirectory
        Inherits List(Of FTPfileInfo)

        Public Function GetFiles(ByVal ext As String) As List(Of FTPfileInfo)
            Throw New NotImplementedException("filled by the FTP issue")
        End Function
    End Class

    ''' <summary>FTP client over FtpWebRequest.</summary>
    Public Class FTPclient
        Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String, ByVal CurrentDirectory As String, ByVal EnableSsl As Boolean)
            Me.Hostname = Hostname
        End Sub

        Public Property Hostname As String

        Public Function ListDirectory(ByVal directory As String) As List(Of String)
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function ListDirectoryDetail(ByVal directory As String) As FTPdirectory
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function FtpCreateDirectory(ByVal dirpath As String) As Boolean
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function FtpFileExists(ByVal filename As String) As Boolean
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function Upload(ByVal localFilename As String, ByVal targetFilename As String) As Boolean
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function Download(ByVal file As FTPfileInfo, ByVal localFilename As String, ByVal PermitOverwrite As Boolean) As Boolean
            Throw New NotImplementedException("filled by the FTP issue")
        End Function

        Public Function FtpDelete(ByVal filename As String) As Boolean
            Throw New NotImplementedException("filled by the FTP issue")
        End Function
    End Class
End Namespace
