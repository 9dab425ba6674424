Imports System.IO
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports nsoftware.IPWorksZip
Imports System.Management
Imports System.Xml.Linq
Imports System.Configuration
Imports System.Collections.ObjectModel

''' <summary>
''' Holds the state and routines that move outbox rows to other locations and bring their data back.
''' IP and relay links go through a WCF service client. Other links write XML files into the export
''' folder, zip them, and send them by SMTP, by FTP or as an offline copy, while the receiving side
''' downloads, unzips and saves files into the inbox. Settings are loaded into GLOBAL_HashTable
''' first and copied into the module's string fields just before use.
''' </summary>
Module MdlDataSendReceive

    Private email As New SmtpClient

    Private TCP As TcpClient
    Private stream As NetworkStream
    Private ReadBuffer(256) As Byte
    Private StreamReaderCallback As AsyncCallback

    Private streamSSl As SslStream
    Private Server As TcpClient
    Private NetStrm As NetworkStream
    Private RdStrm As StreamReader

    ''' <summary>
    ''' PopConnection, SendEMail and SendReplyEMail share these fields. StrSSL is only assigned in
    ''' PopConnection, so both send methods reuse whatever value that call last left.
    ''' </summary>
    Dim strFrom As String
    Dim strTo As String
    Dim strmsg As String
    Dim strSubj As String
    Dim strEmailId As String
    Dim strEmailPass As String
    Dim strAuthentication As String
    Dim strIncomingServer As String
    Dim strIncomingPort As String
    Dim strOutgoingServer As String
    Dim strOutgoingPort As String
    Dim StrSSL As String

    ''' <summary>
    ''' The send, receive, API and link routines each end by clearing their own on/off flag and
    ''' aborting the matching thread held here.
    ''' </summary>
    Public threadTimer As Threading.Thread
    Public threadReceiveTimer As Threading.Thread
    Public threadmail As Threading.Thread
    Public threadLinkURLTimer As Threading.Thread
    Public threadAPIURLTimer As Threading.Thread
    Private EmailQueue As String
    Public MailRowCode As Double
    Public MailLocCode As Double
    Public ReMailRowCode As String
    Public IsLinkActivate As Boolean
    Public timeInterval As String

    Public BuddyPresence As New Hashtable
    Public ArrBuddyList As String = ""
    Public BuddyGroupName As String

    ''' <summary>
    ''' Visual Basic array declarations give the upper index, so FtpFileArray has 101 slots and
    ''' ReadBuffer has 257 bytes.
    ''' </summary>
    Public FtpFileArray(100) As String
    Public FtpFileCounter As Integer = 0

    ''' <summary>
    ''' ImportToDisc compares DBVersion as text. An exact match with an incoming Version attribute
    ''' accepts the file, and an ordinal string comparison against it selects the older-version
    ''' branch.
    ''' </summary>
    Public DBVersion As String = "1.0001"
    Public MLDBVersion As Double = 1.0001
    Public IncomingDBVersion As Double = 1.0001

    ''' <summary>
    ''' MimeDecode fills these two lists together, so the same index holds a part's name and its
    ''' decoded file.
    ''' </summary>
    Public arrTempfiles As New ArrayList
    Public ListAttachfiles As New ArrayList

    Public LocalHash As String = ""
    ''' <summary>
    ''' iSendCount and iRecvCount go up by one on each run that ends early or finds nothing. They
    ''' reset to zero when a request notice or a row goes through.
    ''' </summary>
    Public iSendCount As Integer = 0
    Public iRecvCount As Integer = 0
    Public WaitLoop As Integer = 300000 'After Sending and Receiving TimerWaitLoop millisec before next call of Sending  and receiving'


#Region "MAIL"
    ''' <summary>
    ''' Loads the mail account row returned by clsSQL.Server into GLOBAL_HashTable. The stored
    ''' password is decrypted, and a result of "-1" is stored as an empty password. When no row
    ''' comes back the keys keep their old values, so SendEMail calls this again on its next attempt
    ''' while any of them is still empty.
    ''' </summary>
    Public Sub InitializeEmailAccount()
        Dim ds As New DataSet
        Dim TempEmailPass As String = ""
        ' list is a shared parameter list. It is cleared right after the call so the next query
        ' does not inherit these parameters.
        ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.Server, list)
        list.Clear()
        If ds.Tables(0).Rows.Count > 0 Then

            TempEmailPass = DecryptVal(ds.Tables(0).Rows(0)("EmailPassword").ToString)
            If TempEmailPass = "-1" Then
                TempEmailPass = ""
            End If
            HashTableAddOrUpdate(HTKey.LinkEmailid, ds.Tables(0).Rows(0)("EmailAddress").ToString)
            HashTableAddOrUpdate(HTKey.LinkEmailPass, TempEmailPass)
            HashTableAddOrUpdate(HTKey.LinkIncomingServer, ds.Tables(0).Rows(0)("IncomingMailServer").ToString)
            HashTableAddOrUpdate(HTKey.LinkIncomingPort, ds.Tables(0).Rows(0)("IncomingServerport").ToString)
            HashTableAddOrUpdate(HTKey.LinkOutgoingServer, ds.Tables(0).Rows(0)("OutgoingMailServer").ToString)
            HashTableAddOrUpdate(HTKey.linkOutgoingPort, ds.Tables(0).Rows(0)("OutgoingServerport").ToString)
            HashTableAddOrUpdate(HTKey.LinkAuthentication, ds.Tables(0).Rows(0)("OutgoingAuthentication").ToString)
            HashTableAddOrUpdate(HTKey.LinkUseSSL, ds.Tables(0).Rows(0)("UseSSL").ToString)
        End If
        ds.Clear()
    End Sub
    ''' <summary>
    ''' Copies the incoming-server settings from GLOBAL_HashTable into the module fields, then
    ''' configures and connects FrmTransfer.Pops1. It is also the only place that sets StrSSL, which
    ''' SendEMail and SendReplyEMail read without refreshing. This call therefore has to run before
    ''' either of them; until it does, CBool of the unset field throws and the send is logged as
    ''' failed.
    ''' </summary>
    Public Sub PopConnection()
        Try
            strIncomingServer = GLOBAL_HashTable(HTKey.LinkIncomingServer).ToString
            strIncomingPort = GLOBAL_HashTable(HTKey.LinkIncomingPort).ToString
            strEmailId = GLOBAL_HashTable(HTKey.LinkEmailid).ToString
            strEmailPass = GLOBAL_HashTable(HTKey.LinkEmailPass).ToString
            StrSSL = GLOBAL_HashTable(HTKey.LinkUseSSL).ToString
            strAuthentication = GLOBAL_HashTable(HTKey.LinkAuthentication).ToString
            FrmTransfer.Pops1.MailServer = strIncomingServer
            ' CInt throws on an empty or non-numeric port. The catch below logs it, and Connect is
            ' never reached.
            FrmTransfer.Pops1.MailPort = CInt(strIncomingPort)
            FrmTransfer.Pops1.User = strEmailId
            FrmTransfer.Pops1.Password = strEmailPass
            If CBool(StrSSL) Then
                FrmTransfer.Pops1.SSLStartMode = nsoftware.IPWorksSSL.PopsSSLStartModes.sslAutomatic
            Else
                FrmTransfer.Pops1.SSLStartMode = nsoftware.IPWorksSSL.PopsSSLStartModes.sslNone
            End If
            ' The mechanism is only assigned when authentication is on; when it is off, the
            ' component keeps whatever mechanism it already had.
            If CBool(strAuthentication) Then
                FrmTransfer.Pops1.AuthMechanism = nsoftware.IPWorksSSL.PopsAuthMechanisms.amUserPassword
            End If
            FrmTransfer.Pops1.Connect()

        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorConnectingPOPServer + ": " + ex.Message, LogType.Sync)
        End Try
    End Sub
#End Region

#Region "Export and Import"
    ''' <summary>
    ''' Mails each zip found under the export path to the address of the location the zip is
    ''' addressed to. A zip is deleted only after a successful send, so unsent zips are picked up
    ''' again on the next run. The target location ID is field 3 of the path split on underscores: a
    ''' zip named From_3_To_7_Time_... gives 7, provided no underscore appears earlier in the path.
    ''' </summary>
    Public Function SendAttachedEmail() As Boolean
        Dim ds As New DataSet
        Dim CurrentDT As String
        Dim ToMailID As String = ""
        Dim ExportPath As String
        Dim CurrentLocationID As Integer
        Dim CurrentLocationName As String
        Dim i As Integer
        Dim LocId As Integer
        Dim RetVal As Boolean
        Dim AttachFile As String = ""
        Dim foundFiles As ReadOnlyCollection(Of String)
        ExportPath = GLOBAL_HashTable.Item(HTKey.ExportPath)
        CurrentLocationID = GLOBAL_HashTable.Item(HTKey.MLDefaultLocation)
        CurrentLocationName = GLOBAL_HashTable.Item(HTKey.MLCurrentLocationName)
        Dim EntBody As String = ""
        Dim EntSubject As String = ""
        Dim LocName As String = ""

        ' Assigning DateTime.Now to a String uses the current culture's date and time format. The
        ' Replace calls strip colons, AM/PM, slashes and spaces, so a time of 2:05:09 PM
        ' contributes 20509 to the stamp. Any other separator the culture uses stays in.
        CurrentDT = DateTime.Now
        CurrentDT = Replace(CurrentDT, ":", "")
        CurrentDT = Replace(CurrentDT, "PM", "")
        CurrentDT = Replace(CurrentDT, "AM", "")
        CurrentDT = Replace(CurrentDT, "/", "")
        CurrentDT = Replace(CurrentDT, " ", "")
        ' FindInFiles matches on file contents, not names. It returns each *.zip in any subfolder
        ' whose bytes contain From, ignoring case.
        foundFiles = My.Computer.FileSystem.FindInFiles(ExportPath, "From", True, FileIO.SearchOption.SearchAllSubDirectories, "*.zip")
        If foundFiles.Count > 0 Then
            Try
                For i = 0 To foundFiles.Count - 1
                    AttachFile = foundFiles.Item(i)
                    LocId = ParseRemoteFile(foundFiles.Item(i), 3)
                    ' When the location has no row, ToMailID stays empty, so the zip is not sent
                    ' and remains on disk.
                    ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "Select EmailAddress,LocationName From LocationMaster where LocationID=" & LocId)
                    ToMailID = ""
                    If ds.Tables(0).Rows.Count > 0 Then
                        ToMailID = ds.Tables(0).Rows(0)("EmailAddress").ToString
                        LocName = ds.Tables(0).Rows(0)("LocationName").ToString
                    End If
                    CurrentDT = DateTime.Now
                    CurrentDT = Replace(CurrentDT, ":", "")
                    CurrentDT = Replace(CurrentDT, "PM", "")
                    CurrentDT = Replace(CurrentDT, "AM", "")
                    CurrentDT = Replace(CurrentDT, "/", "")
                    CurrentDT = Replace(CurrentDT, " ", "")
                    EntSubject = "FusionERP DataTransfer " & "(" & CurrentDT & ")"

                    ' The file name shown in the body is the last segment of the path split on
                    ' backslashes.
                    EntBody = "FusionERP DataTransfer " & vbCrLf &
                                 "------------------------- " & vbCrLf & " " & vbCrLf &
                                 "From : " & CurrentLocationName & vbCrLf &
                                 "To : " & LocName & vbCrLf &
                                 "File Name : " & AttachFile.Split("\"c)(UBound(AttachFile.Split("\"c))) & vbCrLf & " " & vbCrLf & "------------------------- " & vbCrLf

                    If ToMailID <> "" Then
                        If SendEMail(AttachFile, ToMailID, EntBody, EntSubject) Then
                            ' A failed delete is ignored. The zip would then be found and mailed
                            ' again on the next run.
                            Try
                                File.Delete(AttachFile)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Next
            Catch ex As Exception
                logger.Log(My.Resources.BraviRia.ErrorSendingEmails + ": " + ex.Message, LogType.Sync)
            End Try
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Sends one plain-text message with a single attachment over a new SmtpClient built from the
    ''' GLOBAL_HashTable settings, and returns True only after Send returns. If the sender, outgoing
    ''' server or port is still empty, it loads the account and exits with the default False, so the
    ''' caller keeps the file and the next call has the settings. An empty recipient returns False
    ''' without sending, and any exception is logged and returns False.
    ''' </summary>
    Public Function SendEMail(ByVal AttachFileName As String, ByVal ToEmailID As String, ByVal MessageText As String, ByVal Messagesubject As String) As Boolean
        Dim strmsgF As String
        Try
            If GLOBAL_HashTable(HTKey.LinkEmailid) = "" Or GLOBAL_HashTable(HTKey.LinkOutgoingServer) = "" Or GLOBAL_HashTable(HTKey.linkOutgoingPort) = "" Then
                InitializeEmailAccount()
                Exit Function
            End If
            strFrom = GLOBAL_HashTable(HTKey.LinkEmailid).ToString
            strEmailId = GLOBAL_HashTable(HTKey.LinkEmailid).ToString
            strEmailPass = GLOBAL_HashTable(HTKey.LinkEmailPass).ToString
            strAuthentication = GLOBAL_HashTable(HTKey.LinkAuthentication).ToString
            strOutgoingServer = GLOBAL_HashTable(HTKey.LinkOutgoingServer).ToString
            strOutgoingPort = GLOBAL_HashTable(HTKey.linkOutgoingPort).ToString
            Dim from As New MailAddress(strFrom)
            Dim mail As SmtpClient
            mail = New SmtpClient
            mail.Host = strOutgoingServer
            mail.Port = CInt(strOutgoingPort)
            If CBool(strAuthentication) = True Then
                mail.Credentials = New NetworkCredential(strEmailId, strEmailPass)
            End If
            ' StrSSL is not refreshed here; it holds the value PopConnection last stored.
            If CBool(StrSSL) = True Then
                mail.EnableSsl = True
            Else
                mail.EnableSsl = False
            End If
            mail.DeliveryMethod = SmtpDeliveryMethod.Network
            strTo = ToEmailID
            If strTo = "" Then
                Return False
            Else
                Dim toAddress As New MailAddress(strTo)
                Dim RowId As String
                RowId = GLOBAL_HashTable(HTKey.MLDefaultLocation)
                Dim email As New MailMessage(from, toAddress)
                email.IsBodyHtml = False
                strmsgF = MessageText
                email.Body = strmsgF.Trim()
                ' Under the .NET Framework, Encoding.Default is the machine's current ANSI code
                ' page.
                email.BodyEncoding = System.Text.Encoding.Default
                email.Subject = Messagesubject
                Dim attach As Net.Mail.Attachment
                attach = New System.Net.Mail.Attachment(AttachFileName)
                email.Attachments.Add(attach)
                mail.Send(email)
                SendEMail = True
                ' Disposing the attachment releases its open handle on the file. This must happen
                ' before SendAttachedEmail deletes the zip after this method returns True.
                attach.Dispose()
                email.Attachments.Clear()
                email.Dispose()
                email = Nothing
                mail = Nothing
                releaseObject(attach)
                releaseObject(email)
                releaseObject(mail)
            End If
        Catch ex As Exception
            SendEMail = False
            logger.Log(My.Resources.BraviRia.ErrorSendingEmails + ": " + ex.Message, LogType.Sync)
        End Try
    End Function
    ''' <summary>
    ''' Sends a plain-text reply whose subject is Find: followed by RowId, using the same outgoing
    ''' settings as SendEMail. Unlike SendEMail, it has no empty-setting check and no attachment.
    ''' RowId must convert to an Integer: for text such as abc, the ID assignment throws and the
    ''' error is logged before anything is sent. Failures are only logged, never returned.
    ''' </summary>
    Public Sub SendReplyEMail(ByVal RowId As String, ByVal recipient As String, ByVal Body As String)
        Dim strmsgF As String

        Try

            strFrom = GLOBAL_HashTable(HTKey.LinkEmailid).ToString
            strEmailId = GLOBAL_HashTable(HTKey.LinkEmailid).ToString
            strEmailPass = GLOBAL_HashTable(HTKey.LinkEmailPass).ToString
            strAuthentication = GLOBAL_HashTable(HTKey.LinkAuthentication).ToString
            strOutgoingServer = GLOBAL_HashTable(HTKey.LinkOutgoingServer).ToString
            strOutgoingPort = GLOBAL_HashTable(HTKey.linkOutgoingPort).ToString

            Dim from As New MailAddress(strFrom)
            Dim mail As SmtpClient
            mail = New SmtpClient


            mail.Host = strOutgoingServer
            mail.Port = CInt(strOutgoingPort)
            If CBool(strAuthentication) = True Then
                mail.Credentials = New NetworkCredential(strEmailId, strEmailPass)
            End If
            If CBool(StrSSL) = True Then
                mail.EnableSsl = True
            Else
                mail.EnableSsl = False
            End If
            mail.DeliveryMethod = SmtpDeliveryMethod.Network

            strTo = recipient
            Dim toAddress As New MailAddress(strTo)
            Dim ID As Integer
            ID = RowId
            Dim email As New MailMessage(from, toAddress)
            email.IsBodyHtml = False
            email.Body = Body
            email.Subject = "Find:" + RowId
            mail.Send(email)


        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorSendingEmails + ": " + ex.Message, LogType.Sync)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the export and import folders from the clsSQL.Server row and falls back to Export and
    ''' Import under the application folder. A missing key also takes the fallback, because Nothing
    ''' compared with an empty string is True in Visual Basic.
    ''' </summary>
    Public Sub InitializeExportImportPath()
        Dim ds As New DataSet

        Dim currentDir As String = System.IO.Directory.GetCurrentDirectory()
        Dim parentDir As IO.DirectoryInfo = System.IO.Directory.GetParent(currentDir)

        ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.Server, list)
        list.Clear()
        If ds.Tables(0).Rows.Count > 0 Then

            HashTableAddOrUpdate(HTKey.ExportPath, ds.Tables(0).Rows(0)("ExportFolder").ToString)
            HashTableAddOrUpdate(HTKey.ImportPath, ds.Tables(0).Rows(0)("ImportFolder").ToString)
        End If

        If GLOBAL_HashTable(HTKey.ExportPath) = "" Then
            HashTableAddOrUpdate(HTKey.ExportPath, My.Application.Info.DirectoryPath & "\Export")
        End If
        If GLOBAL_HashTable(HTKey.ImportPath) = "" Then
            HashTableAddOrUpdate(HTKey.ImportPath, My.Application.Info.DirectoryPath & "\Import")
        End If
        ds.Clear()
    End Sub

    ''' <summary>
    ''' Chooses the remote data service address and reads the local one, ending the process when
    ''' either is required but missing. RemoteSevicePath ends as, in order of preference: the
    ''' RemoteService app setting if both checks pass for it, else the first option entry whose port
    ''' check passes, else the first entry. It is empty when the option is empty. A value stored by
    ''' an earlier call is kept when no entry passes.
    ''' </summary>
    Public Sub InitializeServicePath()
        Dim servicePath() As String
        Dim LocalServicePath As String
        Dim remoteServicepath As String

        Dim strRemotePath As String = GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.RemoteDataService)
        Dim i As Integer

        ' A single address without a comma gets ReDim servicePath(1), which creates two slots. The
        ' second stays Nothing and is skipped by the Nothing check in the loop.
        If InStr(strRemotePath, ",") > 0 Then
            servicePath = strRemotePath.Split(","c)
        ElseIf strRemotePath <> "" Then
            ReDim servicePath(1)
            servicePath(0) = strRemotePath
        End If

        If Not servicePath Is Nothing Then
            For i = 0 To UBound(servicePath)
                If Not (servicePath(i) Is Nothing) Then
                    If Not servicePath(i).Contains("http://") Then
                        servicePath(i) = "http://" & servicePath(i)
                    End If
                    If Not servicePath(i).Contains("/fr6") Then
                        servicePath(i) = servicePath(i) & "/fr6"
                    End If

                    If CheckServicePORTStatus(servicePath(i)) Then
                        HashTableAddOrUpdate(HTKey.RemoteSevicePath, servicePath(i))
                        Exit For
                    End If
                End If
            Next
            If GLOBAL_HashTable(HTKey.RemoteSevicePath) Is Nothing Or GLOBAL_HashTable(HTKey.RemoteSevicePath) = "" Then
                HashTableAddOrUpdate(HTKey.RemoteSevicePath, servicePath(0))
            End If
        Else
            HashTableAddOrUpdate(HTKey.RemoteSevicePath, "")
        End If

        remoteServicepath = ConfigurationManager.AppSettings("RemoteService")
        If remoteServicepath <> "" Then
            If Not remoteServicepath.Contains("http://") Then
                remoteServicepath = "http://" & remoteServicepath
            End If
            If Not remoteServicepath.Contains("/fr6") Then
                remoteServicepath = remoteServicepath & "/fr6"
            End If
            ' The app setting replaces the address chosen from the option only when both the port
            ' check and the host check pass for it.
            If CheckServicePORTStatus(remoteServicepath) AndAlso CheckHOStatus(remoteServicepath) Then
                HashTableAddOrUpdate(HTKey.RemoteSevicePath, remoteServicepath)
            End If
        End If

        ' With the IP link and no remote option there is nothing to connect to, so End stops the
        ' whole process at once.
        If strRemotePath = "" Then
            If GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP Then
                logger.Log("No Remote Data Service found", LogType.Sync)
                End
            End If
        End If

        LocalServicePath = ""

        Try
            ' The local address is taken from the address attribute of each node under the last
            ' child of the config root's last child, and the last such node wins. Any read or
            ' parse error leaves it empty, which ends the process just below.
            Dim configPath As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe.config"
            Dim xRoot As XElement = XElement.Load(configPath)
            Dim xmlDoc As New Xml.XmlDocument()
            xmlDoc.Load(configPath)
            For Each node As Xml.XmlNode In xmlDoc.DocumentElement.LastChild.LastChild
                LocalServicePath = node.Attributes("address").InnerText
            Next
            HashTableAddOrUpdate(HTKey.LocalServicePath, LocalServicePath)
        Catch ex As Exception

        End Try
        If LocalServicePath = "" Then
            logger.Log("No Local Data Service found", LogType.Sync)
            End
        End If
        ' Mono's WCF reads its client configuration unsafely: the first client is made here, before
        ' the send and receive threads make theirs at the same moment.
        Dim firstClient As New IxrinixService.Service1Client

    End Sub
    ''' <summary>
    ''' Writes one outbox row's OutBoxXml to ExportPath\LocationName\ and only then marks the row
    ''' through clsSQL.UpdateOutBoxData, so a row whose write fails stays unmarked and is exported
    ''' again. The name encodes the route for ParseRemoteFile: source 3, target 7 and row 12 give
    ''' From_3_To_7_Id_12_Time_&lt;stamp&gt;.xml. Returns False when the export path is empty or
    ''' anything throws.
    ''' </summary>
    Public Function ExportFromDisc(ByVal Drow As DataRow) As Boolean
        Dim CurrentDT As String
        Dim ds As New DataSet
        Dim FileName As String
        Dim CurrentLocationID As Integer = GLOBAL_HashTable.Item(HTKey.MLDefaultLocation)
        Dim OutBoxID As String
        Dim LocId As Integer
        Dim ToLocationID As Integer = Drow("LocationId")
        Dim ToLocationName As String = Drow("LocationName")
        CurrentDT = DateTime.Now
        CurrentDT = Replace(CurrentDT, ":", "")
        CurrentDT = Replace(CurrentDT, "PM", "")
        CurrentDT = Replace(CurrentDT, "AM", "")
        CurrentDT = Replace(CurrentDT, "/", "")
        CurrentDT = Replace(CurrentDT, " ", "")

        If GLOBAL_HashTable(HTKey.ExportPath).ToString = "" Then
            Return False

        End If
        Try
            OutBoxID = Drow("ID")
            LocId = Drow("LocationId")
            FileName = "From_" & CurrentLocationID & "_" & "To_" & ToLocationID.ToString + "_Id_" & OutBoxID & "_Time_" & CurrentDT + ".xml"
            ' The folder ACL gives CREATOR OWNER full control, inherited by subfolders and files.
            ' It only applies when the folder is created here.
            Dim FolderRights As New System.Security.AccessControl.DirectorySecurity
            ' Add the FileSystemAccessRule to the security settings. 
            FolderRights.AddAccessRule((New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.CreatorOwnerSid, Nothing), System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)))

            Dim LocFile As String = GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & ToLocationName & "\" & FileName
            If My.Computer.FileSystem.DirectoryExists(GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & ToLocationName & "\") = False Then
                ' Create the Directory if it does not exist.
                IO.Directory.CreateDirectory(GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & ToLocationName & "\", FolderRights)
            End If
            ' FileMode.Create truncates an existing file, so the seek to the end lands at position
            ' zero and the content is replaced rather than appended.
            Using FS As New FileStream(LocFile, FileMode.Create, FileAccess.Write)
                Dim Str As New StreamWriter(FS)
                Str.BaseStream.Seek(0, SeekOrigin.End)
                Str.WriteLine(Drow("OutBoxXml"))
                Str.Flush()
                Str.Close()
            End Using
            ExportFromDisc = True
            list2.Clear()
            clsUtility.AddInputParameter(list2, "rowid", OutBoxID)
            clsDataAccess.ExecuteNonQuery(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.UpdateOutBoxData, list2)
            list2.Clear()

        Catch ex As Exception

            ExportFromDisc = False
            ' The error text is matched against Incorrect function to log a dedicated resource
            ' message instead of the raw exception text.
            If ex.Message.Contains("Incorrect function") Then
                logger.Log(My.Resources.BraviRia.ErrorinExporting, LogType.Sync)
            Else
                logger.Log(My.Resources.BraviRia.ErrorExportingData + ": " + ex.Message, LogType.Sync)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Unzips the zips at the top of the import folder, then saves every XML file under it into the
    ''' inbox. Each file is deleted once it is saved or rejected. A file that throws is logged and
    ''' left in place, so it is tried again on the next run.
    ''' </summary>
    Public Sub ImportToDisc()
        Dim LocStr As String
        Dim LocFiles As ReadOnlyCollection(Of String)
        Dim RemoteLocationID As Integer
        Dim i As Integer
        Dim ImportPath As String
        ImportPath = GLOBAL_HashTable(HTKey.ImportPath) & "\"
        Dim ServerSentDateTime As Double
        Dim ZipFiles As ReadOnlyCollection(Of String)

        Try
            Dim FolderRights As New System.Security.AccessControl.DirectorySecurity
            ' Add the FileSystemAccessRule to the security settings. 
            FolderRights.AddAccessRule((New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.CreatorOwnerSid, Nothing), System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)))

            If My.Computer.FileSystem.DirectoryExists(ImportPath) = False Then
                ' Create the Directory if it does not exist.
                IO.Directory.CreateDirectory(ImportPath, FolderRights)
            End If

            ' The zip search matches content containing From, ignoring case. SearchTopLevelOnly
            ' leaves zips in subfolders untouched.
            ZipFiles = My.Computer.FileSystem.FindInFiles(ImportPath, "From", True, FileIO.SearchOption.SearchTopLevelOnly, "*.zip")
            If ZipFiles.Count > 0 Then
                For i = 0 To ZipFiles.Count - 1
                    If UnZipFiles(ZipFiles.Item(i), ImportPath) Then
                        ' A zip is deleted only when UnZipFiles returns True. A zip it refuses or
                        ' fails on stays and is tried again on every run.
                        System.IO.File.Delete(ZipFiles.Item(i))
                    End If
                Next
            End If
            ' This search covers all subfolders and matches content containing </Sql>, ignoring
            ' case. XML files without that text are never imported or deleted.
            LocFiles = My.Computer.FileSystem.FindInFiles(ImportPath, "</Sql>", True, FileIO.SearchOption.SearchAllSubDirectories, "*.xml")
            For i = 0 To LocFiles.Count - 1
                Try
                    LocStr = My.Computer.FileSystem.ReadAllText(LocFiles.Item(i))
                    ' For an exported file From_3_To_7_Id_12_Time_x.xml, field 5 gives 12, the
                    ' sender's outbox row ID passed to SaveInbox, and field 1 gives 3, the sending
                    ' location.
                    ServerSentDateTime = ParseRemoteFile(LocFiles.Item(i), 5)
                    RemoteLocationID = ParseRemoteFile(LocFiles.Item(i), 1)
                    ' Check GUID 
                    Dim LocElement As XElement = XElement.Parse(LocStr)
                    ' A file is rejected only when the local GUID and the file's GUID attribute
                    ' are both non-empty and differ. A missing attribute, an empty attribute or an
                    ' empty local GUID lets the file through.
                    If (GLOBAL_HashTable(HTKey.MLGUID) <> "" And LocElement.Attributes("GUID").Any()) AndAlso LocElement.Attribute("GUID").Value <> "" AndAlso GLOBAL_HashTable(HTKey.MLGUID) <> LocElement.Attribute("GUID").Value Then
                        logger.Log(My.Resources.BraviRia.GUIDMismatch1 + " " + "(" & GLOBAL_HashTable(HTKey.MLGUID) & " : " & LocElement.Attribute("GUID").Value & ")" & My.Resources.BraviRia.GUIDMismatch2, LogType.Sync)
                        logger.Log(LocElement.ToString(), LogType.Sync)
                        ' Mismatched files are deleted as well as logged, so they are not retried.
                        System.IO.File.Delete(LocFiles.Item(i))
                        Continue For
                    End If

                    ' Check Version 
                    If (Not LocElement.Attribute("Version").Value Is Nothing AndAlso Val(LocElement.Attribute("Version").Value) >= 2.0122) OrElse LocElement.Attribute("Version").Value = DBVersion Then
                        ' Reaching here means the Version attribute, read with Val, is 2.0122 or
                        ' more, or equals DBVersion exactly as text: 2.1 passes, and so does
                        ' 1.0001. A file with no Version attribute throws on .Value, is logged by
                        ' the inner catch and stays on disk.
                        If SaveInbox(LocStr, ServerSentDateTime, 0) = True Then
                            System.IO.File.Delete(LocFiles.Item(i))
                        End If
                    ElseIf Not LocElement.Attribute("Version").Value Is Nothing AndAlso Val(LocElement.Attribute("Version").Value) < 2.0122 AndAlso LocElement.Attribute("Version").Value < DBVersion Then

                        ' An older version that is also below DBVersion as text is accepted only
                        ' when the XML contains delete but neither insert nor update. Its Version
                        ' is rewritten to DBVersion first. For example, 1.0000 sorts below 1.0001,
                        ' but 1.5 does not, because 5 sorts after 0, so 1.5 falls into the
                        ' rejection branch.
                        If ((LocStr.ToLower.Contains("insert") Or LocStr.ToLower.Contains("update")) = False) And LocStr.ToLower.Contains("delete") Then
                            LocStr = LocStr.Replace("Version=""" & LocElement.Attribute("Version").Value & """", "Version=""" & DBVersion & """")
                            If SaveInbox(LocStr, ServerSentDateTime, 0) = True Then
                                System.IO.File.Delete(LocFiles.Item(i))
                            End If
                        Else
                            logger.Log(My.Resources.BraviRia.ErrorinImport + ": " + My.Resources.BraviRia.VersionMismatch + " : " + DBVersion + " " + My.Resources.BraviRia.andIncomingVersion + " : " + LocElement.Attribute("Version").Value + "", LogType.Sync)
                            System.IO.File.Delete(LocFiles.Item(i))
                        End If
                    Else
                        ' Any other version is logged and its file is deleted, so it is not
                        ' retried.
                        logger.Log(My.Resources.BraviRia.ErrorinImport + ": " + My.Resources.BraviRia.VersionMismatch + " : " + DBVersion + " " + My.Resources.BraviRia.andIncomingVersion + " : " + LocElement.Attribute("Version").Value + "", LogType.Sync)
                        System.IO.File.Delete(LocFiles.Item(i))
                    End If
                    LocElement.RemoveAll()
                Catch ex As Exception
                    logger.Log(My.Resources.BraviRia.ErrorImportData + ": " + ex.Message, LogType.Sync)
                End Try
            Next

        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorImportData + ": " + ex.Message, LogType.Sync)
        End Try
    End Sub
    ''' <summary>
    ''' Returns one underscore-separated field of the whole string it is given, so an underscore in
    ''' a folder name before the file name shifts every position. A position past the last field
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Function ParseRemoteFile(ByVal fileName As String, ByVal SplitPos As Integer)
        'Function to parse remote location filename
        Return fileName.Split("_"c)(SplitPos)
    End Function
    ''' <summary>
    ''' Scans the archive's entry list first and refuses the whole archive, extracting nothing, if
    ''' any entry would land outside UnZipPath. Otherwise it extracts every entry there. It returns
    ''' True only after extraction, which is what lets ImportToDisc delete the zip. Any error is
    ''' logged and returns False.
    ''' </summary>
    Public Function UnZipFiles(ByVal ZipFileName As String, ByVal UnZipPath As String) As Boolean
        Try
            FrmTransfer.Zip1.ArchiveFile = ZipFileName
            FrmTransfer.Zip1.ExtractToPath = UnZipPath
            FrmTransfer.Zip1.Scan()
            For Each entry As nsoftware.IPWorksZip.ZIPFile In FrmTransfer.Zip1.Files
                If Not IsInsideFolder(UnZipPath, entry.CompressedName) Then
                    logger.Log(My.Resources.BraviRia.ErrorImportData + ": " + entry.CompressedName, LogType.Sync)
                    Return False
                End If
            Next
            FrmTransfer.Zip1.ExtractAll()

            Dim zipInfo As FileInfo = New FileInfo(ZipFileName)
            logger.Log("Import Done with the File '" + zipInfo.Name + "'", LogType.Sync)
            Return True
        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorExportingData + ": " + ex.Message, LogType.Sync)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resolves the entry against the base folder and checks that the result still starts with it.
    ''' With base C:\Imp, the base becomes C:\Imp\. An entry ..\x.xml resolves to C:\x.xml and
    ''' fails, while sub\x.xml resolves to C:\Imp\sub\x.xml and passes. The trailing separator stops
    ''' a sibling such as C:\Import from matching. Case is ignored, and an empty base means the
    ''' current directory.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal entryName As String) As Boolean
        Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        Dim targetPath As String = Path.GetFullPath(Path.Combine(basePath, entryName))
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Hands the message to clsDataAccess.SaveDataToInbox and reports success only when the shared
    ''' SaveTransferData is 0 afterwards. An exception returns False, which keeps the file for
    ''' another run.
    ''' </summary>
    Private Function SaveInbox(ByVal MsgXml As String, ByVal OutBoxId As Double, ByVal LocCode As Integer) As Boolean
        Try
            clsDataAccess.SaveDataToInbox(GLOBAL_HashTable(HTKey.MLDefaultLocation), MsgXml, OutBoxId, LocCode)
            If SaveTransferData = 0 Then
                SaveInbox = True
            Else
                SaveInbox = False
            End If
            xElement = Nothing
        Catch ex As Exception

            SaveInbox = False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Appends a timestamped line to Export.txt for type 1 or Import.txt for type 2, in the
    ''' ExportImport Log folder under the startup path, creating the folder first. Any other type
    ''' writes nothing. Each call opens and closes the file.
    ''' </summary>
    Public Sub CreateLog(ByVal strData As String, ByVal type As Integer)
        Dim strFilePath As String
        strFilePath = System.Windows.Forms.Application.StartupPath
        Dim sw As StreamWriter
        Try
            If Not Directory.Exists(strFilePath & "\ExportImport Log") Then
                Directory.CreateDirectory(strFilePath & "\ExportImport Log")
            End If

            If type = 1 Then 'Export
                sw = New StreamWriter(strFilePath + "\ExportImport Log\Export.txt", True)
                sw.Write("Date-Time: " & Now & " : " & "Export Message: " & strData & vbCrLf)
                sw.Close()
            ElseIf type = 2 Then 'Import
                sw = New StreamWriter(strFilePath + "\ExportImport Log\Import.txt", True)
                sw.Write("Date-Time: " & Now & " : " & "Import Message: " & strData & vbCrLf)
                sw.Close()
            End If

        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorLogfile + ": " + ex.Message, LogType.Sync)
        End Try


    End Sub
    ''' <summary>
    ''' Depth-first search returning the first node, in tree order, whose Text equals user exactly
    ''' and case-sensitively. It checks the node itself, then its children, then its following
    ''' siblings. Called with the first root node, it covers the whole tree; a Nothing node or no
    ''' match returns Nothing.
    ''' </summary>
    Public Function GetNode(ByVal node As TreeNode, ByVal user As String) As TreeNode
        Try
            If node Is Nothing Then
                Return Nothing
            ElseIf node.Text = user Then
                Return node
            End If

            If Not node.FirstNode Is Nothing Then
                Dim subNode As TreeNode = GetNode(node.FirstNode, user)
                If Not subNode Is Nothing Then
                    Return subNode
                ElseIf Not node.NextNode Is Nothing Then
                    Return GetNode(node.NextNode, user)
                End If
            ElseIf Not node.NextNode Is Nothing Then
                Return GetNode(node.NextNode, user)
            End If
        Catch ex As Exception
            logger.Log(ex.Message, LogType.Sync)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns 0.6 times DataLength rounded up, with a floor of 3000. For example, 10000 gives
    ''' 6000, and 2000 gives 1200, which is raised to 3000.
    ''' </summary>
    Private Function CreateSleepMethod(ByVal DataLength As Long) As Long
        Dim Ceiling As Long
        Ceiling = Math.Ceiling(0.6 * DataLength)
        If Ceiling < 3000 Then
            Ceiling = 3000
        End If
        Return Ceiling
    End Function
    ''' <summary>
    ''' Releases a COM reference when obj is one; for any other object ReleaseComObject throws
    ''' ArgumentException, which is swallowed. Setting obj to Nothing only affects this ByVal copy.
    ''' Every call ends with a full GC.Collect.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub
    ''' <summary>
    ''' Pulls outbox batches from the remote service, applies each row locally, then clears
    ''' ReceiveOnOff and aborts threadReceiveTimer. The While True loop repeats only through
    ''' Continue While: after a batch with rows it asks again from the last ID seen, and after an
    ''' empty batch with LastOutBoxID above 0 it starts again from ID 0. Every other path exits.
    ''' </summary>
    Public Sub ReceivedDataFromHOLocation()
        isMessageShow = False
        Dim ReceivedCount As Integer = 0
        Dim LastOutBoxID As Double = 0
        ' j counts accepted rows, starting at 1, and fetching stops once j passes 100 or is set to
        ' -1 when nothing is left. For example, 100 accepted rows take j to 101, so the next pass
        ' skips the fetch and the run ends.
        Dim j As Integer = 1
        Dim bHasData As Boolean = False
        While True
            Try
                Dim objService As New IxrinixService.Service1Client
                Try
                    ' Each pass builds a new client with the endpoint from SetRemoteAccess. The
                    ' client is closed after the fetch and aborted on error.
                    objService = SetRemoteAccess()
                    ' The request notice is sent once per run while Recdrequest is set. If it
                    ' throws, the run ends with iRecvCount raised and nothing fetched.
                    If Recdrequest Then
                        Try
                            Dim HOName As String
                            ' The device ID is ReturnMacInformation with colons removed, or
                            ' NoNetwork when that is empty. The notice text joins the location
                            ' name, machine name and device ID with underscores.
                            Dim clientDeviceID As String = Replace(ReturnMacInformation(), ":", "")
                            If clientDeviceID = "" Then
                                clientDeviceID = "NoNetwork"
                            End If
                            HOName = ReturnDataFromTable("LocationMaster", "LocationName", "LocationID", GLOBAL_HashTable(HTKey.MLDefaultLocation), True)
                            objService.AccessToHOData(" Recv request from " & HOName & "_" & System.Environment.MachineName & "_" & clientDeviceID, "", GLOBAL_HashTable(HTKey.MLDefaultLocation), False)
                            iRecvCount = 0
                            Recdrequest = False
                        Catch ex As Exception
                            iRecvCount += 1
                            Exit While
                        End Try
                    End If

                    bHasData = False
                    Dim LocData As String = ""
                    Dim isRes As Integer = 0
                    If j <> -1 AndAlso j <= 100 Then
                        Dim LocDs As New DataSet
                        Dim LocDataBin As Byte()
                        LocDataBin = Nothing
                        ' LocData comes back holding error text, and empty means success. The
                        ' batch starts after LastOutBoxID, and its size is RecvBatchSize read with
                        ' Val, so a missing or non-numeric value gives 0.
                        LocDataBin = objService.ReceiveDataFromRootLocation(LocData, GLOBAL_HashTable(HTKey.MLDefaultLocation), LastOutBoxID, Val(GLOBAL_HashTable(HTKey.RecvBatchSize)))
                        If Not LocDataBin Is Nothing Then
                            LocDs = DeCompressDataSet(LocDataBin)
                        End If
                        If objService.State <> CommunicationState.Closed Then
                            objService.Close()
                        End If
                        If LocData = "" Then
                            If Not LocDs Is Nothing AndAlso Not LocDs.Tables.Count = 0 AndAlso Not LocDs.Tables(0).Rows.Count = 0 Then
                                For i As Integer = 0 To LocDs.Tables(0).Rows.Count - 1
                                    Dim LocElement As XElement
                                    LocElement = XElement.Parse(LocDs.Tables(0).Rows(i).Item("OutboxXML"))
                                    If LocElement Is Nothing Then
                                        Continue For
                                    End If
                                    Dim OutBoxID As Double
                                    OutBoxID = LocDs.Tables(0).Rows(i).Item("ID")
                                    isRes = LocDs.Tables(0).Rows(i).Item("isResponse")
                                    iRecvCount = 0
                                    ' The fifth argument is True only while j is 1 or 100. j
                                    ' advances only when the row is reported as applied, but
                                    ' LastOutBoxID moves past every row. A row that is not applied
                                    ' is therefore not fetched again unless the query restarts
                                    ' from ID 0.
                                    bHasData = clsDataAccess.SysncDataToLocal(LocElement, OutBoxID, isRes, True, IIf(j = 1 Or j = 100, True, False), LocDs.Tables(0).Rows(i).Item("Priority"))
                                    LastOutBoxID = OutBoxID
                                    If bHasData Then
                                        ReceivedCount = ReceivedCount + 1
                                        j = j + 1
                                    End If
                                Next
                                Continue While
                            Else
                                If LastOutBoxID > 0 Then
                                    LastOutBoxID = 0
                                    Continue While
                                End If
                                iRecvCount += 1
                                j = -1
                            End If
                        ElseIf LocData.Contains("System.OutOfMemoryException") Then
                            logger.Log(My.Resources.BraviRia.ErrorReceiveData + "(Code 1): System.OutOfMemoryException while requesting huge data from HO Location", LogType.Sync)
                            logger.Log(My.Resources.BraviRia.ErrorReceiveData + " :Receive Batch size reduce to 1", LogType.Sync)
                            HashTableAddOrUpdate(HTKey.RecvBatchSize, 1)
                        Else
                            logger.Log(My.Resources.BraviRia.ErrorReceiveData + "(Code 1): " + LocData, LogType.Sync)
                        End If
                    End If
                    If ReceivedCount > 0 Then
                        logger.Log(My.Resources.BraviRia.NumberofdatareceivedIP + ": " & ReceivedCount, LogType.Sync)
                    End If
                    MemoryManagement.FlushMemory()
                    Exit While

                Catch ex As Exception
                    ' Any exception also drops the batch size to 1, so the next run asks for one
                    ' row at a time.
                    HashTableAddOrUpdate(HTKey.RecvBatchSize, 1)
                    logger.Log(My.Resources.BraviRia.ErrorReceiveData + "(Code 2): " + ex.Message, LogType.Sync)
                    objService.Abort()
                    iRecvCount += 1
                    Exit While
                End Try

            Catch ex As Exception
                HashTableAddOrUpdate(HTKey.RecvBatchSize, 1)
                logger.Log(My.Resources.BraviRia.ErrorReceiveData + "(Code 3): " + ex.Message, LogType.Sync)
                Exit While
            End Try
        End While
        ' The catch covers an unset or stopped thread. When this method runs on threadReceiveTimer
        ' itself, the abort ends that thread here.
        ReceiveOnOff = False
        Try
            threadReceiveTimer.Abort()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sends pending outbox rows by the configured link method, runs the packaging and transfer
    ''' steps for that method, then clears TimerOnOff and aborts threadTimer. IP and relay links
    ''' push up to 100 rows, lowest Priority then lowest ID first, through
    ''' clsDataAccess.SaveDataToRemoteLocation. EMAIL, FTP and Offline write rows to XML files
    ''' through ExportFromDisc. The early exits in the IP branch skip the packaging steps at the
    ''' end.
    ''' </summary>
    Public Sub SendOutBoxData()
        Dim j As Integer
        Dim GCNTotalData As Integer
        Dim GTotalData As Double
        Dim loopchk As Boolean
        Dim CurrentLocationID As Integer = 0
        Dim FailedLocationID As Integer = 0
        Dim ds As New DataSet
        Dim rs_temp1 As New DataSet
        Dim rs_temp2 As New DataSet
        Dim iMethodOfLink As Integer
        iMethodOfLink = GLOBAL_HashTable(HTKey.MethodOfLink)
        Dim StartPoint As Double = 0
        Dim MaxID As Double = 0
        Dim EndPoint As Double = 0
        GCNTotalData = 0
        GTotalData = 0
        j = 0
        loopchk = True

        Select Case iMethodOfLink
            Case MethodOfLink.IP, MethodOfLink.LinkWithoutIP
                isMessageShow = False
                ' The notice goes out once while Sendrequest is set and carries GetmasterData. If
                ' it throws, the run stops before any rows are read.
                If Sendrequest Then
                    Try
                        Dim HOName As String
                        Dim clientDeviceID As String = Replace(ReturnMacInformation(), ":", "")
                        If clientDeviceID = "" Then
                            clientDeviceID = "NoNetwork"
                        End If
                        HOName = ReturnDataFromTable("LocationMaster", "LocationName", "LocationID", GLOBAL_HashTable(HTKey.MLDefaultLocation), True)
                        Dim objService As New IxrinixService.Service1Client
                        Dim strInfo As String
                        objService = SetRemoteAccess()
                        strInfo = GetmasterData()
                        objService.AccessToHOData(" Send request from " & HOName & "_" & System.Environment.MachineName & "_" & clientDeviceID, strInfo, GLOBAL_HashTable(HTKey.MLDefaultLocation), True)
                        If objService.State <> CommunicationState.Closed Then
                            objService.Close()
                        End If
                        iSendCount = 0
                        Sendrequest = False
                    Catch ex As Exception
                        iSendCount += 1

                        TimerOnOff = False
                        Try
                            threadTimer.Abort()
                        Catch exe As Exception
                        End Try
                        Exit Sub
                    End Try
                End If

                Dim cnt As Integer = 0
                Dim strSql As String = "Select TOP 100 * from OutBoxData Order by Priority,ID "

                ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strSql)
                If ds.Tables(0).Rows.Count > 0 Then
                    For j = 0 To ds.Tables(0).Rows.Count - 1
                        ' Rows whose XML is an empty <sql /> element are deleted rather than sent.
                        If ds.Tables(0).Rows(j).Item("OutBoxXML").ToString.ToLower.Trim = "<sql />" Then
                            clsDataAccess.ExecuteNonQuery(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "Delete From OutBoxData where ID='" & ds.Tables(0).Rows(j).Item("ID") & "'")
                            Continue For
                        Else
                            Dim bIsDatasent As Boolean = False
                            ' bIsDatasent decides what happens after the call. True stops the run
                            ' at once, logs how many rows went before it and raises iSendCount.
                            ' False counts the row and resets iSendCount. The sixth argument is
                            ' True for the first and the last row of the batch.
                            clsDataAccess.SaveDataToRemoteLocation(ds.Tables(0).Rows(j).Item("OutBoxXML").ToString, ds.Tables(0).Rows(j).Item("LocationID"), ds.Tables(0).Rows(j).Item("ID"), ds.Tables(0).Rows(j).Item("isResponse"), bIsDatasent, IIf(j = 0 Or j = ds.Tables(0).Rows.Count - 1, True, False), ds.Tables(0).Rows(j).Item("Priority"))
                            If bIsDatasent Then
                                MemoryManagement.FlushMemory()
                                If j > 0 Then
                                    logger.Log(My.Resources.BraviRia.TotalDataSend + " IP: " & cnt, LogType.Sync)
                                End If
                                iSendCount += 1
                                TimerOnOff = False
                                Try
                                    threadTimer.Abort()
                                Catch ex As Exception
                                End Try
                                Exit Sub
                            Else
                                iSendCount = 0
                                cnt = cnt + 1
                            End If
                        End If
                    Next
                Else
                    ' An empty outbox calls SendUpdateToRDS with an empty result string and ends
                    ' the run without the packaging steps at the end.
                    Dim result As String = ""
                    clsDataAccess.SendUpdateToRDS(result, True)
                    iSendCount += 1
                    TimerOnOff = False
                    Try
                        threadTimer.Abort()
                    Catch ex As Exception
                    End Try
                    Exit Sub
                End If
                MemoryManagement.FlushMemory()
                If j > 0 Then
                    logger.Log(My.Resources.BraviRia.TotalDataSend + " IP: " & cnt, LogType.Sync)
                End If

            ' None sends nothing but still reaches the steps after the Select, and because it is
            ' not IP, that includes CheckmailAndProbAndFTP.
            Case MethodOfLink.None

            Case Else
                Try
                    Dim SendingMedium As String = ""
                    Dim TranferingLocationName As String
                    If iMethodOfLink = MethodOfLink.EMAIL Then
                        SendingMedium = "EMAIL"
                    ElseIf iMethodOfLink = MethodOfLink.FTP Then
                        SendingMedium = "FTP"
                    ElseIf iMethodOfLink = MethodOfLink.Offline Then
                        SendingMedium = "OFFLINE"
                    End If
                    ' Pending rows are walked in ID windows of 100 between the lowest and highest
                    ' not-uploaded IDs. For example, MinID 250 and MaxID 480 give windows 250 to
                    ' 349, 350 to 449 and 450 to 549. With no pending rows both are 0, so a single
                    ' window 0 to 99 is queried.
                    Dim strSql As String = "Select isnull(Min(ID),0) as MinID,isnull(Max(ID),0) as MaxID from OutBoxData where isUploaded = 0"
                    rs_temp1 = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strSql)
                    If rs_temp1.Tables(0).Rows.Count > 0 Then
                        ' j is still 0 here, so this reads the single summary row.
                        StartPoint = rs_temp1.Tables(0).Rows(j).Item("MinID")
                        MaxID = rs_temp1.Tables(0).Rows(j).Item("MaxID")
                        While StartPoint <= MaxID
                            clsUtility.AddInputParameter(list2, "MathodOfLink", iMethodOfLink)
                            clsUtility.AddInputParameter(list2, "StartPoint", StartPoint)
                            clsUtility.AddInputParameter(list2, "EndPoint", StartPoint + 99)
                            ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.OutBoxData, list2)
                            list2.Clear()
                            If ds.Tables(0).Rows.Count > 0 Then
                                For j = 0 To ds.Tables(0).Rows.Count - 1
                                    TranferingLocationName = ds.Tables(0).Rows(j).Item("locationname")
                                    If ds.Tables(0).Rows(j).Item("OutBoxXML").ToString.ToLower.Trim = "<sql />" Then
                                        clsDataAccess.ExecuteNonQuery(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "Delete From OutBoxData where ID='" & ds.Tables(0).Rows(j).Item("ID") & "'")
                                        Continue For
                                    Else
                                        ' After an export fails for a location, that location's
                                        ' later rows in the same window are skipped and stay
                                        ' pending for a later run. FailedLocationID is reset after
                                        ' each window, so the next window tries that location
                                        ' again.
                                        If FailedLocationID = ds.Tables(0).Rows(j).Item("locationID") Then
                                            Continue For
                                        Else
                                            Select Case iMethodOfLink
                                                Case MethodOfLink.EMAIL 'Export Data by External Medium
                                                    If ExportFromDisc(ds.Tables(0).Rows(j)) Then
                                                        FailedLocationID = 0
                                                        GCNTotalData = GCNTotalData + 1
                                                    Else
                                                        FailedLocationID = ds.Tables(0).Rows(j).Item("locationID")
                                                    End If

                                                Case MethodOfLink.FTP, MethodOfLink.Offline 'FTP 
                                                    If ExportFromDisc(ds.Tables(0).Rows(j)) Then
                                                        FailedLocationID = 0
                                                        GCNTotalData = GCNTotalData + 1
                                                    Else
                                                        FailedLocationID = ds.Tables(0).Rows(j).Item("locationID")
                                                    End If

                                            End Select

                                        End If
                                    End If
                                Next
                            End If
                            FailedLocationID = 0
                            StartPoint = StartPoint + 100
                            If j > 0 Then
                                logger.Log(My.Resources.BraviRia.TotalDataSend + " " + SendingMedium + ": " & GCNTotalData, LogType.Sync)
                            End If
                            j = 0
                            GCNTotalData = 0
                        End While
                    End If
                Catch ex As System.Threading.ThreadAbortException
                    logger.Log(My.Resources.BraviRia.SendingError + " : " + ex.Message, LogType.Sync)
                Catch ex As Exception
                    logger.Log(My.Resources.BraviRia.SendingError + " : " + ex.Message, LogType.Sync)
                    list2.Clear()
                End Try
        End Select
        ' Offline packs each location folder into a single zip. EMAIL and FTP pack in batches
        ' through CreateAttachment and then mail or upload the zips.
        If iMethodOfLink = MethodOfLink.Offline Then
            CreateZipFile()
        ElseIf (iMethodOfLink = MethodOfLink.EMAIL) Or (iMethodOfLink = MethodOfLink.FTP) Then
            CreateAttachment()
        End If
        If iMethodOfLink = MethodOfLink.EMAIL Then
            SendAttachedEmail()
        ElseIf iMethodOfLink = MethodOfLink.FTP Then
            UploadFile()
        End If
        ' Every method other than IP reaches this call, including None and LinkWithoutIP.
        If iMethodOfLink <> MethodOfLink.IP Then
            FrmTransfer.CheckmailAndProbAndFTP()
        End If
        TimerOnOff = False
        Try
            threadTimer.Abort()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Packs all XML files in each location subfolder of the export path into one zip in the same
    ''' folder, named From_&lt;this location&gt;_To_&lt;target
    ''' ID&gt;_Time_&lt;stamp&gt;_&lt;machine&gt;_&lt;device&gt;.zip so that field 3 is the target.
    ''' The target ID is looked up by folder name, which ExportFromDisc set to the location name.
    ''' The XML files are deleted after Compress, and Zip1 is reset so the next folder starts with
    ''' an empty file list.
    ''' </summary>
    Public Sub CreateZipFile()
        Dim CurrentLocationID As Integer = GLOBAL_HashTable(HTKey.MLDefaultLocation)
        Dim j As Integer
        Dim ExportDirInfo As New IO.DirectoryInfo(GLOBAL_HashTable(HTKey.ExportPath).ToString)
        Dim LocFiles As System.IO.FileInfo() = Nothing
        Dim CurrentDT As String = DateTime.Now
        Dim DirInfo As System.IO.DirectoryInfo
        Dim ZipFileName As String
        CurrentDT = Replace(CurrentDT, ":", "")
        CurrentDT = Replace(CurrentDT, "PM", "")
        CurrentDT = Replace(CurrentDT, "AM", "")
        CurrentDT = Replace(CurrentDT, "/", "")
        CurrentDT = Replace(CurrentDT, "-", "")
        CurrentDT = Replace(CurrentDT, " ", "")
        ' If the export folder cannot be created, the run stops here, clearing TimerOnOff and
        ' aborting threadTimer.
        If ExportDirInfo.Exists = False Then
            Try
                ExportDirInfo.Create()
            Catch ex As Exception
                If ex.Message.Contains("Incorrect function") Then
                    logger.Log(My.Resources.BraviRia.ErrorinExporting, LogType.Sync)
                End If
                TimerOnOff = False
                threadTimer.Abort()
                Exit Sub
            End Try
        End If
        For Each DirInfo In ExportDirInfo.GetDirectories
            Dim ProvFolderName As String = DirInfo.Name
            LocFiles = DirInfo.GetFiles("*.xml")
            If LocFiles.Count > 0 Then
                For j = 0 To LocFiles.Count - 1
                    FrmTransfer.Zip1.Files.Add(New nsoftware.IPWorksZip.ZIPFile(LocFiles(j).Name, LocFiles(j).FullName))
                Next
                Try
                    If FrmTransfer.Zip1.Files.Count <= 0 Then
                        Exit For
                    Else
                        Dim clientDeviceID As String = Replace(ReturnMacInformation(), ":", "")
                        If clientDeviceID = "" Then
                            clientDeviceID = "NoNetwork"
                        End If
                        Dim LocId As String = ReturnDataFromTable("LocationMaster", "LocationId", "LocationName", DirInfo.Name, True)
                        ZipFileName = "From_" & CurrentLocationID & "_" & "To_" & LocId + "_Time_" & CurrentDT & "_" & Environment.MachineName & "_" & clientDeviceID.ToString & ".zip"
                        FrmTransfer.Zip1.ArchiveFile = GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name & "\" & ZipFileName
                        FrmTransfer.Zip1.Compress()

                        LocFiles = DirInfo.GetFiles("*.xml")
                        If LocFiles.Count > 0 Then
                            For j = 0 To LocFiles.Count - 1
                                FileIO.FileSystem.DeleteFile(LocFiles(j).FullName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                            Next
                        End If
                        FrmTransfer.Zip1.Reset()
                    End If
                Catch ex As Exception
                    ' Reset drops the queued entries so the next folder does not include them. On
                    ' a read or access error the partial zip is deleted so it is never sent, and
                    ' the XML files remain for the next run.
                    FrmTransfer.Zip1.Reset()
                    If ex.Message.Contains("Could not open file for read") Or ex.Message.Contains("Access to the path") Then
                        Try
                            My.Computer.FileSystem.DeleteFile(GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name & "\" & ZipFileName)
                        Catch exe As Exception
                        End Try
                        logger.Log(My.Resources.BraviRia.ErrorinCreatingZipFile + ": " + My.Resources.BraviRia.FileNotAccessable & GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name, LogType.Sync)
                    Else
                        logger.Log(My.Resources.BraviRia.ErrorinCreatingZipFile + ": " + ex.Message, LogType.Sync)
                    End If
                End Try

            End If
        Next
    End Sub
    ''' <summary>
    ''' Packs the XML files in each location subfolder of the export path into zips of at most
    ''' ML_LoopCount files each, looping until the folder holds no XML. ML_LoopCount is 50 unless
    ''' MLLoopCount is set; with 120 files and the default, the zips hold 50, 50 and 20 files. Names
    ''' follow the CreateZipFile pattern, using the last adapter with a physical address as the
    ''' device part.
    ''' </summary>
    Public Sub CreateAttachment()
        Dim CurrentLocationID As Integer = GLOBAL_HashTable(HTKey.MLDefaultLocation)
        Dim j As Integer
        Dim ExportDirInfo As New IO.DirectoryInfo(GLOBAL_HashTable(HTKey.ExportPath).ToString)
        Dim LocFiles As System.IO.FileInfo() = Nothing
        Dim CurrentDT As String = DateTime.Now
        Dim DirInfo As System.IO.DirectoryInfo
        Dim ZipFileName As String
        CurrentDT = Replace(CurrentDT, ":", "")
        CurrentDT = Replace(CurrentDT, "PM", "")
        CurrentDT = Replace(CurrentDT, "AM", "")
        CurrentDT = Replace(CurrentDT, "/", "")
        CurrentDT = Replace(CurrentDT, " ", "")
        Try
            If ExportDirInfo.Exists = False Then
                ExportDirInfo.Create()
            End If
            Dim RunningLoop As Boolean
            RunningLoop = True
            Dim ML_LoopCount As Integer = 50
            ' A non-numeric MLLoopCount makes CInt throw, and the outer catch logs it, ending the
            ' whole run.
            If ConfigSettings.ReadSetting("MLLoopCount") IsNot Nothing Then
                ML_LoopCount = CInt(ConfigSettings.ReadSetting("MLLoopCount"))
            End If
            Dim ActualFileCount As Integer = 0

            For Each DirInfo In ExportDirInfo.GetDirectories
                RunningLoop = True
                Dim ProvFolderName As String = DirInfo.Name
                While RunningLoop
                    LocFiles = DirInfo.GetFiles("*.xml")
                    If LocFiles.Count > 0 Then
                        ActualFileCount = ML_LoopCount
                        If LocFiles.Count < ML_LoopCount Then
                            ActualFileCount = LocFiles.Count
                        End If
                        For j = 0 To ActualFileCount - 1
                            FrmTransfer.Zip1.Files.Add(New nsoftware.IPWorksZip.ZIPFile(LocFiles(j).Name, LocFiles(j).FullName))
                        Next
                        Try
                            If FrmTransfer.Zip1.Files.Count <= 0 Then
                                Exit Sub
                            Else
                                ' The one-second pause stops consecutive batches in a folder from
                                ' getting the same second-resolution stamp, and so the same zip
                                ' name.
                                System.Threading.Thread.Sleep(1000)
                                CurrentDT = DateTime.Now
                                CurrentDT = Replace(CurrentDT, ":", "")
                                CurrentDT = Replace(CurrentDT, "PM", "")
                                CurrentDT = Replace(CurrentDT, "AM", "")
                                CurrentDT = Replace(CurrentDT, "/", "")
                                CurrentDT = Replace(CurrentDT, "-", "")
                                CurrentDT = Replace(CurrentDT, " ", "")
                                Dim netMac As String = ""
                                ' The last adapter in the list with a non-empty physical address
                                ' wins. If none has one, the device part is NoNetwork.
                                For Each netAdapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
                                    If netAdapter.GetPhysicalAddress.ToString <> "" Then
                                        netMac = netAdapter.GetPhysicalAddress.ToString
                                    End If
                                Next
                                If netMac.ToString = "" Then
                                    netMac = "NoNetwork"
                                End If
                                Dim LocId As String
                                LocId = ReturnDataFromTable("LocationMaster", "LocationId", "LocationName", DirInfo.Name, True)

                                ZipFileName = "From_" & CurrentLocationID & "_" & "To_" & LocId + "_Time_" & CurrentDT & "_" & Environment.MachineName & "_" & netMac.ToString & ".zip"
                                FrmTransfer.Zip1.ArchiveFile = GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name & "\" & ZipFileName
                                FrmTransfer.Zip1.Compress()
                                LocFiles = DirInfo.GetFiles("*.xml")
                                If ActualFileCount > 0 Then
                                    For j = 0 To ActualFileCount - 1
                                        FileIO.FileSystem.DeleteFile(LocFiles(j).FullName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                                    Next
                                End If
                                FrmTransfer.Zip1.Reset()
                            End If
                        Catch ex As Exception
                            FrmTransfer.Zip1.Reset()
                            If ex.Message.Contains("Could not open file for read") Or ex.Message.Contains("Access to the path") Then
                                Try
                                    My.Computer.FileSystem.DeleteFile(GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name & "\" & ZipFileName)
                                Catch exe As Exception
                                End Try
                                logger.Log(My.Resources.BraviRia.ErrorinCreatingZipFile + ": " + My.Resources.BraviRia.FileNotAccessable & " " & GLOBAL_HashTable(HTKey.ExportPath).ToString & "\" & DirInfo.Name, LogType.Sync)
                            Else
                                logger.Log(My.Resources.BraviRia.ErrorinCreatingZipFile + ": " + ex.Message, LogType.Sync)
                            End If
                            ' The files stay for the next run: trying them again now would never end.
                            RunningLoop = False

                        End Try
                    Else
                        RunningLoop = False
                    End If
                End While

            Next
        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorinCreatingZipFile + ": " + ex.Message, LogType.Sync)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the FTP settings from the global options into GLOBAL_HashTable. The password is
    ''' decrypted and "-1" becomes empty, and an error while reading the directory option stores /
    ''' instead.
    ''' </summary>
    Public Sub InitializeFTPAccount()
        Dim FTPPass As String = ""
        FTPPass = GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPPassword)
        FTPPass = DecryptVal(FTPPass)
        If FTPPass = "-1" Then
            FTPPass = ""
        End If
        HashTableAddOrUpdate(HTKey.FTPUser, GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPUserName))
        HashTableAddOrUpdate(HTKey.FTPPass, FTPPass)
        HashTableAddOrUpdate(HTKey.FTPHost, GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPAddress))
        HashTableAddOrUpdate(HTKey.FTPPort, GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPPort))
        HashTableAddOrUpdate(HTKey.FTPAuthentication, GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPAuthentication))
        Try
            HashTableAddOrUpdate(HTKey.FTPDirectory, GetOptionData(GLOBAL_HashTable(HTKey.GlobalOption), OptionID.FTPDirectory))
        Catch ex As Exception
            HashTableAddOrUpdate(HTKey.FTPDirectory, "/")
        End Try

    End Sub
    ''' <summary>
    ''' Makes no FTP connection. It only points the export and import paths at Export and Import
    ''' under the process's current directory, which can differ from the application folder
    ''' InitializeExportImportPath falls back to.
    ''' </summary>
    Public Sub ConnectFTP()

        Dim currentDir As String = System.IO.Directory.GetCurrentDirectory()
        Dim parentDir As IO.DirectoryInfo = System.IO.Directory.GetParent(currentDir)

        HashTableAddOrUpdate(HTKey.ExportPath, CurDir() + "\Export")
        HashTableAddOrUpdate(HTKey.ImportPath, CurDir() + "\Import")
    End Sub
    ''' <summary>
    ''' Uploads each zip under the export path to &lt;FTP directory&gt;/FR6ExportImport/&lt;target
    ''' location name&gt;/, which is the folder DownLoadFile reads on the receiving side, and
    ''' deletes the local copy after a successful upload. Returns False when host, user or password
    ''' is empty or the server check fails. Returns True after an upload succeeds, unless a later
    ''' error resets it, and False otherwise.
    ''' </summary>
    Public Function UploadFile() As Boolean
        Dim ds As New DataSet
        Dim OutPutPath As String
        Dim HOName As String = ""
        Dim FileName As String = ""
        OutPutPath = GLOBAL_HashTable(HTKey.ExportPath)
        Dim CurrentLocationID As Integer = GLOBAL_HashTable(HTKey.MLDefaultLocation)
        Dim FTPHost As String = GLOBAL_HashTable(HTKey.FTPHost).ToString
        Dim FTPUser As String = GLOBAL_HashTable(HTKey.FTPUser).ToString
        Dim FTPPass As String = GLOBAL_HashTable(HTKey.FTPPass).ToString
        Dim FTPPort As String = GLOBAL_HashTable(HTKey.FTPPort).ToString
        Dim FTPAuthentication As Boolean = CBool(GLOBAL_HashTable(HTKey.FTPAuthentication).ToString)
        Dim FTPDirectory As String = GLOBAL_HashTable(HTKey.FTPDirectory).ToString
        Dim j As Integer = 0
        Dim i As Integer
        If GLOBAL_HashTable(HTKey.FTPHost).ToString = "" Or GLOBAL_HashTable(HTKey.FTPUser).ToString = "" Or GLOBAL_HashTable(HTKey.FTPPass).ToString = "" Then
            UploadFile = False
            Exit Function
        End If
        ' A leading slash is ensured here and stripped again with Mid for the remote paths. For
        ' example, a directory data becomes /data, and the upload path becomes
        ' data/FR6ExportImport/<name>/<zip>.
        If Not FTPDirectory.StartsWith("/") Then
            FTPDirectory = "/" & FTPDirectory
        End If
        Dim ZipFileName As String
        Dim foundFiles As ReadOnlyCollection(Of String)
        Try
            foundFiles = My.Computer.FileSystem.FindInFiles(OutPutPath & "\", "From", True, FileIO.SearchOption.SearchAllSubDirectories, "*.zip")
            If foundFiles.Count > 0 Then
                For i = 0 To foundFiles.Count - 1
                    FileName = foundFiles.Item(i)
                    ZipFileName = foundFiles.Item(i).Split(Path.DirectorySeparatorChar)(UBound(foundFiles.Item(i).Split(Path.DirectorySeparatorChar)))
                    ' Zips whose parent folder is named export, in any case, are skipped, so only
                    ' zips inside location subfolders are uploaded.
                    If foundFiles.Item(i).Split(Path.DirectorySeparatorChar)(UBound(foundFiles.Item(i).Split(Path.DirectorySeparatorChar)) - 1).ToString.ToLower = "export" Then

                    Else
                        ' Port 21 is left out of the URL; any other port is appended as :port.
                        Dim objFTP As New Syverio.ftp.FTPclient("ftp://" & FTPHost & IIf(FTPPort = "21", "", ":" & FTPPort), FTPUser, FTPPass, FTPDirectory, IIf(FTPAuthentication = "False", False, True))
                        Try
                            ' Listing the directory checks the connection before each file. The
                            ' first failure logs a message chosen by the error text and ends the
                            ' whole upload.
                            objFTP.ListDirectory("")
                        Catch exFTP As Exception
                            If exFTP.Message.Contains("(503)") Then
                                logger.Log(My.Resources.BraviRia.ErrorinConnectingFTPServer + ": " & exFTP.Message, LogType.Sync)
                            ElseIf exFTP.Message.Contains("Invalid URI") Then
                                logger.Log(My.Resources.BraviRia.ErrorinConnectingFTPServer + ": " & exFTP.Message + ": " & objFTP.Hostname, LogType.Sync)
                            ElseIf exFTP.Message.Contains("Unable to connect") Then
                                logger.Log(My.Resources.BraviRia.ErrorinConnectingFTPServer + ": " & exFTP.Message + " - " + My.Resources.BraviRia.CheckNetworkConnection, LogType.Sync)
                            Else
                                logger.Log(My.Resources.BraviRia.ErrorinConnectingFTPServer + ": " & exFTP.Message, LogType.Sync)
                            End If
                            UploadFile = False
                            Exit Function
                        End Try

                        ' Field 3 of the path is the target location ID, and Val gives 0 for
                        ' non-numeric text. An empty location name skips the file and leaves it on
                        ' disk.
                        Dim LocID As Integer = Val(ParseRemoteFile(foundFiles.Item(i), 3))
                        HOName = ReturnIDDesc("LocationMaster", "LocationName", "LocationID", LocID, True)
                        HOName = RTrim(HOName)
                        Try
                            If HOName = "" Then Continue For
                            objFTP.FtpCreateDirectory(Mid(FTPDirectory, 2, FTPDirectory.Length) + "/FR6ExportImport/")
                            objFTP.FtpCreateDirectory(Mid(FTPDirectory, 2, FTPDirectory.Length) + "/FR6ExportImport/" & HOName)
                            If objFTP.Upload(FileName, Mid(FTPDirectory, 2, FTPDirectory.Length) + "/FR6ExportImport/" & HOName & "/" & ZipFileName) = True Then
                                UploadFile = True
                                File.Delete(FileName)
                                j = j + 1
                                logger.Log(j & " of " & foundFiles.Count & " " + My.Resources.BraviRia.FilesUploaded, LogType.Sync)
                                Continue For
                            End If
                            logger.Log(My.Resources.BraviRia.CheckFTPNetwork, LogType.Sync)
                        Catch ex As Exception
                            logger.Log(My.Resources.BraviRia.ErrorUploadingData + ": " + ex.Message, LogType.Sync)
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            UploadFile = False
            logger.Log(My.Resources.BraviRia.ErrorUploadingData + ": " + ex.Message, LogType.Sync)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Downloads every file from &lt;FTP directory&gt;/FR6ExportImport/&lt;this location's
    ''' name&gt;/ into the import path, where ImportToDisc later unpacks and saves it. The remote
    ''' copy is deleted after each successful download. An error listing the folder is logged and
    ''' ends the run; a failed single download is logged and the remote file is kept.
    ''' </summary>
    Public Sub DownLoadFile()
        Dim CurrentLocationID As String = GLOBAL_HashTable(HTKey.MLDefaultLocation)
        Dim LocationNameString As String = GLOBAL_HashTable(HTKey.MLCurrentLocationName)
        Dim j As Integer = 1
        Dim FTPHost As String = GLOBAL_HashTable(HTKey.FTPHost).ToString
        Dim FTPUser As String = GLOBAL_HashTable(HTKey.FTPUser).ToString
        Dim FTPPass As String = GLOBAL_HashTable(HTKey.FTPPass).ToString
        Dim FTPPort As String = GLOBAL_HashTable(HTKey.FTPPort).ToString
        Dim FTPAuthentication As Boolean = CBool(GLOBAL_HashTable(HTKey.FTPAuthentication).ToString)
        Dim FTPDirectory As String = GLOBAL_HashTable(HTKey.FTPDirectory).ToString
        If Not FTPDirectory.StartsWith("/") Then
            FTPDirectory = "/" & FTPDirectory
        End If
        Dim foundFile As String = ""
        Dim IDDesc As String = ""
        Dim DirInfo As Syverio.ftp.FTPdirectory
        Dim FtpFile As Syverio.ftp.FTPfileInfo
        Try

            Dim objFTP As New Syverio.ftp.FTPclient("ftp://" & FTPHost & IIf(FTPPort = "21", "", ":" & FTPPort), FTPUser, FTPPass, FTPDirectory, IIf(FTPAuthentication = "False", False, True))

            DirInfo = objFTP.ListDirectoryDetail(FTPDirectory & "/FR6ExportImport/" & LocationNameString & "/")
            Dim RemoteFiles As List(Of Syverio.ftp.FTPfileInfo) = DirInfo.GetFiles("")
            If Not My.Computer.FileSystem.DirectoryExists(GLOBAL_HashTable(HTKey.ImportPath)) Then ' check the name of your directory
                My.Computer.FileSystem.CreateDirectory(GLOBAL_HashTable(HTKey.ImportPath)) ' here you create your directory
            End If
            For Each FtpFile In RemoteFiles
                ' Entries with an empty full name are ignored.
                If FtpFile.FullName = "" Then
                Else
                    If objFTP.FtpFileExists(FtpFile.FullName) Then
                        If objFTP.Download(FtpFile, GLOBAL_HashTable(HTKey.ImportPath) & "\" & FtpFile.Filename, True) Then
                            objFTP.FtpDelete(FtpFile.FullName)
                            logger.Log(j & " " + My.Resources.BraviRia.FilesDownloaded, LogType.Sync)
                            j = j + 1
                        Else
                            logger.Log(My.Resources.BraviRia.ErrorDownLoadingData + ": " + FtpFile.Filename, LogType.Sync)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorDownLoadingData + ": " + ex.Message, LogType.Sync)
        End Try
    End Sub
    ''' <summary>
    ''' For each inbox row not yet inserted, in ID order, builds an update that sets isInserted to 1
    ''' for that row's ID and runs it through clsDataAccess.InsertUpdateDelete. The parsed row XML
    ''' is held in the shared xElement field. Any error is logged and stops the remaining rows.
    ''' </summary>
    Public Sub ProcessInbox()
        Dim i As Integer
        Dim str As String = ""
        Dim ds As New DataSet
        Dim strCondition As String
        Try
            str = "Select * from InBoxData where isInserted=0 ORDER BY ID"
            ds = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, str)
            If ds.Tables(0).Rows.Count > 0 Then
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    xElement = XElement.Parse(ds.Tables(0).Rows(i).Item("InboxXML"))
                    listColumnNameValue.Add(New ColumnNameValue("isInserted", 1))
                    strCondition = " ID=" & ds.Tables(0).Rows(i).Item("ID")
                    clsXmlUtility.AddXmlForUpdate(xElement, "InboxData", listColumnNameValue, strCondition, "", False)
                    clsDataAccess.InsertUpdateDelete(xElement, False, MLExportImportDataType.None, 0, 0, 0, 0, "", "", True, True, True, 600, False, 1, False, True)
                Next
            End If

        Catch ex As Exception
            logger.Log(ex.Message, LogType.Sync)
        End Try
    End Sub
    ''' <summary>
    ''' Decodes a MIME entity and walks its parts, recursing into each multipart part with its
    ''' headers and decoded text. Each part with a Name adds that name to ListAttachfiles and its
    ''' decoded file to arrTempfiles, so both lists grow together. A decode error is logged and the
    ''' method returns before reading any part.
    ''' </summary>
    Public Sub MimeDecode(ByVal EntityHeaders As String, ByVal Entity As String)

        Dim i As Integer

        Dim mime As New nsoftware.IPWorks.Mime
        mime.MessageHeadersString = EntityHeaders
        mime.Message = Entity

        Try
            mime.DecodeFromString()
        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorMimeDecoding + ": " + ex.Message, LogType.Sync)
            Exit Sub
        End Try

        For i = 0 To mime.Parts.Count - 1

            If LCase(mime.Parts(i).ContentType).StartsWith("multipart") Then MimeDecode(mime.Parts(i).Headers, mime.Parts(i).DecodedString)


            ' The charset is cut out of the content-type attributes, so charset="utf-8";
            ' format=flowed gives utf-8.
            If mime.Parts(i).Filename = "" And LCase(mime.Parts(i).ContentType) = "text/plain" Then
                Dim s As String = LCase(mime.Parts(i).ContentTypeAttr)
                Dim charStart As Integer = s.IndexOf("charset=")
                If charStart <> -1 Then
                    charStart += "charset=".Length
                    Dim charStr As String = s.Substring(charStart)
                    Dim charEnd As Integer = charStr.IndexOf(";")
                    If charEnd <> -1 Then charStr = charStr.Substring(0, charEnd)
                    charStr = Trim(charStr.Replace("""", ""))

                End If

            End If
            If mime.Parts(i).Name <> "" Then
                ListAttachfiles.Add(mime.Parts(i).Name)
                arrTempfiles.Add(mime.Parts(i).DecodedFile)
            End If
        Next
    End Sub

#Region "Start Dependency"
    ''' <summary>
    ''' Starts the API executable from the API folder under the application directory, hidden and
    ''' without a window. When bDeleteProcess is True, running instances are killed first and the
    ''' start is logged. It returns at once when the executable is not found at API under the
    ''' current directory, leaving APIURLOnOff and the thread untouched. Otherwise it ends by
    ''' clearing APIURLOnOff and aborting threadAPIURLTimer.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1806:DoNotIgnoreMethodResults")>
    Public Sub StartAPIURL(Optional bDeleteProcess As Boolean = False)
        Dim SyverioAPIProcess As System.Diagnostics.Process
        Dim strarg As String = ""
        If fsoFile.FileExists("API\SyverioAPI.exe") = False Then
            Return
        End If
        If bDeleteProcess Then
            Try
                Dim processes As System.Diagnostics.Process()
                processes = System.Diagnostics.Process.GetProcessesByName("SyverioAPI")
                If processes.Length > 0 Then
                    For Each runningProcess As System.Diagnostics.Process In processes
                        runningProcess.Kill()
                    Next
                End If
            Catch ex As Exception
                logger.Log("Unable to close SyverioAPI, Reason: " & ex.Message, LogType.Sync)
            End Try
        End If

        Dim startInfo As New ProcessStartInfo

        startInfo.WorkingDirectory = Path.Combine(My.Application.Info.DirectoryPath, "API")

        startInfo.FileName = Path.Combine(startInfo.WorkingDirectory, "SyverioAPI.exe")

        startInfo.CreateNoWindow = True
        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        SyverioAPIProcess = Process.Start(startInfo)
        If bDeleteProcess Then
            logger.Log("API URL started.", LogType.Sync)
        End If

        APIURLOnOff = False
        Try
            threadAPIURLTimer.Abort()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Acts only for the LinkWithoutIP method at location 1. It optionally kills the running relay
    ''' client, then starts it hidden with the service port and link name unless one is already
    ''' running, and finally clears LinkURLOnOff and aborts threadLinkURLTimer. Any other method or
    ''' location returns without touching the flag or the thread.
    ''' </summary>
    Public Sub StartLinkURL(Optional bDeleteProcess As Boolean = False)
        If GLOBAL_HashTable(HTKey.MethodOfLink) = BraviRia.MethodOfLink.LinkWithoutIP Then
            If GLOBAL_HashTable(HTKey.MLDefaultLocation) = 1 Then
                If bDeleteProcess Then
                    Try
                        Dim processes As System.Diagnostics.Process()
                        processes = System.Diagnostics.Process.GetProcessesByName("SyverioLWOIP")
                        If processes.Length > 0 Then
                            For Each runningProcess As System.Diagnostics.Process In processes
                                runningProcess.Kill()
                            Next
                        End If
                    Catch ex As Exception
                        logger.Log("Unable to close SyverioLWOIP, Reason: " & ex.Message, LogType.Sync)
                    End Try
                End If

                Dim IPUrl As String = ""
                ' The link name is built once and cached in LinkURL: the GUID with its dashes
                ' removed, followed by this location's LocationCode.
                If GLOBAL_HashTable(HTKey.LinkURL) Is Nothing OrElse GLOBAL_HashTable(HTKey.LinkURL) = "" Then
                    IPUrl = rs_Location.Tables(0).Select("LocationID = " & GLOBAL_HashTable(HTKey.MLDefaultLocation)).FirstOrDefault()("LocationCode")
                    IPUrl = GLOBAL_HashTable(HTKey.MLGUID).ToString.Replace("-", "") & IPUrl
                    HashTableAddOrUpdate(HTKey.LinkURL, IPUrl)
                Else
                    IPUrl = GLOBAL_HashTable(HTKey.LinkURL)
                End If
                ' CheckAddress only looks for a running relay process and ignores the URL, so any
                ' running instance prevents a second start.
                If Not CheckAddress(IPUrl & ".linkrelay.example") Then
                    Dim startInfo As New ProcessStartInfo("SyverioLWOIP.exe", "-p " & sServicePort & " -s " & IPUrl)
                    startInfo.WindowStyle = ProcessWindowStyle.Hidden
                    startInfo.CreateNoWindow = True

                    Process.Start(startInfo)
                    If bDeleteProcess Then
                        logger.Log("Link URL started : " & GLOBAL_HashTable(HTKey.LinkURL), LogType.Sync)
                    End If
                End If
                LinkURLOnOff = False
                Try
                    threadLinkURLTimer.Abort()
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when any process with the relay client's name is running, whatever URL is
    ''' passed. An error while listing processes returns False.
    ''' </summary>
    Public Function CheckAddress(ByVal URL As String) As Boolean
        Try
            Dim processes As System.Diagnostics.Process()
            processes = System.Diagnostics.Process.GetProcessesByName("SyverioLWOIP")
            If processes.Length > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns a new service client whose endpoint depends on the link method. For LinkWithoutIP it
    ''' is a relay host built from the GUID without dashes and the LocationCode of iLocationID
    ''' (default 1), ending in /fr6. Otherwise it is strServicePath, or RemoteSevicePath when that
    ''' argument is empty. The caller must close or abort the client. A location ID missing from
    ''' rs_Location makes FirstOrDefault return Nothing, and the lookup then throws.
    ''' </summary>
    Public Function SetRemoteAccess(Optional ByVal iLocationID As Integer = 1, Optional ByVal strServicePath As String = "") As IxrinixService.Service1Client
        Dim strRemotePath As String
        Dim objService As New IxrinixService.Service1Client
        If GLOBAL_HashTable(HTKey.MethodOfLink) = BraviRia.MethodOfLink.LinkWithoutIP Then
            strRemotePath = rs_Location.Tables(0).Select("LocationID = " & iLocationID).FirstOrDefault()("LocationCode")
            strRemotePath = "http://" & GLOBAL_HashTable(HTKey.MLGUID).ToString.Replace("-", "") & strRemotePath & ".linkrelay.example/fr6"
            objService.ChannelFactory.Endpoint.Address = New EndpointAddress(New Uri(strRemotePath, UriKind.Absolute))
        Else
            objService.ChannelFactory.Endpoint.Address = New EndpointAddress(New Uri(IIf(strServicePath = "", GLOBAL_HashTable(HTKey.RemoteSevicePath), strServicePath), UriKind.Absolute))
        End If
        Return objService
    End Function

End Module
