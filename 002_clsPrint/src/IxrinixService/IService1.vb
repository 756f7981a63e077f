Imports System.ServiceModel
Imports System.Runtime.InteropServices

Namespace IxrinixService
''' <summary>
''' Declares the WCF service contract shared by clients and host; each method is a request-reply
''' operation that the dispatcher picks by its Action string, so every Action must stay unique and a
''' client must send it exactly. ConfigurationName is the name an endpoint's contract setting in
''' configuration must match. Object-typed arguments and results are serialized polymorphically,
''' which is why most operations register GlobalHashTableMLExportImportDataType and String() as
''' known types. ByRef parameters travel both ways, while &lt;Out()&gt; ByRef ones appear only in
''' the reply. Operation names must be unique, so an overload would need an explicit Name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="IxrinixService.IService1")> _
Public Interface IService1

    ''' <summary>
    ''' UserName and Password go in by value and an XElement comes back; Message is also ByVal, so
    ''' nothing the service writes to it returns. Its Action, like those of the next three
    ''' operations, sits under IServiceMobi rather than IService1.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())), _
     System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/ValidateLogin", ReplyAction:="http://tempuri.org/IServiceMobi/ValidateLoginResponse")> _
    Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal Message As Object) As XElement
    ''' <summary>
    ''' Carries its XML as a ByRef String instead of an XElement and adds HashString, but has no
    ''' seed, compression or connection-string arguments; output1 and Message exist only in the
    ''' reply and, being Object, may hold the two registered known types.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String())), _
     System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServiceMobi/InsertUpdateDeleteForJScript", ReplyAction:="http://tempuri.org/IServiceMobi/InsertUpdateDeleteForJScriptResponse")> _
    Function InsertUpdateDeleteForJScript(ByRef sXElement As String, <Out()> ByRef output1 As Object, <Out()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, _
                                          ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, _
                                          ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, _
                                          ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal HashString As String, ByVal iPriority As Integer) As Boolean

    ''' <summary>
    ''' No known types are declared, which suffices because every argument and the result are
    ''' strings; listDataTypes is filled only in the reply.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IServiceMobi/GetJsonDataForJScript", ReplyAction:="http://tempuri.org/IServiceMobi/GetJsonDataForJScriptResponse")> _
    Function GetJsonDataForJScript(<Out()> ByRef listDataTypes As String, ByVal queryString As String) As String

    ''' <summary>
    ''' dllName, className, methodName and parameterList are plain strings and the result is a
    ''' String array, so no known types are needed; message is reply-only.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IServiceMobi/ExecuteMobiData", ReplyAction:="http://tempuri.org/IServiceMobi/ExecuteMobiDataResponse")> _
    Function ExecuteMobiData(<Out()> ByRef message As String, ByVal dllName As String, ByVal className As String, ByVal methodName As String, ByVal parameterList As String, ByVal xmlAvailable As Boolean) As String()

    ''' <summary>
    ''' Compared with InsertUpdateDeleteForJScript this adds bSeedData, CompressData, bCompress and
    ''' strConnectionString and drops HashString. Renaming any parameter changes its element name in
    ''' the message and breaks existing clients, so keep names as they stand.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/InsertUpdateDelete", ReplyAction:="http://tempuri.org/IService1/InsertUpdateDeleteResponse"), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    Function InsertUpdateDelete(ByRef xElement As XElement, <Out()> ByRef output1 As Object, <Out()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, _
                                ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, _
                                ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, _
                                ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData As Byte(), ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean

    ''' <summary>
    ''' CompressData and xElement are both ByRef, so each is sent and returned; iOutBoxID is a
    ''' Double, so whole numbers above 2^53 (9,007,199,254,740,992) cannot all be carried exactly.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/SendDataToRootLocation", ReplyAction:="http://tempuri.org/IService1/SendDataToRootLocationResponse"), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    Function SendDataToRootLocation(ByRef CompressData() As Byte, ByRef xElement As XElement, <Out()> ByRef Message As Object, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal iFromLocationID As Integer, ByVal iForLocationID As Integer, ByVal iOutBoxID As Double, ByVal iUserID As Integer, ByVal IncomingHash As String, _
                            ByVal IncomingVersion As String, ByVal iPriority As Integer) As Boolean
    ''' <summary>
    ''' The Byte array result is base64 text in a text-encoded message, so every 3 bytes become 4
    ''' characters; ID is a Decimal and message is reply-only.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/ReceiveDataFromRootLocation", ReplyAction:="http://tempuri.org/IService1/ReceiveDataFromRootLocationResponse"), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    Function ReceiveDataFromRootLocation(<Out()> ByRef message As Object, ByVal iLocationID As Integer, ByVal ID As Decimal, ByVal TopCount As Integer) As Byte()
    ''' <summary>
    ''' After the reply-only Message come nineteen inputs, with serialNumber and dblKOTNumber as
    ''' Doubles and print options and formats as strings. Unlike PrintBill it takes a
    ''' ConnectionString, returns a Byte array, and adds flags such as bIsRePrint and bMoveKot with
    ''' strOldTable.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/PrintKOT", ReplyAction:="http://tempuri.org/IService1/PrintKOTResponse"), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    Function PrintKOT(<Out()> ByRef Message As Object, ByVal serialNumber As Double, ByVal ConnectionString As String, ByVal StationName As String, ByVal posPrintOptionData As String, ByVal voucherOptionData As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal MLDefaultLocation As Integer, ByVal SaleOperaionType As Integer,
                        ByVal DateDisplayFormat As String, ByVal TimeDisplayFormat As String, ByVal bDirectAccess As Boolean, ByVal dblKOTNumber As Double, ByVal bIsRePrint As Boolean, ByVal bChangeSetting As Boolean, ByVal bPrintTag As Boolean, ByVal bMoveKot As Boolean, ByVal strOldTable As String) As Byte()

    ''' <summary>
    ''' Returns only a Boolean, with any further result in the reply-only Message; it takes
    ''' CurrentLocation but no connection string.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/PrintBill", ReplyAction:="http://tempuri.org/IService1/PrintBillResponse"), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    Function PrintBill(<Out()> ByRef Message As Object, ByVal serialNumber As Double, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal MLDefaultLocation As Integer) As Boolean
    ''' <summary>
    ''' Sends a command text and timeout and receives a Byte array; any Object placed in Message
    ''' must be a primitive, a String array or GlobalHashTableMLExportImportDataType to serialize.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteDataset", ReplyAction:="http://tempuri.org/IService1/ExecuteDatasetResponse")> _
    Function ExecuteDataset(<Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte()
    ''' <summary>
    ''' Same shape as ExecuteDataset plus one param string, so caller and service must agree on how
    ''' that single string is laid out.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
   <OperationContract(Action:="http://tempuri.org/IService1/ExecuteDataset_PARAM", ReplyAction:="http://tempuri.org/IService1/ExecuteDataset_PARAMResponse")> _
    Function ExecuteDataset_PARAM(<Out()> ByRef Message As Object, ByVal strQuery As String, ByVal param As String, ByVal iTimeOut As Integer) As Byte()

    ''' <summary>
    ''' Although a Sub, it is still request-reply because IsOneWay is not set: the caller waits for
    ''' the reply, which carries the updated xElement back.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/AddXmlForQuery", ReplyAction:="http://tempuri.org/IService1/AddXmlForQueryResponse")> _
    Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String)
    ''' <summary>
    ''' strData is ByRef, so the string the service ends with is returned together with the Boolean
    ''' result and Message.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/SaveDataToInbox", ReplyAction:="http://tempuri.org/IService1/SaveDataToInboxResponse")> _
    Function SaveDataToInbox(ByRef strData As String, <Out()> ByRef Message As Object, ByVal dblOutboxID As Double, ByVal iCurrentLocationID As Integer, ByVal iFromLocationID As Integer) As Boolean
    ''' <summary>
    ''' All three arguments are ByRef and there is no return value, so the values the service
    ''' assigns to them are the call's only output.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/GetServerAndDB", ReplyAction:="http://tempuri.org/IService1/GetServerAndDBResponse")> _
    Sub GetServerAndDB(ByRef ServerName As String, ByRef DBName As String, ByRef AuthMode As String)
    ''' <summary>
    ''' The version travels as a Double, so a value written as 1.10 arrives as 1.1 and trailing
    ''' zeros cannot be told apart.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/GetRunningVersion", ReplyAction:="http://tempuri.org/IService1/GetRunningVersionResponse")> _
    Function GetRunningVersion() As Double
    ''' <summary>
    ''' Alongside sCommandText it carries CompressData bytes and a bCompress flag, and returns an
    ''' Integer.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
   <OperationContract(Action:="http://tempuri.org/IService1/ExecuteNonQuery", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQueryResponse")> _
    Function ExecuteNonQuery(<Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer

    ''' <summary>
    ''' Takes spName and sqlParams as strings plus blnShowDeadlock; unlike ExecuteNonQuery it has no
    ''' compressed-data arguments.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
   <OperationContract(Action:="http://tempuri.org/IService1/ExecuteNonQuery_SP", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQuery_SPResponse")> _
    Function ExecuteNonQuery_SP(<Out()> ByRef Message As Object, ByVal spName As String, ByVal sqlParams As String, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean) As Integer

    ''' <summary>
    ''' Combines the parameter string and blnShowDeadlock of ExecuteNonQuery_SP with the
    ''' compressed-data pair of ExecuteNonQuery, applied to a command text instead of a name.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteNonQuery_PARAM", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQuery_PARAMResponse")> _
    Function ExecuteNonQuery_PARAM(<Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal sqlParams As String, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer
    ''' <summary>
    ''' Has no known types and no Message or Out parameter, so the caller learns only whether the
    ''' call completed or raised an error.
    ''' </summary>
    <OperationContract(Action:="http://tempuri.org/IService1/AccessToHOData", ReplyAction:="http://tempuri.org/IService1/AccessToHODataResponse")> _
    Sub AccessToHOData(ByVal statement As String, ByVal TableData As String, ByVal LocID As Integer, ByVal isTableData As Boolean)
    ''' <summary>
    ''' listFields is reply-only, but Message is ByVal here, so unlike the Out Message of other
    ''' operations nothing written to it returns.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/GetXMLData", ReplyAction:="http://tempuri.org/IService1/GetXMLDataResponse")> _
    Function GetXMLData(<Out()> ByRef listFields() As String, ByVal queryString As String, ByVal Message As Object, ByVal XMLRoot As String, ByVal XMLFirstElement As String) As XElement

    ''' <summary>
    ''' The Object result is serialized polymorphically, so the service can return only primitives,
    ''' String arrays, GlobalHashTableMLExportImportDataType or other types the serializer already
    ''' knows; anything else fails when the reply is written.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteScalar", ReplyAction:="http://tempuri.org/IService1/ExecuteScalarResponse")> _
    Function ExecuteScalar(<Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Object

    ''' <summary>
    ''' Adds a param string to ExecuteScalar, and the same limits on the Object result apply.
    ''' </summary>
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(GlobalHashTableMLExportImportDataType)), _
    System.ServiceModel.ServiceKnownTypeAttribute(GetType(String()))> _
    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteScalar_PARAM", ReplyAction:="http://tempuri.org/IService1/ExecuteScalar_PARAMResponse")> _
    Function ExecuteScalar_PARAM(<Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal param As String, ByVal iTimeOut As Integer) As Object

End Interface
End Namespace
