Imports System.Diagnostics
Imports System.Net
Imports BraviRia

''' <summary>
''' Sending and receiving by IP through the data service stand-ins, the helper
''' programs of the link without IP, and the branches these rest on.
''' </summary>
Public Class DataServiceTests
    Private Const LocalUrl As String = "http://127.0.0.1:8731/fr6"
    Private Const HeadOfficeUrl As String = "http://127.0.0.1:8732/fr6"
    Private Const Guid As String = "7f3a9c1e-0b2d-4e5f-8a6b-1c2d3e4f5a6b"

    ''' <summary>The output folder of a stand-in project under stubs/, built as the tests are.</summary>
    Private Shared Function StubOutput(ByVal project As String) As String
        Return AppDomain.CurrentDomain.BaseDirectory.Replace(Path.Combine(Site.RepoRoot, "tests"), Path.Combine(Site.RepoRoot, "stubs", project))
    End Function

    ''' <summary>Starts the data service stand-in at the URL over the site's database, once its base address answers.</summary>
    Private Shared Function Serve(ByVal url As String, ByVal site As Site) As Process
        Dim exe = Path.Combine(StubOutput("DataService"), "DataService.exe")
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & url & " """ & site.ConnectionString & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        p.BeginOutputReadLine()
        Assert.True(Site.WaitFor(Function() Answers(url.Substring(0, url.Length - 4)), 30))
        Return p
    End Function

    Private Shared Function Answers(ByVal url As String) As Boolean
        Try
            Using client As New WebClient()
                client.DownloadString(url)
            End Using
            Return True
        Catch ex As WebException
            Return False
        End Try
    End Function

    ''' <summary>A batch as the front end writes it: one user inserted.</summary>
    Private Shared Function InsertUser(ByVal id As Integer, ByVal name As String) As String
        Return New XElement("Sql", New XAttribute("GUID", Guid), New XAttribute("Version", "1.0001"),
                            New XElement("Insert", New XAttribute("Table", "usermaster"), New XElement("userid", id), New XElement("username", name), New XElement("password", "pw"))).ToString()
    End Function

    ''' <summary>Head office (location 1) and a branch (location 2, link by IP), each with its data service.</summary>
    Private Class Pair
        Implements IDisposable
        Public ReadOnly HeadOffice As New Site("ho"), Branch As New Site("branch")
        Private ReadOnly services As New List(Of Process)

        Public Sub New()
            HeadOffice.MakeLocation(1, "HeadOffice", 52)
            HeadOffice.AddLocation(2, "Branch")
            Branch.MakeLocation(2, "Branch", 52)
            Branch.AddLocation(1, "HeadOffice")
            Branch.SetOptions(New Dictionary(Of Integer, String) From {{576, "52"}, {1792, "127.0.0.1:8732"}})
            Branch.SetLocalService(LocalUrl)
        End Sub

        ''' <summary>Starts both services, then BraviRia at the branch, until its log holds the line.</summary>
        Public Sub Run(ByVal logLine As String)
            services.Add(Serve(HeadOfficeUrl, HeadOffice))
            services.Add(Serve(LocalUrl, Branch))
            Branch.Start("start")
            Assert.True(Branch.WaitForLog(logLine, 60), Branch.Log)
        End Sub

        ''' <summary>Runs BraviRia with one outbox row for head office, until it has sent it and the row is gone.</summary>
        Public Sub SendOne(ByVal xml As String)
            Branch.AddOutbox(1, xml, 1)
            Run("Total data sent IP: 1")
            Assert.Equal(0, Branch.Count("OutBoxData"))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Branch.Dispose()
            services.ForEach(Sub(p) p.Kill())
        End Sub
    End Class

    ''' <summary>Sending by IP, with a wrong user 1 password at the branch and head office named by the RemoteService setting.</summary>
    <Fact>
    Public Sub SendByIPAppliesTheOutboxAtHeadOffice()
        Using pair As New Pair()
            pair.Branch.SetOptions(New Dictionary(Of Integer, String) From {{576, "52"}, {1792, "127.0.0.1:8739"}})
            pair.Branch.SetSetting("RemoteService", "127.0.0.1:8732")
            pair.Branch.Exec("UPDATE UserMaster SET Password = @p0", "wrong")
            pair.SendOne(InsertUser(2, "clerk"))
            Assert.Equal("clerk", pair.HeadOffice.Scalar("SELECT UserName FROM UserMaster WHERE UserID = 2"))
            Assert.Equal("secret", pair.Branch.Scalar("SELECT Password FROM UserMaster WHERE UserID = 1"))
        End Using
    End Sub

    ''' <summary>Receiving by IP: only the rows for this location come, and each is gone at head office once applied.</summary>
    <Fact>
    Public Sub ReceiveByIPAppliesHeadOfficeRowsForTheBranch()
        Using pair As New Pair()
            pair.HeadOffice.AddOutbox(7, InsertUser(3, "cashier"), 2)
            pair.HeadOffice.AddOutbox(8, InsertUser(4, "other"), 3)
            pair.Run("Number of data received by IP: 1")
            Assert.Equal("cashier", pair.Branch.Scalar("SELECT UserName FROM UserMaster WHERE UserID = 3"))
            Assert.Equal(0, pair.Branch.Count("UserMaster WHERE UserID = 4"))
            Assert.Equal(8L, pair.HeadOffice.Scalar("SELECT ID FROM OutBoxData"))
        End Using
    End Sub

    ''' <summary>At location 1 with the link without IP, the relay and the API program start.</summary>
    <Fact>
    Public Sub LinkWithoutIPStartsTheRelayAndTheApi()
        Using site As New Site("relay")
            site.MakeLocation(1, "HeadOffice", 747)
            site.SetLocalService(LocalUrl)
            Directory.CreateDirectory(Path.Combine(site.Folder, "API"))
            Dim relay = Path.Combine(site.Folder, "SyverioLWOIP.exe"), api = Path.Combine(site.Folder, "API", "SyverioAPI.exe")
            File.Copy(Path.Combine(StubOutput("Helper"), "SyverioLWOIP.exe"), relay)
            File.Copy(Path.Combine(StubOutput("Helper"), "SyverioAPI.exe"), api)
            Dim started = Function(exe As String) If(File.Exists(Path.ChangeExtension(exe, ".args")), File.ReadAllLines(Path.ChangeExtension(exe, ".args")), New String() {})
            Try
                site.Start("start")
                Assert.True(Site.WaitFor(Function() started(relay).Length > 0 AndAlso started(api).Length > 0, 30))
                Assert.True(site.WaitForLog("Receiving thread started"))
                Assert.EndsWith(" -p 8731 -s 7f3a9c1e0b2d4e5f8a6b1c2d3e4f5a6bL1", Assert.Single(started(relay)))
            Finally
                site.Dispose()
                ' The stand-ins stay up: end the ones started here, by the IDs they wrote.
                For Each line In started(relay).Concat(started(api))
                    Process.GetProcessById(CInt(line.Split(" "c)(0))).Kill()
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateAtHeadOfficeDeletesTheOutboxRow()
        Using pair As New Pair()
            pair.SendOne(InsertUser(1, "again"))
            Assert.Contains("Deleting duplicate XML", pair.Branch.Log)
            Assert.Equal("admin", pair.HeadOffice.Scalar("SELECT UserName FROM UserMaster WHERE UserID = 1"))
        End Using
    End Sub

    <Fact>
    Public Sub VersionMismatchDeletesTheOutboxRowUnapplied()
        Using pair As New Pair()
            pair.HeadOffice.Exec("UPDATE Server SET DatabaseVersion = @p0", "1.0002")
            pair.SendOne(InsertUser(2, "clerk"))
            Assert.Equal(0, pair.HeadOffice.Count("UserMaster WHERE UserID = 2"))
        End Using
    End Sub

    ''' <summary>A batch head office refuses is kept the first time, marked for one more try.</summary>
    <Fact>
    Public Sub RefusedBatchIsKeptForOneMoreTry()
        Using pair As New Pair()
            pair.Branch.AddOutbox(1, InsertUser(2, "clerk").Replace("usermaster", "nosuchtable"), 1)
            pair.Run("Total data sent IP: 1")
            Assert.Equal(1L, pair.Branch.Scalar("SELECT IsResponse FROM OutBoxData WHERE ID = 1"))
        End Using
    End Sub

    ''' <summary>An empty batch is deleted unsent at the branch and, when received, at head office.</summary>
    <Fact>
    Public Sub EmptyBatchesAreDeleted()
        Using pair As New Pair()
            pair.Branch.AddOutbox(1, "<Sql />", 1)
            pair.HeadOffice.AddOutbox(7, "<Sql />", 2)
            pair.Run("Number of data received by IP: 1")
            Assert.Equal(0, pair.HeadOffice.Count("OutBoxData"))
            Assert.True(Site.WaitFor(Function() pair.Branch.Count("OutBoxData") = 0, 10))
        End Using
    End Sub

    ''' <summary>Called in this process: the local service (this test assembly's config) holds the row, head office is not there: the row stays, and the user is not fetched.</summary>
    <Fact>
    Public Sub UnreachableHeadOfficeKeepsTheOutboxRow()
        Using site As New Site("local")
            site.MakeLocation(2, "Branch", 52)
            site.AddOutbox(1, InsertUser(2, "clerk"), 1)
            Dim service = Serve(LocalUrl, site)
            Try
                HashTableAddOrUpdate(HTKey.MethodOfLink, MethodOfLink.IP)
                HashTableAddOrUpdate(HTKey.RemoteSevicePath, "http://127.0.0.1:8739/fr6")
                Dim rdsError As Boolean
                Assert.False(clsDataAccess.SaveDataToRemoteLocation(InsertUser(2, "clerk"), 1, 1, 0, rdsError, False))
                Assert.True(rdsError)
                Assert.Equal(1L, site.Scalar("SELECT COUNT(*) FROM OutBoxData"))
                Dim message As String = ""
                Assert.False(clsDataAccess.UpdateUser(message))
                Assert.NotEqual("", message)
            Finally
                service.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LinkWithoutIPAddressesTheRelayOfTheLocation()
        Dim locations As New DataTable()
        locations.Columns.Add("LocationID", GetType(Integer))
        locations.Columns.Add("LocationCode")
        locations.Rows.Add(1, "L1")
        locations.Rows.Add(2, "L2")
        rs_Location = New DataSet()
        rs_Location.Tables.Add(locations)
        HashTableAddOrUpdate(HTKey.MLGUID, Guid)
        HashTableAddOrUpdate(HTKey.MethodOfLink, MethodOfLink.LinkWithoutIP)
        Dim client As Object = Site.CallModule("SetRemoteAccess", 2, "")
        Assert.Equal("http://7f3a9c1e0b2d4e5f8a6b1c2d3e4f5a6bL2.linkrelay.example/fr6", CStr(client.Endpoint.Address.Uri.AbsoluteUri), ignoreCase:=True)
        HashTableAddOrUpdate(HTKey.MethodOfLink, MethodOfLink.IP)
        client = Site.CallModule("SetRemoteAccess", 2, HeadOfficeUrl)
        Assert.Equal(HeadOfficeUrl, CStr(client.Endpoint.Address.Uri.AbsoluteUri))
    End Sub
End Class
