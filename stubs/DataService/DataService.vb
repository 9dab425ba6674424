' Stand-in for the company's data service (IxrinixService), at the location and at head office: a
' console program that hosts, with Mono's WCF on basicHttpBinding at the URL it is given, BraviRia's
' own contract (src/IxrinixService, so names, actions and parameter names are the same), over the
' database it is given through the SQL Server stand-in. It does the operations BraviRia calls; the
' others are not supported.
'   mono DataService.exe http://127.0.0.1:8732/fr6 "data source=<folder>;initial catalog=BraviRia;"
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Net
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ServiceModel
Imports BraviRia.IxrinixService
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Module Program
    Sub Main(ByVal args As String())
        DataService.Db = New SqlDatabase(args(1))
        Dim url As New Uri(args(0))
        Dim binding As New BasicHttpBinding() With {.MaxReceivedMessageSize = Integer.MaxValue, .ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max, .HostNameComparisonMode = HostNameComparisonMode.Exact}
        Dim host As New ServiceHost(GetType(DataService), url)
        host.AddServiceEndpoint(GetType(IService1), binding, "")
        host.Open()
        ' A plain GET at the base address answers, as BraviRia's port check asks.
        Dim root As New HttpListener()
        root.Prefixes.Add(url.GetLeftPart(UriPartial.Authority) & "/")
        root.Start()
        Console.WriteLine("Data service at " & url.ToString())
        While True
            Dim context = root.GetContext()
            Dim page = Text.Encoding.UTF8.GetBytes("Data service")
            context.Response.OutputStream.Write(page, 0, page.Length)
            context.Response.Close()
        End While
    End Sub
End Module

''' <summary>One instance takes the calls one at a time, as one database file serves them.</summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class DataService
    Implements IService1

    Public Shared Db As SqlDatabase

    ''' <summary>"" when the caller's version (where given) and hash are this database's; else what the client reads, or the database's error.</summary>
    Private Shared Function Refuse(ByVal version As String, ByVal hash As String) As String
        Dim row As DataRow
        Try
            row = Db.ExecuteDataSet(CommandType.Text, "SELECT S.DatabaseVersion, S.MLGUID, U.UserID, U.Password FROM Server AS S, UserMaster AS U WHERE U.UserID = 1").Tables(0).Rows(0)
        Catch ex As Exception
            Return ex.Message
        End Try
        If version <> "" AndAlso Val(version) <> Val(row("DatabaseVersion")) Then
            Return "Version mismatch: the database is version " & row("DatabaseVersion").ToString() & ", the data " & version
        End If
        If hash <> BraviRia.clsEncryptDecrypt.CreateHash(row("UserID") & row("Password") & row("MLGUID")) Then
            Return "GUID mismatch: Unauthorized access as the data is from unknown source"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Applies a &lt;Sql&gt; batch in one transaction: Insert, Update (an insert where no row matches
    ''' its Where), Delete and sql. Returns "" when done, else the database's error, all undone.
    ''' </summary>
    Private Shared Function Apply(ByVal batch As XElement) As String
        Using cn = Db.CreateConnection(), tr = cn.BeginTransaction()
            Try
                For Each part In batch.Elements()
                    Dim table = "[" & CStr(part.Attribute("Table")) & "]"
                    Dim where = part.Elements().FirstOrDefault(Function(c) c.Name.LocalName.ToLower() = "where")
                    Dim columns = part.Elements().Where(Function(c) c IsNot where).ToList()
                    Select Case part.Name.LocalName.ToLower()
                        Case "insert"
                            Run(tr, InsertText(table, columns), columns)
                        Case "update"
                            If Db.ExecuteDataSet(Db.GetSqlStringCommand("SELECT * FROM " & table & " WHERE " & where.Value), tr).Tables(0).Rows.Count = 0 Then
                                Run(tr, InsertText(table, columns), columns)
                            Else
                                columns.RemoveAll(Function(c) String.Equals(c.Name.LocalName, CStr(part.Attribute("IDColumnName")), StringComparison.OrdinalIgnoreCase))
                                Run(tr, "UPDATE " & table & " SET " & String.Join(",", columns.Select(Function(c) c.Name.LocalName & "=@" & c.Name.LocalName)) & " WHERE " & where.Value, columns)
                            End If
                        Case "delete"
                            Run(tr, "DELETE FROM " & table & " WHERE " & where.Value, columns)
                        Case "sql"
                            Run(tr, part.Value, columns)
                    End Select
                Next
                tr.Commit()
                Return ""
            Catch ex As Exception
                tr.Rollback()
                Return ex.Message
            End Try
        End Using
    End Function

    Private Shared Function InsertText(ByVal table As String, ByVal columns As List(Of XElement)) As String
        Return "INSERT INTO " & table & " (" & String.Join(",", columns.Select(Function(c) c.Name.LocalName)) & ") VALUES (" & String.Join(",", columns.Select(Function(c) "@" & c.Name.LocalName)) & ")"
    End Function

    Private Shared Sub Run(ByVal tr As DbTransaction, ByVal text As String, ByVal values As List(Of XElement))
        Dim cmd = Db.GetSqlStringCommand(text)
        For Each v In values
            cmd.Parameters.Add(New SqlParameter("@" & v.Name.LocalName, v.Value))
        Next
        Db.ExecuteNonQuery(cmd, tr)
    End Sub

    Private Shared Function Unzip(ByVal data As Byte()) As XElement
        Using gz As New GZipStream(New MemoryStream(data), CompressionMode.Decompress), reader As New StreamReader(gz, Text.Encoding.UTF8)
            Return XElement.Parse(reader.ReadToEnd())
        End Using
    End Function

    ''' <summary>A DataSet as the client's DeCompressDataSet reads it: binary-formatted, then gzip'd.</summary>
    Private Shared Function Pack(ByVal ds As DataSet) As Byte()
        Dim ms As New MemoryStream()
        Using gz As New GZipStream(ms, CompressionMode.Compress)
            Call New BinaryFormatter().Serialize(gz, ds)
        End Using
        Return ms.ToArray()
    End Function

    Public Function InsertUpdateDelete(ByRef xElement As XElement, ByRef output1 As Object, ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData As Byte(), ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean Implements IService1.InsertUpdateDelete
        Message = Refuse(IncomingVersion, IncomingHash)
        If Message = "" Then Message = Apply(If(bCompress, Unzip(CompressData), xElement))
        output1 = 0
        xElement = Nothing
        Return Message = ""
    End Function

    Public Function SendDataToRootLocation(ByRef CompressData As Byte(), ByRef xElement As XElement, ByRef Message As Object, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal iFromLocationID As Integer, ByVal iForLocationID As Integer, ByVal iOutBoxID As Double, ByVal iUserID As Integer, ByVal IncomingHash As String, ByVal IncomingVersion As String, ByVal iPriority As Integer) As Boolean Implements IService1.SendDataToRootLocation
        Message = Refuse(IncomingVersion, IncomingHash)
        If Message = "" Then Message = Apply(If(xElement, Unzip(CompressData)))
        CompressData = Nothing
        Return Message = ""
    End Function

    ''' <summary>This database's outbox rows for the location with ID above the one given, oldest first, TopCount at most.</summary>
    Public Function ReceiveDataFromRootLocation(ByRef message As Object, ByVal iLocationID As Integer, ByVal ID As Decimal, ByVal TopCount As Integer) As Byte() Implements IService1.ReceiveDataFromRootLocation
        Try
            Dim cmd = Db.GetSqlStringCommand("SELECT * FROM OutBoxData WHERE LocationID = @LocationID AND ID > @ID ORDER BY ID")
            cmd.Parameters.Add(New SqlParameter("@LocationID", iLocationID))
            cmd.Parameters.Add(New SqlParameter("@ID", ID))
            Dim ds = Db.ExecuteDataSet(cmd)
            While ds.Tables(0).Rows.Count > TopCount
                ds.Tables(0).Rows.RemoveAt(TopCount)
            End While
            message = ""
            Return Pack(ds)
        Catch ex As Exception
            message = ex.Message
            Return Nothing
        End Try
    End Function

    Public Function ExecuteDataset(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte() Implements IService1.ExecuteDataset
        Try
            Message = ""
            Return Pack(Db.ExecuteDataSet(CommandType.Text, sCommandText))
        Catch ex As Exception
            Message = ex.Message
            Return Nothing
        End Try
    End Function

    Public Sub AccessToHOData(ByVal statement As String, ByVal TableData As String, ByVal LocID As Integer, ByVal isTableData As Boolean) Implements IService1.AccessToHOData
        Console.WriteLine("Location " & LocID & ":" & statement)
    End Sub

#Region "Not called by BraviRia"
    Public Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal Message As Object) As XElement Implements IService1.ValidateLogin
        Throw New NotSupportedException()
    End Function

    Public Function InsertUpdateDeleteForJScript(ByRef sXElement As String, ByRef output1 As Object, ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal HashString As String, ByVal iPriority As Integer) As Boolean Implements IService1.InsertUpdateDeleteForJScript
        Throw New NotSupportedException()
    End Function

    Public Function GetJsonDataForJScript(ByRef listDataTypes As String, ByVal queryString As String) As String Implements IService1.GetJsonDataForJScript
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteMobiData(ByRef message As String, ByVal dllName As String, ByVal className As String, ByVal methodName As String, ByVal parameterList As String, ByVal xmlAvailable As Boolean) As String() Implements IService1.ExecuteMobiData
        Throw New NotSupportedException()
    End Function

    Public Function PrintKOT(ByRef Message As Object, ByVal voucherOptionData As String, ByVal posPrintOptionData As String, ByVal serialNumber As Double, ByVal StationName As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal MLDefaultLocation As Integer, ByVal DateDisplayFormat As String, ByVal TimeDisplayFormat As String) As Boolean Implements IService1.PrintKOT
        Throw New NotSupportedException()
    End Function

    Public Function PrintBill(ByRef Message As Object, ByVal serialNumber As Double, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal MLDefaultLocation As Integer) As Boolean Implements IService1.PrintBill
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteDataset_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams As SqlParameter(), ByVal iTimeOut As Integer) As DataSet Implements IService1.ExecuteDataset_SP
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteDataset_Query(ByRef Message As Object, ByVal sCommandText As String, ByVal IsStoredProc As Boolean, ByVal sqlParams As SqlParameter(), ByVal iTimeOut As Integer) As Byte() Implements IService1.ExecuteDataset_Query
        Throw New NotSupportedException()
    End Function

    Public Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String) Implements IService1.AddXmlForQuery
        Throw New NotSupportedException()
    End Sub

    Public Function SaveDataToInbox(ByRef strData As String, ByRef Message As Object, ByVal dblOutboxID As Double, ByVal iCurrentLocationID As Integer, ByVal iFromLocationID As Integer) As Boolean Implements IService1.SaveDataToInbox
        Throw New NotSupportedException()
    End Function

    Public Sub GetServerAndDB(ByRef ServerName As String, ByRef DBName As String) Implements IService1.GetServerAndDB
        Throw New NotSupportedException()
    End Sub

    Public Function GetRunningVersion() As Double Implements IService1.GetRunningVersion
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteReader(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Object Implements IService1.ExecuteReader
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteReader_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams As SqlParameter(), ByVal iTimeOut As Integer) As Object Implements IService1.ExecuteReader_SP
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteReader_Query(ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As SqlParameter(), ByVal iTimeOut As Integer) As Object Implements IService1.ExecuteReader_Query
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteNonQuery(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData As Byte(), ByVal bCompress As Boolean) As Integer Implements IService1.ExecuteNonQuery
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteNonQuery_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams As SqlParameter(), ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean) As Integer Implements IService1.ExecuteNonQuery_SP
        Throw New NotSupportedException()
    End Function

    Public Function ExecuteNonQuery_Query(ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Integer Implements IService1.ExecuteNonQuery_Query
        Throw New NotSupportedException()
    End Function

    Public Function GetXMLData(ByRef listFields As String(), ByVal queryString As String, ByVal Message As Object, ByVal XMLRoot As String, ByVal XMLFirstElement As String) As XElement Implements IService1.GetXMLData
        Throw New NotSupportedException()
    End Function
#End Region
End Class
