' Client-side WCF proxy that exposes the remote service operations as ordinary methods. Each
' constructor passes its endpoint configuration name, address or binding to ClientBase. Every
' operation forwards its arguments unchanged to the channel that ClientBase builds, so all
' database work, printing and data transfer happen on the server. ByRef parameters are sent, and
' the values the service writes back replace the caller's variables when the call returns. A
' caller creates an instance, makes calls, then closes it; once the channel enters the Faulted
' state the instance cannot be reused and a new one is needed.
Option Strict On
Option Explicit On

Imports System

Namespace IxrinixService
    
    ''' <summary>
    ''' The class adds no state of its own; the channel, its open state and its faulted state all
    ''' live in ClientBase.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class Service1Client
        Inherits System.ServiceModel.ClientBase(Of BraviRia.IxrinixService.IService1)
        Implements BraviRia.IxrinixService.IService1
        
        ''' <summary>
        ''' Uses the single endpoint for this contract in the application configuration; ClientBase
        ''' throws if none matches or more than one does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Reads binding, address and behaviors from the endpoint with this name in the
        ''' configuration file.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The string address overrides the configured endpoint address, while the binding and
        ''' behaviors still come from the named configuration entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file because binding and address are both supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The first call through Channel opens the channel if it is not yet open, so the first
        ''' operation pays the connection cost. Message is passed ByVal here, so anything the
        ''' service sets in it does not reach the caller.
        ''' </summary>
        Public Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal Message As Object) As System.Xml.Linq.XElement Implements BraviRia.IxrinixService.IService1.ValidateLogin
            Return MyBase.Channel.ValidateLogin(UserName, Password, Message)
        End Function
        
        Public Function InsertUpdateDeleteForJScript(ByRef sXElement As String, ByRef output1 As Object, ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As BraviRia.IxrinixService.GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal HashString As String, ByVal iPriority As Integer) As Boolean Implements BraviRia.IxrinixService.IService1.InsertUpdateDeleteForJScript
            ' Arguments are forwarded by position in the order the interface declares. Many
            ' adjacent parameters share a type (Integer, Boolean), so reordering them here or in
            ' the interface compiles without error yet sends values to the wrong slots. sXElement,
            ' output1 and Message come back updated from the service.
            Return MyBase.Channel.InsertUpdateDeleteForJScript(sXElement, output1, Message, UserID, _ApplicayionType, _AllowEntryInDemo, _Userrights_Add, _Userrights_Modify, _Userrights_Delete, _DigitAfterDecimalRateAndAmount, bExportData, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, IncomingVersion, IncomingHash, RemoteInsert, CheckForDuplication, HashString, iPriority)
        End Function
        
        Public Function GetJsonDataForJScript(ByRef listDataTypes As String, ByVal queryString As String) As String Implements BraviRia.IxrinixService.IService1.GetJsonDataForJScript
            ' listDataTypes is ByRef, so the service can replace the caller's string as well as
            ' return the JSON text.
            Return MyBase.Channel.GetJsonDataForJScript(listDataTypes, queryString)
        End Function
        
        Public Function ExecuteMobiData(ByRef message As String, ByVal dllName As String, ByVal className As String, ByVal methodName As String, ByVal parameterList As String, ByVal xmlAvailable As Boolean) As String() Implements BraviRia.IxrinixService.IService1.ExecuteMobiData
            ' The assembly, class and method names travel as plain strings; the service's reply
            ' fills both the returned array and message.
            Return MyBase.Channel.ExecuteMobiData(message, dllName, className, methodName, parameterList, xmlAvailable)
        End Function
        
        Public Function InsertUpdateDelete(ByRef xElement As System.Xml.Linq.XElement, ByRef output1 As Object, ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As BraviRia.IxrinixService.GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData() As Byte, ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean Implements BraviRia.IxrinixService.IService1.InsertUpdateDelete
            ' Differs from InsertUpdateDeleteForJScript in taking an XElement instead of a string.
            ' The two argument lists also diverge after CheckForDuplication, where this one adds
            ' bSeedData, CompressData, bCompress and strConnectionString, so a change to one
            ' signature does not carry over to the other.
            Return MyBase.Channel.InsertUpdateDelete(xElement, output1, Message, UserID, _ApplicayionType, _AllowEntryInDemo, _Userrights_Add, _Userrights_Modify, _Userrights_Delete, _DigitAfterDecimalRateAndAmount, bExportData, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, IncomingVersion, IncomingHash, RemoteInsert, CheckForDuplication, bSeedData, CompressData, bCompress, iPriority, strConnectionString)
        End Function
        
        Public Function SendDataToRootLocation(ByRef CompressData() As Byte, ByRef xElement As System.Xml.Linq.XElement, ByRef Message As Object, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal iFromLocationID As Integer, ByVal iForLocationID As Integer, ByVal iOutBoxID As Double, ByVal iUserID As Integer, ByVal IncomingHash As String, ByVal IncomingVersion As String, ByVal iPriority As Integer) As Boolean Implements BraviRia.IxrinixService.IService1.SendDataToRootLocation
            ' Both CompressData and xElement are ByRef, so the caller's byte array and element may
            ' be replaced by what the service returns.
            Return MyBase.Channel.SendDataToRootLocation(CompressData, xElement, Message, _DigitAfterDecimalRateAndAmount, iFromLocationID, iForLocationID, iOutBoxID, iUserID, IncomingHash, IncomingVersion, iPriority)
        End Function
        
        Public Function ReceiveDataFromRootLocation(ByRef message As Object, ByVal iLocationID As Integer, ByVal ID As Decimal, ByVal TopCount As Integer) As Byte() Implements BraviRia.IxrinixService.IService1.ReceiveDataFromRootLocation
            ' ID is a Decimal, while the outbox identifier in SendDataToRootLocation is a Double.
            ' The returned byte array is whatever the service sends back.
            Return MyBase.Channel.ReceiveDataFromRootLocation(message, iLocationID, ID, TopCount)
        End Function
        
        Public Function PrintKOT(ByRef Message As Object, ByVal voucherOptionData As String, ByVal posPrintOptionData As String, ByVal serialNumber As Double, ByVal StationName As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal MLDefaultLocation As Integer, ByVal DateDisplayFormat As String, ByVal TimeDisplayFormat As String) As Boolean Implements BraviRia.IxrinixService.IService1.PrintKOT
            ' PrintKOT and PrintBill take overlapping values in different orders, for example the
            ' option strings and serialNumber, so each call site must follow its own signature.
            Return MyBase.Channel.PrintKOT(Message, voucherOptionData, posPrintOptionData, serialNumber, StationName, CreateLocation, ModifyLocation, ForLocation, MLDefaultLocation, DateDisplayFormat, TimeDisplayFormat)
        End Function
        
        Public Function PrintBill(ByRef Message As Object, ByVal serialNumber As Double, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal MLDefaultLocation As Integer) As Boolean Implements BraviRia.IxrinixService.IService1.PrintBill
            Return MyBase.Channel.PrintBill(Message, serialNumber, StationName, POSPrintOption, VoucherOption, CreateLocation, ModifyLocation, ForLocation, CurrentLocation, MainDateDisplayFormat, MainTimeDisplayFormat, MLDefaultLocation)
        End Function
        
        Public Function ExecuteDataset(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte() Implements BraviRia.IxrinixService.IService1.ExecuteDataset
            ' Returns the result as raw bytes, unlike ExecuteDataset_SP, which returns a DataSet.
            Return MyBase.Channel.ExecuteDataset(Message, sCommandText, iTimeOut)
        End Function
        
        Public Function ExecuteDataset_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As System.Data.DataSet Implements BraviRia.IxrinixService.IService1.ExecuteDataset_SP
            Return MyBase.Channel.ExecuteDataset_SP(Message, spName, sqlParams, iTimeOut)
        End Function
        
        Public Function ExecuteDataset_Query(ByRef Message As Object, ByVal sCommandText As String, ByVal IsStoredProc As Boolean, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Byte() Implements BraviRia.IxrinixService.IService1.ExecuteDataset_Query
            ' IsStoredProc comes after sCommandText here but before it in ExecuteReader_Query and
            ' ExecuteNonQuery_Query. Because one is Boolean and the other String, Option Strict
            ' rejects a swapped call.
            Return MyBase.Channel.ExecuteDataset_Query(Message, sCommandText, IsStoredProc, sqlParams, iTimeOut)
        End Function
        
        Public Sub AddXmlForQuery(ByRef xElement As System.Xml.Linq.XElement, ByVal sQuery As String) Implements BraviRia.IxrinixService.IService1.AddXmlForQuery
            ' Has no return value; its only output is the xElement reference written back by the
            ' service.
            MyBase.Channel.AddXmlForQuery(xElement, sQuery)
        End Sub
        
        Public Function SaveDataToInbox(ByRef strData As String, ByRef Message As Object, ByVal dblOutboxID As Double, ByVal iCurrentLocationID As Integer, ByVal iFromLocationID As Integer) As Boolean Implements BraviRia.IxrinixService.IService1.SaveDataToInbox
            ' strData is ByRef, so the stored text may come back changed along with Message.
            Return MyBase.Channel.SaveDataToInbox(strData, Message, dblOutboxID, iCurrentLocationID, iFromLocationID)
        End Function
        
        Public Sub GetServerAndDB(ByRef ServerName As String, ByRef DBName As String) Implements BraviRia.IxrinixService.IService1.GetServerAndDB
            ' Both outputs arrive only through the ByRef arguments; their values before the call
            ' are sent as well.
            MyBase.Channel.GetServerAndDB(ServerName, DBName)
        End Sub
        
        Public Function GetRunningVersion() As Double Implements BraviRia.IxrinixService.IService1.GetRunningVersion
            ' Takes no arguments, and the server reports the version as a Double.
            Return MyBase.Channel.GetRunningVersion
        End Function
        
        Public Function ExecuteReader(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Object Implements BraviRia.IxrinixService.IService1.ExecuteReader
            ' Declared as Object, so the caller must cast the result to whatever type the service
            ' returned.
            Return MyBase.Channel.ExecuteReader(Message, sCommandText, iTimeOut)
        End Function
        
        Public Function ExecuteReader_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Object Implements BraviRia.IxrinixService.IService1.ExecuteReader_SP
            Return MyBase.Channel.ExecuteReader_SP(Message, spName, sqlParams, iTimeOut)
        End Function
        
        Public Function ExecuteReader_Query(ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Object Implements BraviRia.IxrinixService.IService1.ExecuteReader_Query
            Return MyBase.Channel.ExecuteReader_Query(Message, IsStoredProc, sCommandText, sqlParams, iTimeOut)
        End Function
        
        Public Function ExecuteNonQuery(ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer Implements BraviRia.IxrinixService.IService1.ExecuteNonQuery
            ' Unlike the other non-query calls, this one also carries a byte array and a
            ' compression flag.
            Return MyBase.Channel.ExecuteNonQuery(Message, sCommandText, iTimeOut, CompressData, bCompress)
        End Function
        
        Public Function ExecuteNonQuery_SP(ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean) As Integer Implements BraviRia.IxrinixService.IService1.ExecuteNonQuery_SP
            Return MyBase.Channel.ExecuteNonQuery_SP(Message, spName, sqlParams, iTimeOut, blnShowDeadlock)
        End Function
        
        Public Function ExecuteNonQuery_Query(ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Integer Implements BraviRia.IxrinixService.IService1.ExecuteNonQuery_Query
            Return MyBase.Channel.ExecuteNonQuery_Query(Message, IsStoredProc, sCommandText, iTimeOut)
        End Function
        
        Public Sub AccessToHOData(ByVal statement As String, ByVal TableData As String, ByVal LocID As Integer, ByVal isTableData As Boolean) Implements BraviRia.IxrinixService.IService1.AccessToHOData
            ' Returns nothing, so a failure on the service side reaches the caller only as an
            ' exception from the channel.
            MyBase.Channel.AccessToHOData(statement, TableData, LocID, isTableData)
        End Sub
        
        Public Function GetXMLData(ByRef listFields() As String, ByVal queryString As String, ByVal Message As Object, ByVal XMLRoot As String, ByVal XMLFirstElement As String) As System.Xml.Linq.XElement Implements BraviRia.IxrinixService.IService1.GetXMLData
            ' listFields is an array passed ByRef, so the service can replace it, including with
            ' one of a different length.
            Return MyBase.Channel.GetXMLData(listFields, queryString, Message, XMLRoot, XMLFirstElement)
        End Function
    End Class
End Namespace
