Imports System.Diagnostics
Imports System.Threading
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' A location's folder made for a test: BraviRia's files, its config and a database made from the
''' schema, where the program runs as its users start it (mono, under the display in DISPLAY).
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Site
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Public ReadOnly Folder As String
    Public ReadOnly ConfigFile As String
    Private ReadOnly running As New List(Of Process)

    Public Sub New(ByVal name As String)
        Folder = Path.Combine(Path.GetTempPath(), "braviria-tests", name & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        For Each f In {"BraviRia.exe", "BraviRia.Stubs.dll", "log4net.dll", "MailKit.dll", "MimeKit.dll", "BouncyCastle.Cryptography.dll", "System.Buffers.dll", "System.Formats.Asn1.dll", "System.Memory.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll", "System.Threading.Tasks.Extensions.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(Folder, f))
        Next
        ConfigFile = Path.Combine(Folder, "BraviRia.exe.config")
        File.Copy(Path.Combine(RepoRoot, "src", "App.config"), ConfigFile)
        SetSetting("ServerName", Folder)
        File.WriteAllBytes(DbFile, New Byte() {})
        For Each statement In File.ReadAllText(Path.Combine(RepoRoot, "src", "Schema.sql")).Split(";"c)
            If statement.Contains("CREATE") Then Exec(statement)
        Next
    End Sub

    Public ReadOnly Property DbFile As String
        Get
            Return Path.Combine(Folder, "BraviRia.db")
        End Get
    End Property

    Public ReadOnly Property ConnectionString As String
        Get
            Return "data source=" & Folder & ";initial catalog=BraviRia;integrated security=SSPI;"
        End Get
    End Property

    ''' <summary>Runs a statement through the SQL Server stand-in; values bind to @p0, @p1, ...</summary>
    Public Sub Exec(ByVal sql As String, ByVal ParamArray values As Object())
        Dim db As New SqlDatabase(ConnectionString)
        Dim cmd = db.GetSqlStringCommand(sql)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.Add(New SqlClient.SqlParameter("@p" & i, values(i)))
        Next
        db.ExecuteNonQuery(cmd)
    End Sub

    Public Function Query(ByVal sql As String) As DataTable
        Return New SqlDatabase(ConnectionString).ExecuteDataSet(CommandType.Text, sql).Tables(0)
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Return New SqlDatabase(ConnectionString).ExecuteScalar(CommandType.Text, sql)
    End Function

    ''' <summary>The number of rows "FROM" the text names.</summary>
    Public Function Count(ByVal fromText As String) As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM " & fromText))
    End Function

    Public Sub AddOutbox(ByVal id As Integer, ByVal xml As String, ByVal locationId As Integer)
        Exec("INSERT INTO OutBoxData (ID, OutBoxXML, LocationID) VALUES (@p0, @p1, @p2)", id, xml, locationId)
    End Sub

    ''' <summary>Calls a member of BraviRia's send and receive module (a Friend module) in this process.</summary>
    Public Shared Function CallModule(ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(BraviRia.FrmTransfer).Assembly.GetType("BraviRia.MdlDataSendReceive").GetMethod(name).Invoke(Nothing, args)
    End Function

    ''' <summary>Sets an appSettings value in the config beside the exe.</summary>
    Public Sub SetSetting(ByVal key As String, ByVal value As String)
        Dim doc = XDocument.Load(ConfigFile)
        doc.Root.Element("appSettings").Elements("add").First(Function(e) e.@key = key).@value = value
        doc.Save(ConfigFile)
    End Sub

    ''' <summary>Points the config at the local data service: the client endpoint and ServiceAddress (its port last).</summary>
    Public Sub SetLocalService(ByVal url As String)
        SetSetting("ServiceAddress", url.Substring(0, url.LastIndexOf("/"c)))
        Dim doc = XDocument.Load(ConfigFile)
        doc.Root.Element("system.serviceModel").Element("client").Element("endpoint").@address = url
        doc.Save(ConfigFile)
    End Sub

    ''' <summary>This location (Server row, its LocationMaster row, user 1) and its global options.</summary>
    Public Sub MakeLocation(ByVal locationId As Integer, ByVal name As String, ByVal methodOfLink As Integer, Optional ByVal version As Double = 8.0006, Optional ByVal guid As String = "7f3a9c1e-0b2d-4e5f-8a6b-1c2d3e4f5a6b")
        Exec("INSERT INTO Server (LocationID, MLExeVersion, MLGUID) VALUES (@p0, @p1, @p2)", locationId, version, guid)
        AddLocation(locationId, name)
        Exec("INSERT INTO UserMaster (UserID, UserName, Password) VALUES (1, 'admin', 'secret')")
        SetOptions(New Dictionary(Of Integer, String) From {{576, methodOfLink.ToString()}})
    End Sub

    Public Sub AddLocation(ByVal locationId As Integer, ByVal name As String)
        Exec("INSERT INTO LocationMaster (LocationID, LocationCode, LocationName) VALUES (@p0, @p1, @p2)", locationId, "L" & locationId, name)
    End Sub

    ''' <summary>The global options row: one element an option, named with a five-character prefix.</summary>
    Public Sub SetOptions(ByVal options As Dictionary(Of Integer, String))
        Dim xml As New XElement("Options", options.Select(Function(o) New XElement("Optn-" & o.Key, o.Value)))
        Exec("DELETE FROM OptionChild WHERE OptionTypeID = 83")
        Exec("INSERT INTO OptionChild (OptionTypeID, OptionData) VALUES (83, @p0)", xml.ToString())
    End Sub

    ''' <summary>Starts BraviRia in this folder as the front-end program does.</summary>
    Public Function Start(ByVal ParamArray args As String()) As Process
        Dim info As New ProcessStartInfo("mono", "BraviRia.exe " & String.Join(" ", args)) With {
            .WorkingDirectory = Folder, .UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p = Process.Start(info)
        running.Add(p)
        Return p
    End Function

    Public ReadOnly Property Log As String
        Get
            Dim f = Path.Combine(Folder, "BraviRia.log")
            If Not File.Exists(f) Then Return ""
            Using s As New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(s)
                Return r.ReadToEnd()
            End Using
        End Get
    End Property

    ''' <summary>Waits until the log holds the text; False when it does not in time.</summary>
    Public Function WaitForLog(ByVal text As String, Optional ByVal seconds As Integer = 30) As Boolean
        Return WaitFor(Function() Log.Contains(text), seconds)
    End Function

    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim until = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            If condition() Then Return True
            Thread.Sleep(250)
        End While
        Return condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In running
            Try
                If Not p.HasExited Then p.Kill()
            Catch
            End Try
        Next
    End Sub
End Class
