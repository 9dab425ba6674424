' Declares a WCF service contract of twenty-four request-reply operations covering logins,
' XML-driven record writes, data exchange between locations, printing calls and direct SQL
' execution. The SQL calls return a DataSet, an Object, a Byte() or an Integer. Each operation is
' bound to a fixed Action and ReplyAction URI, and the service must answer those exact URIs for a
' message to be dispatched. Object-typed parameters and results depend on the ServiceKnownType
' lists attached to eighteen of the operations. Plain ByRef parameters make a round trip, while
' ByRef parameters marked Out travel only in the reply.
Option Strict On
Option Explicit On


Namespace IxrinixService
    
    ''' <summary>
    ''' ConfigurationName is the key that client endpoint configuration uses to find this contract,
    ''' so the contract name there must read IxrinixService.IService1 exactly. The GeneratedCode
    ''' attribute marks the interface as produced by the System.ServiceModel tooling, so
    ''' regenerating it from service metadata can replace hand edits. No operation sets IsOneWay, so
    ''' every call, including the Subs, waits for a reply and surfaces service-side errors as
    ''' exceptions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="IxrinixService.IService1")>  _
    Public Interface IService1
        
        ''' <summary>
        ''' The login answer comes back only as the returned XElement. Message is ByVal here, so it
        ''' is sent to the service but any value the service assigns never reaches the caller,
        ''' unlike most operations below where Message is an Out reference. This Action URI sits
        ''' under IServiceMobi rather than IService1, as do the next three operations, and the
        ''' service must expose that same Action. The eleven known types let values of those types
        ''' travel inside the Object parameter.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/ValidateLogin", ReplyAction:="http://tempuri.org/IServiceMobi/ValidateLoginResponse")>  _
        Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal Message As Object) As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' String-based counterpart of InsertUpdateDelete: the payload arrives as text in sXElement
        ''' instead of an XElement, and it adds HashString but has no seed-data, compression or
        ''' connection-string parameters. sXElement is ByRef, so the service's version of the text
        ''' is serialized back into the caller's variable, while output1 and Message are reply-only.
        ''' Parameter names, including the spellings _ApplicayionType and bSecurutyCheck, become
        ''' element names in the message, so renaming one on only one side breaks the match.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/InsertUpdateDeleteForJScript", ReplyAction:="http://tempuri.org/IServiceMobi/InsertUpdateDeleteForJScriptResponse")>  _
        Function InsertUpdateDeleteForJScript(ByRef sXElement As String, <System.Runtime.InteropServices.OutAttribute()> ByRef output1 As Object, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal HashString As String, ByVal iPriority As Integer) As Boolean
        
        ''' <summary>
        ''' Sends only queryString and returns a String, with listDataTypes filled in the reply
        ''' alone. Whatever the caller holds in listDataTypes before the call is not sent. No
        ''' parameter or result is typed Object, which is why no known types are declared.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/GetJsonDataForJScript", ReplyAction:="http://tempuri.org/IServiceMobi/GetJsonDataForJScriptResponse")>  _
        Function GetJsonDataForJScript(<System.Runtime.InteropServices.OutAttribute()> ByRef listDataTypes As String, ByVal queryString As String) As String
        
        ''' <summary>
        ''' The dll, class and method names, parameterList and xmlAvailable all go out as plain
        ''' values. The reply carries a String() result plus message, which is reply-only. None of
        ''' these types are polymorphic, so the operation lists no known types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/ExecuteMobiData", ReplyAction:="http://tempuri.org/IServiceMobi/ExecuteMobiDataResponse")>  _
        Function ExecuteMobiData(<System.Runtime.InteropServices.OutAttribute()> ByRef message As String, ByVal dllName As String, ByVal className As String, ByVal methodName As String, ByVal parameterList As String, ByVal xmlAvailable As Boolean) As String()
        
        ''' <summary>
        ''' xElement is ByRef, so the element is serialized to the service and the service's copy is
        ''' serialized back, replacing the caller's reference when the call returns. Any other
        ''' variable still pointing at the old element keeps the old content. output1 and Message
        ''' come back only in the reply and, being Object, rely on the known types above.
        ''' CompressData and bCompress, like strConnectionString, are request-only values. Unlike
        ''' InsertUpdateDeleteForJScript, the Action is under IService1.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/InsertUpdateDelete", ReplyAction:="http://tempuri.org/IService1/InsertUpdateDeleteResponse")>  _
        Function InsertUpdateDelete(ByRef xElement As System.Xml.Linq.XElement, <System.Runtime.InteropServices.OutAttribute()> ByRef output1 As Object, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData() As Byte, ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean
        
        ''' <summary>
        ''' CompressData and xElement are both ByRef, so both are sent and both are replaced by the
        ''' reply's values on return. iOutBoxID is a Double, so whole-number IDs stay exact only up
        ''' to 2^53 (9,007,199,254,740,992). Under Option Strict a Decimal or Long ID must be
        ''' converted explicitly before passing. Message is reply-only.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/SendDataToRootLocation", ReplyAction:="http://tempuri.org/IService1/SendDataToRootLocationResponse")>  _
        Function SendDataToRootLocation(ByRef CompressData() As Byte, ByRef xElement As System.Xml.Linq.XElement, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal iFromLocationID As Integer, ByVal iForLocationID As Integer, ByVal iOutBoxID As Double, ByVal iUserID As Integer, ByVal IncomingHash As String, ByVal IncomingVersion As String, ByVal iPriority As Integer) As Boolean
        
        ''' <summary>
        ''' Returns its payload as a Byte(), with message filled only in the reply. ID is Decimal
        ''' here, while the outbox IDs elsewhere in this contract are Double, so a caller moving an
        ''' ID between these calls must convert it explicitly under Option Strict. TopCount is an
        ''' Integer sent as given, and the contract places no range on it.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ReceiveDataFromRootLocation", ReplyAction:="http://tempuri.org/IService1/ReceiveDataFromRootLocationResponse")>  _
        Function ReceiveDataFromRootLocation(<System.Runtime.InteropServices.OutAttribute()> ByRef message As Object, ByVal iLocationID As Integer, ByVal ID As Decimal, ByVal TopCount As Integer) As Byte()
        
        ''' <summary>
        ''' Parameter order differs from PrintBill. Here voucherOptionData and posPrintOptionData
        ''' come before serialNumber, while PrintBill takes serialNumber first and then
        ''' POSPrintOption and VoucherOption in the opposite order. Positional calls must follow
        ''' each signature separately. serialNumber is a Double, so it is exact only for whole
        ''' numbers up to 2^53.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/PrintKOT", ReplyAction:="http://tempuri.org/IService1/PrintKOTResponse")>  _
        Function PrintKOT(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal voucherOptionData As String, ByVal posPrintOptionData As String, ByVal serialNumber As Double, ByVal StationName As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal MLDefaultLocation As Integer, ByVal DateDisplayFormat As String, ByVal TimeDisplayFormat As String) As Boolean
        
        ''' <summary>
        ''' Takes CurrentLocation in addition to the four location IDs PrintKOT takes, and puts
        ''' MLDefaultLocation last, after the two format strings, rather than before them. The date
        ''' and time format strings are passed through as given; the contract enforces no pattern.
        ''' The Boolean result and the reply-only Message are the call's outputs.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/PrintBill", ReplyAction:="http://tempuri.org/IService1/PrintBillResponse")>  _
        Function PrintBill(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal serialNumber As Double, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal MLDefaultLocation As Integer) As Boolean
        
        ''' <summary>
        ''' Sends command text with a timeout and gets the result back as a Byte() rather than a
        ''' DataSet, unlike ExecuteDataset_SP. The caller must turn the bytes back into data in
        ''' whatever form the service wrote them. Message is reply-only. iTimeOut is an Integer sent
        ''' as given, with no range set by the contract.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteDataset", ReplyAction:="http://tempuri.org/IService1/ExecuteDatasetResponse")>  _
        Function ExecuteDataset(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte()
        
        ''' <summary>
        ''' The only dataset call here that returns a System.Data.DataSet directly, so the whole
        ''' dataset is serialized into the reply and its size grows with the result. sqlParams is
        ''' ByVal, so ByVal parameters are absent from the reply. Output or return-value parameters
        ''' set on the service side are therefore never copied back into the caller's array.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteDataset_SP", ReplyAction:="http://tempuri.org/IService1/ExecuteDataset_SPResponse")>  _
        Function ExecuteDataset_SP(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As System.Data.DataSet
        
        ''' <summary>
        ''' Like ExecuteDataset, it returns Byte(), but it also carries IsStoredProc and a
        ''' SqlParameter array with the text. The argument order here is sCommandText then
        ''' IsStoredProc, the reverse of ExecuteReader_Query and ExecuteNonQuery_Query. Positional
        ''' calls copied between them must be reordered. In a caller compiled with Option Strict On,
        ''' a swap fails to compile instead of converting silently.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteDataset_Query", ReplyAction:="http://tempuri.org/IService1/ExecuteDataset_QueryResponse")>  _
        Function ExecuteDataset_Query(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal IsStoredProc As Boolean, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Byte()
        
        ''' <summary>
        ''' A Sub whose only way to hand back a result is the ByRef XElement: the element is sent
        ''' with sQuery, and the service's copy replaces the caller's reference on return. No
        ''' parameter is typed Object, so no known types are listed.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/AddXmlForQuery", ReplyAction:="http://tempuri.org/IService1/AddXmlForQueryResponse")>  _
        Sub AddXmlForQuery(ByRef xElement As System.Xml.Linq.XElement, ByVal sQuery As String)
        
        ''' <summary>
        ''' strData is ByRef, so the string goes to the service and the service's value is written
        ''' back into the caller's variable. A caller that still needs the original text must keep
        ''' its own copy before the call. The outbox ID is a Double, matching
        ''' SendDataToRootLocation. The two location IDs are request-only.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/SaveDataToInbox", ReplyAction:="http://tempuri.org/IService1/SaveDataToInboxResponse")>  _
        Function SaveDataToInbox(ByRef strData As String, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal dblOutboxID As Double, ByVal iCurrentLocationID As Integer, ByVal iFromLocationID As Integer) As Boolean
        
        ''' <summary>
        ''' Both strings are ByRef, so whatever the caller holds is sent in the request, and on
        ''' return both variables are overwritten with the reply's values. As a request-reply Sub,
        ''' it blocks until that reply arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetServerAndDB", ReplyAction:="http://tempuri.org/IService1/GetServerAndDBResponse")>  _
        Sub GetServerAndDB(ByRef ServerName As String, ByRef DBName As String)
        
        ''' <summary>
        ''' Takes no arguments and returns a Double. A version written as 1.10 and one written as
        ''' 1.1 arrive as the same number, so comparisons must treat the result numerically, not as
        ''' text.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetRunningVersion", ReplyAction:="http://tempuri.org/IService1/GetRunningVersionResponse")>  _
        Function GetRunningVersion() As Double
        
        ''' <summary>
        ''' Returns Object rather than a typed reader, so the value the service puts there must be
        ''' one the serializer can write. The eleven known types listed here widen what that Object,
        ''' and the reply-only Message, may carry.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteReader", ReplyAction:="http://tempuri.org/IService1/ExecuteReaderResponse")>  _
        Function ExecuteReader(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Object
        
        ''' <summary>
        ''' Same Object-typed reply as ExecuteReader, but it sends a procedure name and a ByVal
        ''' SqlParameter array. Values the procedure writes into output parameters do not come back
        ''' through that array, because ByVal parameters are not part of the reply message.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteReader_SP", ReplyAction:="http://tempuri.org/IService1/ExecuteReader_SPResponse")>  _
        Function ExecuteReader_SP(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Object
        
        ''' <summary>
        ''' IsStoredProc comes before sCommandText here, matching ExecuteNonQuery_Query but reversed
        ''' from ExecuteDataset_Query. The SqlParameter array is ByVal, so only the Object result
        ''' and the reply-only Message return to the caller.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteReader_Query", ReplyAction:="http://tempuri.org/IService1/ExecuteReader_QueryResponse")>  _
        Function ExecuteReader_Query(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer) As Object
        
        ''' <summary>
        ''' Returns an Integer, with Message filled only in the reply. Besides sCommandText, the
        ''' request carries CompressData and the flag bCompress. The contract itself does not say
        ''' which of the two the service reads, so callers must keep both consistent with the
        ''' service's expectations.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteNonQuery", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQueryResponse")>  _
        Function ExecuteNonQuery(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer
        
        ''' <summary>
        ''' The only execution call that sends blnShowDeadlock, a request-only Boolean. The
        ''' SqlParameter array is ByVal, so output parameter values set by the procedure are not
        ''' copied back into the caller's array. Only the Integer result and Message return.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteNonQuery_SP", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQuery_SPResponse")>  _
        Function ExecuteNonQuery_SP(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal spName As String, ByVal sqlParams() As System.Data.SqlClient.SqlParameter, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean) As Integer
        
        ''' <summary>
        ''' Unlike the other two Query variants, it takes no sqlParams argument, so any values must
        ''' already be part of sCommandText. IsStoredProc precedes sCommandText, as in
        ''' ExecuteReader_Query. The result is an Integer with a reply-only Message.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ExecuteNonQuery_Query", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQuery_QueryResponse")>  _
        Function ExecuteNonQuery_Query(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Integer
        
        ''' <summary>
        ''' All four arguments are ByVal and this is a Sub, so nothing comes back to the caller but
        ''' completion. Because IsOneWay is not set, the caller still waits for the empty reply and
        ''' receives any service-side error as an exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/AccessToHOData", ReplyAction:="http://tempuri.org/IService1/AccessToHODataResponse")>  _
        Sub AccessToHOData(ByVal statement As String, ByVal TableData As String, ByVal LocID As Integer, ByVal isTableData As Boolean)
        
        ''' <summary>
        ''' listFields is reply-only and returns a String array alongside the XElement result. As in
        ''' ValidateLogin, Message is ByVal here, so it is sent but never returned. XMLRoot and
        ''' XMLFirstElement travel as plain strings, and nothing in the contract checks that they
        ''' are valid XML names.
        ''' </summary>
        <System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.ParameterDirection)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlDbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DbType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.Common.DbParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter())),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.MarshalByRefObject)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlClient.SqlParameter)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.SqlTypes.SqlCompareOptions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(System.Data.DataRowVersion)),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetXMLData", ReplyAction:="http://tempuri.org/IService1/GetXMLDataResponse")>  _
        Function GetXMLData(<System.Runtime.InteropServices.OutAttribute()> ByRef listFields As String(), ByVal queryString As String, ByVal Message As Object, ByVal XMLRoot As String, ByVal XMLFirstElement As String) As System.Xml.Linq.XElement
        
    End Interface
    
End Namespace
