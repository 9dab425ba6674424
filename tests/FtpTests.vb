Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Text
Imports BraviRia.Syverio.ftp
Imports nsoftware.IPWorksZip

''' <summary>A real FTP server (Debian's python3-pyftpdlib) on 127.0.0.1:8761 over a folder of its own, up for the tests of one class.</summary>
Public Class FtpServer
    Implements IDisposable

    Public Const Port As Integer = 8761
    Public Const User As String = "bravi"
    Public Const Password As String = "ftpsecret"
    ''' <summary>
    ''' Each fixture instance gets a fresh folder: the first 8 hex digits of a new GUID, without
    ''' dashes, are appended to "ftproot".
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "braviria-tests", "ftproot" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Private ReadOnly server As Process
    ''' <summary>
    ''' Stderr lines arrive on a thread-pool thread through ErrorDataReceived while Log reads from
    ''' the test thread, so both lock this builder.
    ''' </summary>
    Private ReadOnly output As New StringBuilder

    Public Sub New()
        Directory.CreateDirectory(Root)
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -u {1} -P {2} -d ""{3}"" -w -r 8762-8769", Port, User, Password, Root)) With {.UseShellExecute = False, .RedirectStandardError = True})
        AddHandler server.ErrorDataReceived, Sub(s, e)
                                                 SyncLock output
                                                     output.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        server.BeginErrorReadLine()
        ' pyftpdlib logs to stderr, and its "starting FTP server" line means it is listening; if
        ' that line never appears, the exception carries the whole log.
        If Not Site.WaitFor(Function() Log.Contains("starting FTP server"), 20) Then Throw New Exception("FTP server did not start: " & Log)
    End Sub

    ''' <summary>What the server logged: one line a session and a command.</summary>
    Public ReadOnly Property Log As String
        Get
            SyncLock output
                Return output.ToString()
            End SyncLock
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill throws on a process that has already exited, hence the check; WaitForExit makes
        ' sure the server is gone before Dispose returns.
        If Not server.HasExited Then server.Kill()
        server.WaitForExit()
    End Sub
End Class

''' <summary>Sending and receiving by FTP.</summary>
Public Class FtpTests
    Implements IClassFixture(Of FtpServer)

    Private Const Guid As String = "7f3a9c1e-0b2d-4e5f-8a6b-1c2d3e4f5a6b"
    Private ReadOnly ftp As FtpServer

    ''' <summary>
    ''' xUnit builds one FtpServer for the whole class, before its first test, hands it to every
    ''' instance and disposes it after the last test, so all tests share one server, one Root and
    ''' one Log.
    ''' </summary>
    Public Sub New(ByVal ftp As FtpServer)
        Me.ftp = ftp
    End Sub

    ''' <summary>A location linked by FTP (53) to the server's folder dir (made here), with the other location beside it.</summary>
    Private Function FtpSite(ByVal name As String, ByVal locationId As Integer, ByVal dir As String, Optional ByVal password As String = FtpServer.Password) As Site
        ' A dir with a leading slash, such as "/recv", would make Path.Combine drop ftp.Root and
        ' point at the filesystem root, so the slash is trimmed here only.
        Directory.CreateDirectory(Path.Combine(ftp.Root, dir.TrimStart("/"c)))
        Dim s As New Site(name)
        s.MakeLocation(locationId, If(locationId = 1, "HeadOffice", "Branch"), 53)
        ' 3 - locationId turns 1 into 2 and 2 into 1, so the other of the two locations is always
        ' added.
        s.AddLocation(3 - locationId, If(locationId = 1, "Branch", "HeadOffice"))
        ' The option rows carry the link method and the host, user, port, a "False" flag and the
        ' folder, with the password stored only through EncryptVal.
        s.SetOptions(New Dictionary(Of Integer, String) From {{576, "53"}, {344, "127.0.0.1"}, {345, FtpServer.User}, {346, EncryptVal(password)}, {430, FtpServer.Port.ToString()}, {431, "False"}, {1524, dir}})
        Return s
    End Function

    Private Shared Sub AddOutbox(ByVal site As Site, ByVal id As Integer)
        ' Rows are addressed to location 1, and UserID is id + 10 so each batch differs: id 2
        ' gives UserID 12.
        site.AddOutbox(id, "<Sql GUID=""" & Guid & """ Version=""1.0001""><Insert Table=""UserMaster""><UserID>" & (id + 10) & "</UserID></Insert></Sql>", 1)
    End Sub

    Private Function ServerFiles(ByVal folder As String) As String()
        Dim d = Path.Combine(ftp.Root, folder)
        ' A folder that was never made yields no files, so callers can assert emptiness without
        ' checking for the folder.
        Return If(Directory.Exists(d), Directory.GetFiles(d), New String() {})
    End Function

    <Fact>
    Public Sub SendByFtpUploadsTheOutboxZippedIntoTheOtherLocationsFolder()
        Using site = FtpSite("ftpsend", 2, "send")
            AddOutbox(site, 1)
            AddOutbox(site, 2)
            site.Start("start")
            Assert.True(site.WaitForLog("1 of 1 Files uploaded"), site.Log)
            ' The upload lands under dir/FR6ExportImport/ in a folder named after the target
            ' location, not its ID.
            Dim uploaded = ServerFiles("send/FR6ExportImport/HeadOffice")
            Assert.Single(uploaded)
            Assert.StartsWith("From_2_To_1_Time_", Path.GetFileName(uploaded(0)))
            Dim zip As New Zip With {.ArchiveFile = uploaded(0)}
            zip.Scan()
            ' Both rows end up in one zip, one entry each; the first 17 characters,
            ' "From_2_To_1_Id_1_", drop the time part of each entry name, and sorting removes any
            ' dependence on entry order.
            Assert.Equal({"From_2_To_1_Id_1_", "From_2_To_1_Id_2_"}, zip.Files.Select(Function(f) f.CompressedName.Substring(0, 17)).OrderBy(Function(n) n))
            ' After the upload the local Export tree holds no file, and the rows stay in the
            ' outbox flagged IsUploaded rather than deleted.
            Assert.Empty(Directory.GetFiles(Path.Combine(site.Folder, "Export"), "*", SearchOption.AllDirectories))
            Assert.Equal(2L, CLng(site.Scalar("SELECT COUNT(*) FROM OutBoxData WHERE IsUploaded = 1")))
        End Using
    End Sub

    <Fact>
    Public Sub ReceiveByFtpDownloadsItsOwnFolderDeletesOnTheServerAndImports()
        Using site = FtpSite("ftprecv", 1, "/recv")
            Dim folder = Path.Combine(ftp.Root, "recv", "FR6ExportImport", "HeadOffice")
            Directory.CreateDirectory(folder)
            ' The xml sits at the top of Root, outside the folder the site reads, so it can reach
            ' the site only inside the zip.
            Dim xml = Path.Combine(ftp.Root, "From_2_To_1_Id_5_Time_1.xml")
            File.WriteAllText(xml, "<Sql GUID=""" & Guid & """ Version=""1.0001""><Insert Table=""UserMaster""><UserID>9</UserID></Insert></Sql>")
            Dim zip As New Zip With {.ArchiveFile = Path.Combine(folder, "From_2_To_1_Time_1_host_mac.zip")}
            ' The compressed name is the bare file name, so the entry has no folder part.
            zip.Files.Add(New ZIPFile(Path.GetFileName(xml), xml))
            zip.Compress()
            site.Start("start")
            ' COUNT(*) comes back as a Long, hence 1L; the import row appears only after download
            ' and unzip.
            Assert.True(Site.WaitFor(Function() site.Scalar("SELECT COUNT(*) FROM InboxData") = 1L, 30), site.Log)
            Assert.Contains("1 Files downloaded", site.Log)
            Assert.Contains(Guid, site.Query("SELECT InboxXML FROM InboxData").Rows(0)(0).ToString())
            ' The downloaded zip has been removed from the server folder.
            Assert.Empty(ServerFiles("recv/FR6ExportImport/HeadOffice"))
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordLogsTheConnectionErrorKeepsTheZipAndGoesOn()
        Using site = FtpSite("ftpwrong", 2, "wrong", "notthepassword")
            AddOutbox(site, 1)
            site.Start("start")
            Assert.True(site.WaitForLog("Error in connecting to the FTP server: "), site.Log)
            ' Seeing the download error after the connection error shows the run goes on to
            ' receiving after the failed upload.
            Assert.True(site.WaitForLog("Error downloading data: "), site.Log)
            ' The zip built for head office stays in the local Export folder, and nothing reaches
            ' the server.
            Assert.Single(Directory.GetFiles(Path.Combine(site.Folder, "Export", "HeadOffice"), "From_2_To_1_*.zip"))
            Assert.Empty(ServerFiles("wrong/FR6ExportImport/HeadOffice"))
        End Using
    End Sub

    <Fact>
    Public Sub ListingIsParsedIntoTheFilesOfTheFolder()
        ' The names with spaces, a subfolder among them, test that the listing is parsed into
        ' whole names.
        Dim folder = Path.Combine(ftp.Root, "list")
        Directory.CreateDirectory(Path.Combine(folder, "sub folder"))
        File.WriteAllText(Path.Combine(folder, "From a.zip"), "a")
        File.WriteAllText(Path.Combine(folder, "b.xml"), "b")
        Dim client As New FTPclient("ftp://127.0.0.1:" & FtpServer.Port, FtpServer.User, FtpServer.Password, "/", False)
        Dim listing = client.ListDirectoryDetail("//list/")
        ' The doubled slash of "//list/" is expected to come back as a single one. Ordinal order
        ' puts "F" (0x46) before "b" (0x62), so "From a.zip" comes first, and the subfolder is not
        ' among the files.
        Assert.Equal({"/list/From a.zip", "/list/b.xml"}, listing.GetFiles("").Select(Function(f) f.FullName).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal({"b.xml"}, listing.GetFiles(".xml").Select(Function(f) f.Filename))
        ' The count includes the subfolder: 2 files plus 1 folder gives 3.
        Assert.Equal(3, listing.Count)
    End Sub

    ''' <summary>
    ''' Host, user and password are each left empty in turn while the other two stay valid.
    ''' </summary>
    <Theory>
    <InlineData("", FtpServer.User, FtpServer.Password)>
    <InlineData("127.0.0.1", "", FtpServer.Password)>
    <InlineData("127.0.0.1", FtpServer.User, "")>
    Public Sub UploadIsRefusedWithoutHostUserOrPassword(ByVal host As String, ByVal user As String, ByVal password As String)
        ' ".." from Root places the export folder beside Root, outside what the FTP server serves.
        Dim export = Path.Combine(ftp.Root, "..", "ftpexport" & System.Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(export, "HeadOffice"))
        File.WriteAllText(Path.Combine(export, "HeadOffice", "From_2_To_1_Time_1_host_mac.zip"), "zip")
        ' UploadFile takes its settings from the shared hashtable, so the test fills it directly,
        ' with no database and no running program.
        For Each kv In New Dictionary(Of HTKey, String) From {{HTKey.ExportPath, export}, {HTKey.MLDefaultLocation, "2"}, {HTKey.FTPHost, host}, {HTKey.FTPUser, user}, {HTKey.FTPPass, password}, {HTKey.FTPPort, FtpServer.Port.ToString()}, {HTKey.FTPAuthentication, "False"}, {HTKey.FTPDirectory, "/"}}
            HashTableAddOrUpdate(kv.Key, kv.Value)
        Next
        ' Splitting on "session opened" gives one more piece than there are sessions: a log with 3
        ' sessions splits into 4. An unchanged count after the call means no connection was
        ' opened.
        Dim sessions = ftp.Log.Split({"session opened"}, StringSplitOptions.None).Length
        Assert.False(Site.CallModule("UploadFile"))
        Assert.Equal(sessions, ftp.Log.Split({"session opened"}, StringSplitOptions.None).Length)
        ' The refused upload leaves the zip in place.
        Assert.True(File.Exists(Path.Combine(export, "HeadOffice", "From_2_To_1_Time_1_host_mac.zip")))
    End Sub
End Class
