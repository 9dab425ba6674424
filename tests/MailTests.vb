Imports System.Diagnostics
Imports System.IO.Compression
Imports System.Net.Sockets
Imports MimeKit

''' <summary>
''' Debian's mail servers on this machine for the e-mail tests: aiosmtpd on the SMTP port delivers
''' every message into the mailbox of "head", and dovecot serves the mailboxes of "head" and
''' "branch" over POP3. Each mailbox is a Maildir; dovecot reads them as nobody (the tests run as root).
''' </summary>
Public Class MailServers
    Implements IDisposable

    ''' <summary>
    ''' The SMTP server listens on this loopback port, and Account stores it as the location's
    ''' outgoing port. It must differ from PopPort, because the constructor starts both servers and
    ''' waits on each port separately.
    ''' </summary>
    Public Const SmtpPort As Integer = 8751
    Public Const PopPort As Integer = 8752
    ''' <summary>
    ''' The keys are the two mailbox users. The constructor builds a Maildir and a users-file line
    ''' for each key, Clear empties each key's mailbox, and Account takes the password from here
    ''' unless the caller passes one.
    ''' </summary>
    Public Shared ReadOnly Passwords As New Dictionary(Of String, String) From {{"head", "headsecret"}, {"branch", "branchsecret"}}
    ''' <summary>
    ''' Each fixture instance gets its own folder, with the first eight hex characters of a new GUID
    ''' as a suffix. It holds the dovecot run state, config, log, users file and every Maildir, so
    ''' separate runs do not share mail.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "braviria-tests", "mail" & Guid.NewGuid().ToString("N").Substring(0, 8))
    ''' <summary>
    ''' These are the server processes the constructor starts; Dispose stops each one.
    ''' </summary>
    Private ReadOnly servers As New List(Of Process)

    Public Sub New()
        ' This folder is both dovecot's base_dir and its state_dir, so it must exist before
        ' dovecot starts.
        Directory.CreateDirectory(Path.Combine(Folder, "run"))
        For Each user In Passwords.Keys
            For Each d In {"new", "cur", "tmp"}
                ' A Maildir is its new, cur and tmp subfolders; Files reads only new and cur.
                Directory.CreateDirectory(Path.Combine(Maildir(user), d))
            Next
        Next
        ' All permissions are opened so the user dovecot reads as can use folders that the test
        ' process created. WaitForExit makes sure this finishes before any server starts.
        Process.Start("chmod", "-R 777 " & Folder).WaitForExit()
        ' Each passwd-file line is address:{PLAIN}password, uid and gid 65534, an empty field,
        ' then home and two empty fields. The home is Folder/user, so mail_location ~/Maildir
        ' resolves to Maildir(user); for "head" that is Folder/head/Maildir.
        File.WriteAllLines(Path.Combine(Folder, "users"), Passwords.Select(Function(u) Address(u.Key) & ":{PLAIN}" & u.Value & ":65534:65534::" & Path.Combine(Folder, u.Key) & "::"))
        ' Dovecot offers POP3 only, on loopback, without SSL and with plaintext login allowed, so
        ' the program can log in with the password over plain TCP. The passdb and userdb both read
        ' the users file, and the pop3-login listener is moved to PopPort.
        File.WriteAllText(Path.Combine(Folder, "dovecot.conf"), String.Join(vbLf,
            "base_dir = " & Path.Combine(Folder, "run"), "state_dir = " & Path.Combine(Folder, "run"),
            "log_path = " & Path.Combine(Folder, "dovecot.log"), "protocols = pop3", "listen = 127.0.0.1", "ssl = no",
            "disable_plaintext_auth = no", "default_internal_user = dovecot", "default_login_user = dovenull",
            "mail_location = maildir:~/Maildir",
            "passdb {", "driver = passwd-file", "args = scheme=PLAIN " & Path.Combine(Folder, "users"), "}",
            "userdb {", "driver = passwd-file", "args = " & Path.Combine(Folder, "users"), "}",
            "service pop3-login {", "inet_listener pop3 {", "port = " & PopPort, "}", "}", ""))
        ' With -F dovecot stays in the foreground, so this Process is the server itself and
        ' Dispose can stop it by its id.
        servers.Add(Process.Start(New ProcessStartInfo("/usr/sbin/dovecot", "-F -c " & Path.Combine(Folder, "dovecot.conf")) With {.UseShellExecute = False}))
        ' The Mailbox handler writes every accepted message into head's Maildir, whoever the
        ' recipient is. That is why send tests look only at Files("head").
        servers.Add(Process.Start(New ProcessStartInfo("/usr/bin/aiosmtpd", "-n -l 127.0.0.1:" & SmtpPort & " -c aiosmtpd.handlers.Mailbox " & Maildir("head")) With {.UseShellExecute = False}))
        For Each port In {SmtpPort, PopPort}
            ' WaitFor polls every 250 ms for up to 20 seconds. The constructor, and so the whole
            ' fixture, fails if either port never accepts a connection.
            Assert.True(Site.WaitFor(Function() Listening(port), 20), "no mail server on port " & port)
        Next
    End Sub

    ''' <summary>
    ''' A successful TCP connect means the server is listening. The Using closes the connection at
    ''' once, and any exception, such as a refused connection, counts as not listening.
    ''' </summary>
    Private Shared Function Listening(ByVal port As Integer) As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same address is the login name in the users file, the From and To of test messages, and
    ''' the EmailAddress that Account writes.
    ''' </summary>
    Public Shared Function Address(ByVal user As String) As String
        Return user & "@mail.test"
    End Function

    Public Function Maildir(ByVal user As String) As String
        Return Path.Combine(Folder, user, "Maildir")
    End Function

    ''' <summary>The files of the messages in the user's mailbox.</summary>
    Public Function Files(ByVal user As String) As String()
        ' Files from new come first, then files from cur, so both unread and seen messages count;
        ' tmp is skipped.
        Return {"new", "cur"}.SelectMany(Function(d) Directory.GetFiles(Path.Combine(Maildir(user), d))).ToArray()
    End Function

    Public Function Mailbox(ByVal user As String) As List(Of MimeMessage)
        ' Each file is loaded as a whole message, in the order Files returns them.
        Return Files(user).Select(Function(f) MimeMessage.Load(f)).ToList()
    End Function

    Public Sub Deliver(ByVal user As String, ByVal message As MimeMessage)
        ' Delivery bypasses SMTP: the message is written straight into new under a
        ' 32-hex-character GUID name, so dovecot offers it on the next POP3 login.
        message.WriteTo(Path.Combine(Maildir(user), "new", Guid.NewGuid().ToString("N")))
    End Sub

    ''' <summary>
    ''' The MailTests constructor calls this, so each test starts with empty mailboxes while the
    ''' same servers keep running.
    ''' </summary>
    Public Sub Clear()
        For Each user In Passwords.Keys
            For Each f In Files(user)
                File.Delete(f)
            Next
        Next
    End Sub

    ''' <summary>The location's mail settings: this user's address and password, these servers.</summary>
    Public Sub Account(ByVal site As Site, ByVal locationId As Integer, ByVal user As String, Optional ByVal password As String = Nothing)
        ' One host fills both the incoming and the outgoing server (@p2 is used twice), and the
        ' ports are stored as strings. The password is passed through the program's EncryptVal.
        ' When password is Nothing, the user's real password from Passwords is used, so a test can
        ' pass a wrong one instead.
        site.Exec("UPDATE LocationMaster SET EmailAddress = @p0, EmailPassword = @p1, IncomingMailServer = @p2, IncomingServerport = @p3, OutgoingMailServer = @p2, OutgoingServerport = @p4 WHERE LocationID = @p5",
                  Address(user), BraviRia.mdlStandard.EncryptVal(If(password, Passwords(user))), "127.0.0.1", PopPort.ToString(), SmtpPort.ToString(), locationId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In servers
            ' kill with no signal option sends SIGTERM. The wait after it is bounded at ten
            ' seconds for each server.
            Process.Start("kill", p.Id.ToString()).WaitForExit()
            p.WaitForExit(10000)
        Next
    End Sub
End Class

''' <summary>Sending and receiving the outbox rows by e-mail.</summary>
Public Class MailTests
    Implements IClassFixture(Of MailServers)

    ''' <summary>
    ''' xUnit shares one MailServers fixture across every test in this class, so all the tests use
    ''' the same two servers.
    ''' </summary>
    Private ReadOnly servers As MailServers

    Public Sub New(ByVal servers As MailServers)
        Me.servers = servers
        ' xUnit builds a new MailTests for each test, so clearing here empties the mailboxes
        ' before every test.
        servers.Clear()
    End Sub

    ''' <summary>
    ''' The GUID matches MakeLocation's default and only the table name changes with id, so Row(21)
    ''' and Row(22) differ only in "T21" versus "T22".
    ''' </summary>
    Private Shared Function Row(ByVal id As Integer) As String
        Return "<Sql GUID=""7f3a9c1e-0b2d-4e5f-8a6b-1c2d3e4f5a6b"" Version=""1.0001""><Insert Table=""T" & id & """ /></Sql>"
    End Function

    ''' <summary>A message from the branch with one zip attachment holding the rows as the branch names them.</summary>
    Private Shared Function Attached(ByVal name As String, ByVal ParamArray ids As Integer()) As MimeMessage
        ' leaveOpen True keeps the MemoryStream usable after the archive is disposed. Disposing
        ' the archive finishes the zip, so ToArray runs only after the inner Using ends. Entry
        ' names follow the branch pattern: from 2, to 1, with the row id.
        Dim body As New BodyBuilder With {.TextBody = "rows"}
        Using zip As New MemoryStream()
            Using archive As New ZipArchive(zip, ZipArchiveMode.Create, True)
                For Each id In ids
                    Using w As New StreamWriter(archive.CreateEntry("From_2_To_1_Id_" & id & "_Time_1215.xml").Open())
                        w.Write(Row(id))
                    End Using
                Next
            End Using
            body.Attachments.Add(name, zip.ToArray())
        End Using
        Return New MimeMessage({MailboxAddress.Parse(MailServers.Address("branch"))}, {MailboxAddress.Parse(MailServers.Address("head"))}, "rows", body.ToMessageBody())
    End Function

    ''' <summary>
    ''' The branch is location 2 with link method 54, and location 1 has no e-mail address unless a
    ''' test sets one. It holds outbox rows 11 to 13 addressed to location 1.
    ''' </summary>
    Private Function Branch(ByVal name As String) As Site
        Dim site As New Site(name)
        site.MakeLocation(2, "Branch", 54)
        site.AddLocation(1, "HeadOffice")
        servers.Account(site, 2, "branch")
        For id = 11 To 13
            site.AddOutbox(id, Row(id), 1)
        Next
        Return site
    End Function

    ''' <summary>
    ''' The head office is location 1, logging in as "head"; a password argument replaces the real
    ''' one.
    ''' </summary>
    Private Function HeadOffice(ByVal name As String, Optional ByVal password As String = Nothing) As Site
        Dim site As New Site(name)
        site.MakeLocation(1, "HeadOffice", 54)
        site.AddLocation(2, "Branch")
        servers.Account(site, 1, "head", password)
        Return site
    End Function

    ''' <summary>
    ''' The three outbox rows go to the head's address. The test expects two messages whose zips
    ''' hold 1 and 2 entries, that all three rows end up marked uploaded, and that the Export folder
    ''' is emptied.
    ''' </summary>
    <Fact>
    Public Sub EmailSendMailsEachZipToTheLocationAddress()
        Using site = Branch("mailsend")
            site.Exec("UPDATE LocationMaster SET EmailAddress = @p0 WHERE LocationID = 1", MailServers.Address("head"))
            site.SetSetting("MLLoopCount", "2")
            site.Start("start")
            Assert.True(Site.WaitFor(Function() servers.Files("head").Length = 2, 60))
            Assert.True(Site.WaitFor(Function() Directory.GetFiles(Path.Combine(site.Folder, "Export"), "*", SearchOption.AllDirectories).Length = 0, 10))
            Assert.Equal(3, site.Count("OutBoxData WHERE IsUploaded = 1"))
            Dim entries As New List(Of Integer)
            For Each message In servers.Mailbox("head")
                Assert.Equal(MailServers.Address("branch"), message.From.Mailboxes.Single().Address)
                Assert.StartsWith("FusionERP DataTransfer (", message.Subject)
                ' CR characters are removed so the expected body matches whatever line endings the
                ' message uses.
                Assert.Contains("From : Branch" & vbLf & "To : HeadOffice" & vbLf & "File Name : ", message.TextBody.Replace(vbCr, ""))
                Dim attachment = DirectCast(message.Attachments.Single(), MimePart)
                Assert.StartsWith("From_2_To_1_Time_", attachment.FileName)
                Using zip As New MemoryStream()
                    attachment.Content.DecodeTo(zip)
                    entries.Add(New ZipArchive(zip).Entries.Count)
                End Using
            Next
            ' The order of messages in the mailbox is not fixed, so the entry counts are sorted
            ' before the comparison.
            Assert.Equal({1, 2}, entries.OrderBy(Function(n) n))
        End Using
    End Sub

    ''' <summary>
    ''' Location 1 keeps its empty address here. The 8-second sleep gives the program time to try
    ''' sending before the test checks that the zip stays and nothing is mailed.
    ''' </summary>
    <Fact>
    Public Sub EmailSendKeepsTheZipWhenTheLocationHasNoAddress()
        Using site = Branch("mailnoaddress")
            site.Start("start")
            Dim folder = Path.Combine(site.Folder, "Export", "HeadOffice")
            Assert.True(Site.WaitFor(Function() Directory.Exists(folder) AndAlso Directory.GetFiles(folder, "From*.zip").Length = 1, 60))
            Threading.Thread.Sleep(8000)
            Assert.Single(Directory.GetFiles(folder))
            Assert.Empty(servers.Files("head"))
        End Using
    End Sub

    ''' <summary>A zip for a location with no row is kept, not mailed to the address of the zip before it.</summary>
    <Fact>
    Public Sub EmailSendKeepsTheZipOfAnUnknownLocation()
        ' Location 9 has no LocationMaster row. With the outbox emptied, only the two prepared
        ' zips exist: the one for location 1 should be mailed, and the stray one under Gone should
        ' stay on disk.
        Using site = Branch("mailunknown")
            site.Exec("DELETE FROM OutBoxData")
            site.Exec("UPDATE LocationMaster SET EmailAddress = @p0 WHERE LocationID = 1", MailServers.Address("head"))
            Dim export = Path.Combine(site.Folder, "Export"), stray = Path.Combine(site.Folder, "Export", "Gone", "From_2_To_9_Time_1_pc_mac.zip")
            Directory.CreateDirectory(Path.GetDirectoryName(stray))
            OfflineTests.MakeZip(Path.Combine(export, "From_2_To_1_Time_1_pc_mac.zip"), "From_2_To_1_Id_5_Time_1.xml", Row(5))
            OfflineTests.MakeZip(stray, "From_2_To_9_Id_6_Time_1.xml", Row(6))
            site.Start("start")
            Assert.True(Site.WaitFor(Function() servers.Files("head").Length = 1, 60))
            ' After the first message arrives, the test waits a few more seconds so a second,
            ' wrong mailing would still be caught.
            Threading.Thread.Sleep(3000)
            Assert.Single(servers.Files("head"))
            Assert.True(File.Exists(stray))
        End Using
    End Sub

    ''' <summary>
    ''' The attachment name follows the From_2_To_1 pattern. Both rows must be stored, the message
    ''' deleted from the POP3 mailbox, and the Import folder left empty.
    ''' </summary>
    <Fact>
    Public Sub EmailReceiveImportsTheAttachedRowsAndDeletesTheMessages()
        Using site = HeadOffice("mailreceive")
            servers.Deliver("head", Attached("From_2_To_1_Time_1215_host_MAC.zip", 21, 22))
            site.Start("start")
            Assert.True(Site.WaitFor(Function() site.Count("InboxData") = 2, 60))
            Assert.Equal(Row(21), site.Scalar("SELECT InboxXML FROM InboxData WHERE ID = 21"))
            Assert.Empty(servers.Files("head"))
            Assert.Empty(Directory.GetFiles(Path.Combine(site.Folder, "Import")))
        End Using
    End Sub

    ''' <summary>
    ''' One message has a zip whose name does not follow the From/To pattern, and the other has no
    ''' attachment. Both messages must be deleted, and nothing imported or saved under Import.
    ''' </summary>
    <Fact>
    Public Sub EmailReceiveDeletesMessagesWithoutAFromToAttachmentAndImportsNothing()
        Using site = HeadOffice("mailother")
            servers.Deliver("head", Attached("report.zip", 31))
            servers.Deliver("head", New MimeMessage({MailboxAddress.Parse(MailServers.Address("branch"))}, {MailboxAddress.Parse(MailServers.Address("head"))}, "hello", New TextPart("plain") With {.Text = "no rows"}))
            site.Start("start")
            Assert.True(Site.WaitFor(Function() servers.Files("head").Length = 0, 60))
            ' The log line plus a 3-second pause make sure the run has moved past receiving before
            ' the counts are checked.
            Assert.True(site.WaitForLog("Sending thread started"))
            Threading.Thread.Sleep(3000)
            Assert.Equal(0, site.Count("InboxData"))
            Assert.False(File.Exists(Path.Combine(site.Folder, "Import", "report.zip")))
        End Using
    End Sub

    <Fact>
    Public Sub EmailReceiveWithAWrongPasswordLogsAndGoesOn()
        Using site = HeadOffice("mailpassword", "wrong")
            servers.Deliver("head", Attached("From_2_To_1_Time_1215_host_MAC.zip", 41))
            site.Start("start")
            Assert.True(site.WaitForLog("Error connecting to the POP server: "))
            Assert.True(site.WaitForLog("Sending thread started"))
            ' Splitting on the error text yields more than two parts only when the text appears at
            ' least twice; for example, two errors give three parts. This shows that receiving is
            ' tried again after a failed login, and the message stays on the server.
            Assert.True(Site.WaitFor(Function() site.Log.Split({"Error connecting to the POP server"}, StringSplitOptions.None).Length > 2, 30))
            Assert.Single(servers.Files("head"))
            Assert.Equal(0, site.Count("InboxData"))
        End Using
    End Sub
End Class
