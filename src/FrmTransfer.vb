Imports System.Threading
Public Class FrmTransfer

    ''' <summary>
    ''' The strFrom through StrSSL fields hold mail account details for the form; the methods here
    ''' read all account settings from the shared hashtable instead.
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

    Public MailRowCode As Double
    Public MailLocCode As Double
    Public ReMailRowCode As String

    ''' <summary>
    ''' VB array bounds are inclusive, so this declares 101 slots, indexes 0 to 100, with
    ''' FtpFileCounter starting at zero.
    ''' </summary>
    Public FtpFileArray(100) As String
    Public FtpFileCounter As Integer = 0

    Private Sub FrmTransfer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Writes a sync-log entry whenever the form closes by a normal close path.
        logger.Log(My.Resources.BraviRia.BraviRiaClose, LogType.Sync)
    End Sub

    Private Sub FrmTransfer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strVal As String
        ' The form is hidden at once because the process runs in the background, driven only by
        ' its timers.
        Me.Visible = False


        ' A first command-line argument is required. If there is none, the user is told to start
        ' the program from the main application and the process ends.
        If My.Application.CommandLineArgs.Count > 0 Then
            strVal = My.Application.CommandLineArgs(0).ToString
        Else
            MsgBox("Can not Start 'BraviRia' manually" & vbNewLine & "Please, Run FusionERP 8", MsgBoxStyle.Critical, "FusionERP 8")
            End
        End If

        'Process.GetProcessesByName("My Project.Application.Info.AssemblyName") to get the instances of the same process running on the machine.
        ' we can use indexing if we want to check or close the instances of the same process running on the machine
        Dim ProcessCount() As Process = Process.GetProcessesByName("BraviRia")
        'check the size of the arry
        ' if the size is greater than one, well means you have already one instance running, you don’t have to start new instance of your application,
        ' so close the current instance of your application.
        If ProcessCount.Length > 1 Then
            'Close/End the current instance
            End
        End If

        Dim strCurrentConfig As String = ""
        ' The config file is expected next to the executable, named after the assembly with
        ' ".exe.config" appended.
        strCurrentConfig = My.Application.Info.DirectoryPath + "\" + My.Application.Info.AssemblyName + ".exe.config"

        If fsoFile.FileExists(strCurrentConfig) Then
            sDatabaseName = ConfigSettings.ReadSetting("DatabaseName")
            sServerName = ConfigSettings.ReadSetting("ServerName")
            sAuthMode = ConfigSettings.ReadSetting("AuthMode")
            sDBUser = ConfigSettings.ReadSetting("UserName")
            ' A stored value of "-1" after decryption means no password, and it is replaced by an
            ' empty string just below.
            sDBPass = DecryptVal(ConfigSettings.ReadSetting("Password"))
            sServicePort = ConfigSettings.ReadSetting("ServiceAddress")

            ' If the primary service address is null or empty, the secondary "ServiceAddress1" key
            ' is used.
            If sServicePort Is Nothing OrElse sServicePort = "" Then
                sServicePort = ConfigSettings.ReadSetting("ServiceAddress1")
            End If

            sServicePort = sServicePort.Substring(sServicePort.Length() - 4, 4)

            If sDBPass = "-1" Then
                sDBPass = ""
            End If

            ' Builds the shared connection string from the auth mode: "Windows" uses integrated
            ' security, "SQL Server" embeds the user and password. Both give a 600-second connect
            ' timeout.
            If sAuthMode = "Windows" Then
                HashTableAddOrUpdate(HTKey.ConnectionString, "data source=" & sServerName & ";initial catalog=" & sDatabaseName & ";integrated security=SSPI;Connection Timeout=600;")
            ElseIf sAuthMode = "SQL Server" Then
                HashTableAddOrUpdate(HTKey.ConnectionString, "data source=" & sServerName & ";initial catalog=" & sDatabaseName & ";persist security info=False;user id=" & sDBUser & ";password=" & sDBPass & ";Connection Timeout=600;")
            End If
            HashTableAddOrUpdate(HTKey.DatabaseName, sDatabaseName)
            HashTableAddOrUpdate(HTKey.ServerName, sServerName)
            ' Runs only after the connection string, database name and server name are in the
            ' hashtable, because ConnectionSetup reads them from there.
            ConnectionSetup()
        Else
            MsgBox("Can not Find BraviRia Config files", MsgBoxStyle.Critical)
            End
        End If
    End Sub

    Public Sub ConnectionSetup()
        Dim intMethodOfLink As Integer = 0
        Dim ds As New DataSet
        Dim timeSpan As String

        Try


            Dim d As New System.IO.DirectoryInfo(CurDir)
            Dim Files As System.IO.FileInfo() = d.GetFiles(My.Application.Info.AssemblyName + ".exe.config")

            ' Loads log4net settings from the application's config file before the first database
            ' query and log call.
            log4net.Config.XmlConfigurator.Configure()

            ' Asks SQL Server for its own machine name and compares it with the local computer
            ' name, so the process keeps running only on the database host and ends on any other
            ' node.
            Dim strHostName As String = Convert.ToString(ExecuteScalar(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "Select ServerProperty('machinename')"))

            HashTableAddOrUpdate(HTKey.ComputerName, My.Computer.Name.ToString)

            If GLOBAL_HashTable(HTKey.ComputerName) <> strHostName Then
                logger.Log("This is a Node system, ML Exe only Start from Server", LogType.Sync)
                End
            End If

            ' Every row lookup below reads row 0 of the first table from this query: version,
            ' GUID, location, interval, credentials and batch size.
            ds = ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, clsSQL.Server)

            Try
                ' Version check: equal versions do nothing, and a lower database version is raised
                ' by the update below. A higher database version logs both numbers and ends the
                ' process. Any exception in this block is swallowed.
                MLDBVersion = ds.Tables(0).Rows(0)("MLExeVersion")


                Try
                    ' If the MLGUID column cannot be read, an empty GUID is stored. For IP or
                    ' LinkWithoutIP links, the check further down then ends the process.
                    HashTableAddOrUpdate(HTKey.MLGUID, ds.Tables(0).Rows(0)("MLGUID"))
                Catch ex As Exception
                    HashTableAddOrUpdate(HTKey.MLGUID, "")
                End Try

                If (MLDBVersion = MLExeVersion) Then
                ElseIf (MLDBVersion < MLExeVersion) Then
                    ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "Update Server Set MLExeVersion=8.0006")
                ElseIf MLDBVersion > MLExeVersion Then
                    logger.Log(My.Resources.BraviRia.MLCannotStart & " : " & MLExeVersion & My.Resources.BraviRia.DBMLVersion & " : " & MLDBVersion, LogType.Sync)
                    End
                End If

            Catch ex As Exception

            End Try


            logger.Log(My.Resources.BraviRia.MLByMultilocation, LogType.Sync)

            Dim GlobalOption As String = ReturnIDDesc("OptionChild", "OptionData", "OptionTypeID", IDs.GlobalOption, True)
            HashTableAddOrUpdate(HTKey.GlobalOption, GlobalOption)

            ' Val turns a missing or non-numeric DatabaseVersion into 0 instead of throwing.
            DBVersion = Val(ds.Tables(0).Rows(0)("DatabaseVersion"))

            ' LocalHash comes from UserID, Password and MLGUID concatenated in that order, so
            ' changing the order changes the hash.
            LocalHash = CreateHash(ds.Tables(0).Rows(0)("UserID") & ds.Tables(0).Rows(0)("Password") & ds.Tables(0).Rows(0)("MLGUID"))

            If ds.Tables(0).Rows.Count > 0 Then
                intMethodOfLink = Val(GetOptionData(CStr(GLOBAL_HashTable(HTKey.GlobalOption)), OptionID.MethodOfCommunication))
                HashTableAddOrUpdate(HTKey.MethodOfLink, intMethodOfLink)

                ' With an IP link, a process whose location is 1 ends here.
                If ((CInt(ds.Tables(0).Rows(0)("LocationId")) = 1) And (GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP)) Then
                    End
                End If
                If (GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP Or GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP) AndAlso (GLOBAL_HashTable(HTKey.MLGUID) = "") Then
                    logger.Log("MLGUID missing.unable to start BraviRia.", LogType.Sync)
                    End
                End If

                HashTableAddOrUpdate(HTKey.MLDefaultLocation, ds.Tables(0).Rows(0)("LocationId").ToString)
                HashTableAddOrUpdate(HTKey.MLCurrentLocationName, RTrim(ds.Tables(0).Rows(0)("LocationName").ToString))

                ' Interval rule: for IP or LinkWithoutIP, "00:00" becomes "00:05". For other
                ' modes, only a zero-hour interval of 1 to 4 minutes is raised to 5, so "00:03"
                ' becomes "00:05" while "00:00" stays as it is.
                timeSpan = ds.Tables(0).Rows(0)("TimeInterval")

                If ((GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP) Or (GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP)) Then
                    If Hour(timeSpan) = 0 And Minute(timeSpan) = 0 Then
                        timeSpan = "00:05"
                    End If
                Else
                    If Hour(timeSpan) = 0 And Minute(timeSpan) > 0 And Minute(timeSpan) < 5 Then
                        timeSpan = "00:05"
                    End If
                End If

                ' The API URL timer is set up for every link method, including None. It first runs
                ' StartAPIURL synchronously, then ticks each 60 seconds.
                TimerAPIURL.Interval = 60000
                APIURLOnOff = False
                StartAPIURL(True)
                TimerAPIURL.Enabled = True
                TimerAPIURL.Start()

                WaitLoop = InitializeTimer(timeSpan)

                ' For IP modes this interval is replaced with 30 seconds just below. For any mode,
                ' TimerMain sets its own interval when it re-arms the send timer.
                TimerSend.Interval = WaitLoop

                If (GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP) Or (GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP) Then
                    TimerSend.Interval = 30000
                    TimerRecv.Interval = TimerSend.Interval
                    TimerLinkURL.Interval = 60000
                ElseIf GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.None Then

                    ' With no link method, only the supervising timer runs. Exit Sub also skips
                    ' the location lookup, account setup and the decimal and batch-size settings
                    ' at the end of this method.
                    TimerOnOff = False
                    TimerMain.Enabled = True
                    TimerMain.Start()
                    Exit Sub
                End If

                rs_Location = ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "SELECT * FROM LocationMaster")
                ' Finds the default location's row in LocationMaster by ID and stores its
                ' LocationCode for later use.
                Dim strLocationCode As String = rs_Location.Tables(0).Select("LocationID = " & GLOBAL_HashTable(HTKey.MLDefaultLocation)).FirstOrDefault()("LocationCode")
                HashTableAddOrUpdate(HTKey.MLLocationCode, strLocationCode)

                '**************************************************
                'GET PB EMAIL CONFIG
                '**************************************************
                InitializeEmailAccount()

                '**************************************************
                'GET PB FTP CONFIG
                '**************************************************
                InitializeFTPAccount()

                '**************************************************
                'GET PB Export Import CONFIG
                '**************************************************
                InitializeExportImportPath()

                ' Email links open the POP connection now. IP modes set up the service path
                ' instead. FTP and offline links need neither here.
                If GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.EMAIL Then
                    PopConnection()

                ElseIf GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP Or GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP Then
                    InitializeServicePath()
                End If

                ' All the on/off flags are cleared before TimerMain starts, so its first tick arms
                ' the send, receive, link and API timers that apply to the mode.
                TimerOnOff = False
                ReceiveOnOff = False
                LinkURLOnOff = False

                StartLinkURL(True)

                TimerMain.Enabled = True
                TimerMain.Start()

                ' These flags make each worker thread log its "started" message only once for the
                ' process's lifetime.
                blnSendStart = False
                blnReciveStart = False
                blnLinkURLStart = False
            End If
            ' intMethodOfLink is reused here as a scratch variable for other numeric options.
            ' Percent precision is always fixed at 2.
            intMethodOfLink = Val(GetOptionData(CStr(GLOBAL_HashTable(HTKey.GlobalOption)), OptionID.DigitAfterDecimalQty))
            HashTableAddOrUpdate(HTKey.DigitAfterDecimalQty, intMethodOfLink)
            HashTableAddOrUpdate(HTKey.DigitAfterDecimalPercent, 2)

            intMethodOfLink = Val(GetOptionData(CStr(GLOBAL_HashTable(HTKey.GlobalOption)), OptionID.NumericProductID))
            HashTableAddOrUpdate(HTKey.AllowNumericProductID, intMethodOfLink)

            Try
                ' The receive batch size falls back to 10 if the column cannot be read. A value of
                ' zero or less is raised to 1 just below.
                HashTableAddOrUpdate(HTKey.RecvBatchSize, ds.Tables(0).Rows(0)("RecdBatchSize"))
            Catch ex As Exception
                HashTableAddOrUpdate(HTKey.RecvBatchSize, 10)
            End Try

            If Val(GLOBAL_HashTable(HTKey.RecvBatchSize)) <= 0 Then
                HashTableAddOrUpdate(HTKey.RecvBatchSize, 1)
            End If

        Catch ex As System.Threading.ThreadAbortException
        Catch ex1 As Exception
            logger.Log(ex1.Message, LogType.Sync)
        End Try

    End Sub

    ''' <summary>
    ''' Supervisor tick: each worker timer is disabled while its flag is set, meaning a worker
    ''' thread is running. Once the flag is cleared, the timer is re-armed.
    ''' </summary>
    Private Sub TimerMain_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerMain.Tick
        Try
            If TimerOnOff Then
                TimerSend.Enabled = False
            ElseIf Not TimerSend.Enabled Then
                Dim intInterval As Integer = 0
                ' Delay grows with the send count. For example, iSendCount 3 with WaitLoop 60000
                ' gives 180000 ms, and a count of 0 gives the 5000 ms fallback. The count is reset
                ' only after the interval is computed, so the reset takes effect on the next
                ' re-arm.
                intInterval = iSendCount * WaitLoop

                If intInterval = 0 Then intInterval = 5000

                If (iSendCount > iLoopCounter) Then
                    iSendCount = 0
                End If

                TimerSend.Interval = intInterval
                TimerSend.Enabled = True
            End If

            ' Receiving is supervised only for IP and LinkWithoutIP links, and the link URL timer
            ' only for LinkWithoutIP.
            If GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.IP Or GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP Then
                If ReceiveOnOff Then
                    TimerRecv.Enabled = False
                ElseIf Not TimerRecv.Enabled Then
                    Dim intInterval As Integer = 0
                    intInterval = iRecvCount * WaitLoop

                    If intInterval = 0 Then intInterval = 5000

                    If (iRecvCount > iLoopCounter) Then
                        iRecvCount = 0
                    End If

                    TimerRecv.Interval = intInterval
                    TimerRecv.Enabled = True
                End If

                If GLOBAL_HashTable(HTKey.MethodOfLink) = MethodOfLink.LinkWithoutIP Then
                    If LinkURLOnOff Then
                        TimerLinkURL.Enabled = False
                    ElseIf Not TimerLinkURL.Enabled Then
                        TimerLinkURL.Interval = 60000
                        TimerLinkURL.Enabled = True
                    End If
                End If
            End If

            ' The API URL timer is supervised in every link mode on a fixed 60-second period.
            If APIURLOnOff Then
                TimerAPIURL.Enabled = False
            ElseIf Not TimerAPIURL.Enabled Then
                TimerAPIURL.Interval = 60000
                TimerAPIURL.Enabled = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    'Sending thread creating
    Private Sub TimerSend_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSend.Tick
        Try
            ' The flag is set before the thread starts, so the next TimerMain tick disables this
            ' timer and no second send thread begins while one runs.
            TimerOnOff = True


            threadTimer = New Thread(AddressOf SendOutBoxData)
            If Not blnSendStart Then
                logger.Log("Sending thread started", LogType.Sync)
            End If

            blnSendStart = True
            threadTimer.Start()


        Catch ex As System.Threading.ThreadAbortException
        End Try
    End Sub

    Private Sub TimerRecv_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRecv.Tick


        Try
            ' Same pattern as sending: the flag makes TimerMain disable the receive timer until
            ' the flag is cleared.
            ReceiveOnOff = True


            threadReceiveTimer = New Thread(AddressOf ReceivedDataFromHOLocation)
            If Not blnReciveStart Then
                logger.Log("Receiving thread started", LogType.Sync)
            End If
            blnReciveStart = True
            threadReceiveTimer.Start()


        Catch ex As System.Threading.ThreadAbortException
        End Try
    End Sub

    Private Sub TimerLinkURL_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerLinkURL.Tick
        Try
            ' Setting LinkURLOnOff makes TimerMain disable this timer while StartLinkURL runs on
            ' its own thread.
            LinkURLOnOff = True

            threadLinkURLTimer = New Thread(AddressOf StartLinkURL)
            LinkURLOnOff = True
            threadLinkURLTimer.Start()

        Catch ex As System.Threading.ThreadAbortException
        End Try
    End Sub

    Private Sub TimerAPIURL_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerAPIURL.Tick

        Try
            ' Setting APIURLOnOff makes TimerMain disable this timer while StartAPIURL runs on its
            ' own thread.
            APIURLOnOff = True

            threadAPIURLTimer = New Thread(AddressOf StartAPIURL)
            APIURLOnOff = True

            threadAPIURLTimer.Start()

        Catch ex As System.Threading.ThreadAbortException
        End Try

    End Sub


    Private Sub SearchForAttachments(ByVal MessageNumber As Integer)
        Try
            ' Retrieves the given message, then rebuilds its header block as "Field: Value" lines
            ' joined by CRLF. For example, "Subject" and "x" give "Subject: x". A header with an
            ' empty field name adds only " Value", as a continuation line.
            Pops1.MaxLines = 0
            Pops1.MessageNumber = MessageNumber
            Pops1.Retrieve()

            'get message headers
            Dim strHeaders As String = ""
            For i As Integer = 0 To Pops1.MessageHeaders.Count - 1
                'get each header field and value and terminate with CrLf
                If (Pops1.MessageHeaders(i).Field.Length > 0) Then
                    strHeaders = strHeaders & Pops1.MessageHeaders(i).Field & ":"
                End If
                strHeaders = strHeaders & " " & Pops1.MessageHeaders(i).Value & vbCrLf
            Next i

            ' MimeDecode uses the header text and message body to fill arrTempfiles with saved
            ' temp files and ListAttachfiles with attachment names; both are read below.
            MimeDecode(strHeaders, Pops1.MessageText)

            'read and store attachment filenames in message object
            If (arrTempfiles.Count > 0) Then
                ' Only the first attachment is looked at, and it is copied to the import path only
                ' if its name contains both "from" and "to", in any case. The temp file is deleted
                ' either way, and a delete failure is ignored.
                If (GLOBAL_HashTable(HTKey.ImportPath)) <> "" Then
                    If ListAttachfiles(0).ToString.ToLower.Contains("from") And ListAttachfiles(0).ToString.ToLower.Contains("to") Then
                        My.Computer.FileSystem.CopyFile(arrTempfiles(0).ToString, GLOBAL_HashTable(HTKey.ImportPath) & "\" & System.IO.Path.GetFileName(ListAttachfiles(0).ToString), True)
                    End If
                    Try
                        My.Computer.FileSystem.DeleteFile(arrTempfiles(0).ToString)
                    Catch ex As Exception
                    End Try


                    ' POP3 commits deletions only when the session ends, so the disconnect and
                    ' reconnect make the delete take effect and renumber the remaining messages.
                    Pops1.MessageNumber = MessageNumber
                    Pops1.Delete()
                    Pops1.Disconnect()
                    Pops1.Connect()
                End If
            Else
                ' A message with no attachments is deleted straight away. A message with
                ' attachments is kept if no import path is set.
                Pops1.MessageNumber = MessageNumber
                Pops1.Delete()
                Pops1.Disconnect()
                Pops1.Connect()
            End If
        Catch ex As Exception
            logger.Log(My.Resources.BraviRia.ErrorRetrievingEmailAttachments & ": " & ex.Message, LogType.Sync)
        End Try
    End Sub


    Public Sub CheckmailAndProbAndFTP()
        Dim i As Integer
        Dim MsgCount As Integer
        Dim strLinkURL As String = ""

        ' The link method is read once as a string and matched against the MethodOfLink cases.
        Dim strMethodOfLink As String = GLOBAL_HashTable(HTKey.MethodOfLink).ToString

        Try

            Select Case strMethodOfLink
                Case MethodOfLink.EMAIL

                    ' When already connected, the session is reopened first so the message count
                    ' is current.
                    If Pops1.Connected Then
                        Pops1.Disconnect()
                        Pops1.Connect()

                        ' The loop bound is fixed at the starting count, and message 1 is always
                        ' retrieved, because each processed message is deleted and the reconnect
                        ' shifts the next one into slot 1.
                        For i = 1 To Pops1.MessageCount
                            If (arrTempfiles.Count > 0) Then
                                arrTempfiles.Clear()
                                ListAttachfiles.Clear()
                            End If

                            MsgCount = Pops1.MessageCount
                            Pops1.MessageNumber = 1
                            Pops1.Retrieve()
                            SearchForAttachments(1)
                        Next

                        Pops1.Disconnect()
                        Pops1.Connect()

                        ' After mail is processed, ImportToDisc runs only when an import path is
                        ' configured. The same rule applies to the offline and FTP cases.
                        If (GLOBAL_HashTable(HTKey.ImportPath)) <> "" Then
                            ImportToDisc()
                        End If

                    ElseIf GLOBAL_HashTable(HTKey.LinkEmailid) = "" Or GLOBAL_HashTable(HTKey.LinkOutgoingServer) = "" Or GLOBAL_HashTable(HTKey.linkOutgoingPort) = "" Then

                    Else

                        ' Without an open connection, mail is fetched only when the email ID,
                        ' outgoing server and outgoing port are all non-empty. It then connects
                        ' and runs the same delete-and-renumber loop.
                        PopConnection()
                        Pops1.MaxLines = 1

                        For i = 1 To Pops1.MessageCount
                            If (arrTempfiles.Count > 0) Then
                                arrTempfiles.Clear()
                                ListAttachfiles.Clear()
                            End If

                            MsgCount = Pops1.MessageCount
                            Pops1.MessageNumber = 1
                            Pops1.Retrieve()
                            SearchForAttachments(1)
                        Next
                        Pops1.Disconnect()
                        Pops1.Connect()

                        If (GLOBAL_HashTable(HTKey.ImportPath)) <> "" Then
                            ImportToDisc()
                        End If
                    End If

                Case MethodOfLink.Offline
                    If (GLOBAL_HashTable(HTKey.ImportPath)) <> "" Then
                        ImportToDisc()
                    End If

                Case MethodOfLink.FTP
                    ' FTP links download files first and then import them from disk.
                    DownLoadFile()

                    If (GLOBAL_HashTable(HTKey.ImportPath)) <> "" Then
                        ImportToDisc()
                    End If
            End Select

        Catch ex As System.Threading.ThreadAbortException
        Catch ex1 As Exception
            logger.Log(My.Resources.BraviRia.ErrorAutoProbPresense & ": " & ex1.Message, LogType.Sync)
        Finally
        End Try

        ' FlushMemory runs after every link method, including after a logged error.
        FlushMemory()
    End Sub

End Class
