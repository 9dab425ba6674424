Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Syverio.ftp
    ''' <summary>One entry of a server listing.</summary>
    Public Class FTPfileInfo
        Public Property Filename As String = ""
        Public Property FullName As String = ""
        Friend Property IsDirectory As Boolean
    End Class

    ''' <summary>The entries of one listed folder.</summary>
    Public Class FTPdirectory
        Inherits List(Of FTPfileInfo)

        ''' <summary>The files (no folders) whose names end with ext; all files when ext is "".</summary>
        Public Function GetFiles(ByVal ext As String) As List(Of FTPfileInfo)
            Return Me.Where(Function(f) Not f.IsDirectory AndAlso f.Filename.EndsWith(ext, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function
    End Class

    ''' <summary>
    ''' FTP client over FtpWebRequest. Paths are taken from the login folder, as in an ftp:// address,
    ''' with or without a leading "/"; the empty path names the current directory.
    ''' </summary>
    Public Class FTPclient
        Private ReadOnly Username As String
        Private ReadOnly Password As String
        Private ReadOnly CurrentDirectory As String
        Private ReadOnly EnableSsl As Boolean

        ''' <summary>A line of a Unix-style LIST: type and rights, links, owner, group, size, date, name.</summary>
        Private Shared ReadOnly UnixLine As New Regex("^(?<type>[-dlbcps])\S+\s+\d+\s+\S+\s+\S+\s+\d+\s+\w{3}\s+\d{1,2}\s+[\d:]{4,5}\s(?<name>.+)$")

        Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String, ByVal CurrentDirectory As String, ByVal EnableSsl As Boolean)
            Me.Hostname = Hostname
            Me.Username = Username
            Me.Password = Password
            Me.CurrentDirectory = CurrentDirectory
            Me.EnableSsl = EnableSsl
        End Sub

        Public Property Hostname As String

        ''' <summary>The names in a folder (NLST).</summary>
        Public Function ListDirectory(ByVal directory As String) As List(Of String)
            Return Lines(ReadText(directory, WebRequestMethods.Ftp.ListDirectory))
        End Function

        ''' <summary>The entries of a folder (LIST), parsed from the Unix-style listing.</summary>
        Public Function ListDirectoryDetail(ByVal directory As String) As FTPdirectory
            Dim result As New FTPdirectory
            Dim folder As String = PathOf(directory)
            For Each line In Lines(ReadText(directory, WebRequestMethods.Ftp.ListDirectoryDetails))
                Dim m As Match = UnixLine.Match(line)
                If m.Success AndAlso m.Groups("name").Value <> "." AndAlso m.Groups("name").Value <> ".." Then
                    result.Add(New FTPfileInfo With {.Filename = m.Groups("name").Value, .FullName = folder.TrimEnd("/"c) & "/" & m.Groups("name").Value, .IsDirectory = m.Groups("type").Value = "d"})
                End If
            Next
            Return result
        End Function

        ''' <summary>Makes a folder (MKD); False when the server refuses, as for one that exists.</summary>
        Public Function FtpCreateDirectory(ByVal dirpath As String) As Boolean
            Return Run(dirpath, WebRequestMethods.Ftp.MakeDirectory)
        End Function

        ''' <summary>True when the server gives the file's time (MDTM; Mono asks SIZE in ASCII mode, which servers refuse).</summary>
        Public Function FtpFileExists(ByVal filename As String) As Boolean
            Return Run(filename, WebRequestMethods.Ftp.GetDateTimestamp)
        End Function

        ''' <summary>Stores a local file on the server (STOR); False when the server refuses.</summary>
        Public Function Upload(ByVal localFilename As String, ByVal targetFilename As String) As Boolean
            Dim request As FtpWebRequest = CreateRequest(targetFilename, WebRequestMethods.Ftp.UploadFile, False)
            Try
                Using source As New FileStream(localFilename, FileMode.Open, FileAccess.Read), target As Stream = request.GetRequestStream()
                    source.CopyTo(target)
                End Using
                request.GetResponse().Close()
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>Fetches a file from the server into a local file (RETR); False when the server refuses or the file exists and may not be overwritten.</summary>
        Public Function Download(ByVal file As FTPfileInfo, ByVal localFilename As String, ByVal PermitOverwrite As Boolean) As Boolean
            If IO.File.Exists(localFilename) AndAlso Not PermitOverwrite Then Return False
            Dim request As FtpWebRequest = CreateRequest(file.FullName, WebRequestMethods.Ftp.DownloadFile, False)
            Try
                Using response As WebResponse = request.GetResponse(), source As Stream = response.GetResponseStream(), target As New FileStream(localFilename, FileMode.Create, FileAccess.Write)
                    source.CopyTo(target)
                End Using
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>Deletes a file on the server (DELE); False when the server refuses.</summary>
        Public Function FtpDelete(ByVal filename As String) As Boolean
            Return Run(filename, WebRequestMethods.Ftp.DeleteFile)
        End Function

        Private Function Run(ByVal path As String, ByVal method As String) As Boolean
            Try
                CreateRequest(path, method, False).GetResponse().Close()
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        Private Function ReadText(ByVal directory As String, ByVal method As String) As String
            Using response As WebResponse = CreateRequest(directory, method, True).GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        End Function

        Private Shared Function Lines(ByVal text As String) As List(Of String)
            Return text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
        End Function

        ''' <summary>The path from the login folder, with one "/" between parts and one before.</summary>
        Private Function PathOf(ByVal path As String) As String
            If path = "" Then path = CurrentDirectory
            Return "/" & String.Join("/", path.Split("/"c).Where(Function(p) p <> ""))
        End Function

        Private Function CreateRequest(ByVal path As String, ByVal method As String, ByVal folder As Boolean) As FtpWebRequest
            Dim address As String = Hostname.TrimEnd("/"c) & PathOf(path)
            If folder AndAlso Not address.EndsWith("/") Then address &= "/"
            Dim request As FtpWebRequest = CType(WebRequest.Create(New Uri(address)), FtpWebRequest)
            request.Method = method
            request.Credentials = New NetworkCredential(Username, Password)
            request.EnableSsl = EnableSsl
            request.UseBinary = True
            request.UsePassive = True
            request.KeepAlive = False
            Return request
        End Function
    End Class
End Namespace
