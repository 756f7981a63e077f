' Client proxy for a remote service contract: Service1Client wraps a WCF ClientBase channel, and
' each of its methods passes its arguments unchanged to the matching operation on MyBase.Channel
' and returns whatever the service sends back. The proxy adds no checks, retries or error
' handling, so those belong to callers or to the service. Parameters marked Out are filled only
' from the reply, while ByRef parameters without Out are sent and then overwritten by the reply.
' GlobalHashTableMLExportImportDataType is the data-contract enum taken by both
' insert/update/delete operations, so its member names must match the service's. Option Strict Off
' lets callers assign the Object-typed results and message values to typed variables without
' explicit casts.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace IxrinixService

    ''' <summary>
    ''' The debugger attribute makes step-into skip these one-line forwarders. ClientBase opens the
    ''' channel on first use; once a call throws a communication error the channel is faulted and
    ''' this instance can make no further calls, so callers need to Abort it and create a new
    ''' client.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Class Service1Client
        Inherits System.ServiceModel.ClientBase(Of clsPrint.IxrinixService.IService1)
        Implements clsPrint.IxrinixService.IService1

        ''' <summary>
        ''' Takes binding and address from the application configuration; ClientBase needs a single
        ''' endpoint for IService1 there, otherwise construction throws.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Picks the named endpoint element from configuration, which is how a caller chooses when
        ''' several endpoints exist for the contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Keeps the named endpoint's configured binding but replaces its address with the given
        ''' URI string, so the same timeouts and quotas can point at another server.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Same as the string overload, but an EndpointAddress can also carry identity and headers
        ''' along with the URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Uses no configuration at all: timeouts, quotas and security come only from the Binding
        ''' object the caller builds.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Message is passed ByVal, so anything the service writes to it is not returned; the login
        ''' outcome arrives only in the returned XElement.
        ''' </summary>
        Public Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal Message As Object) As System.Xml.Linq.XElement Implements clsPrint.IxrinixService.IService1.ValidateLogin
            Return MyBase.Channel.ValidateLogin(UserName, Password, Message)
        End Function

        ''' <summary>
        ''' sXElement is ByRef without Out: its current text is sent and then replaced by the
        ''' reply's text, so a caller that needs the original must copy it first. output1 and
        ''' Message come only from the reply; values placed in them beforehand are not sent.
        ''' iMLDataType must be a named member of GlobalHashTableMLExportImportDataType, or
        ''' serialization throws before the request leaves.
        ''' </summary>
        Public Function InsertUpdateDeleteForJScript(ByRef sXElement As String, <System.Runtime.InteropServices.OutAttribute()> ByRef output1 As Object, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal HashString As String, ByVal iPriority As Integer) As Boolean Implements clsPrint.IxrinixService.IService1.InsertUpdateDeleteForJScript
            Return MyBase.Channel.InsertUpdateDeleteForJScript(sXElement, output1, Message, UserID, _ApplicayionType, _AllowEntryInDemo, _Userrights_Add, _Userrights_Modify, _Userrights_Delete, _DigitAfterDecimalRateAndAmount, bExportData, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, IncomingVersion, IncomingHash, RemoteInsert, CheckForDuplication, HashString, iPriority)
        End Function

        ''' <summary>
        ''' JSON text is the return value, and listDataTypes carries a second result from the same
        ''' reply; its incoming value is ignored.
        ''' </summary>
        Public Function GetJsonDataForJScript(<System.Runtime.InteropServices.OutAttribute()> ByRef listDataTypes As String, ByVal queryString As String) As String Implements clsPrint.IxrinixService.IService1.GetJsonDataForJScript
            Return MyBase.Channel.GetJsonDataForJScript(listDataTypes, queryString)
        End Function

        ''' <summary>
        ''' The dll, class and method names and the parameter string are forwarded without any
        ''' checking; both the returned array and message are produced by the service.
        ''' </summary>
        Public Function ExecuteMobiData(<System.Runtime.InteropServices.OutAttribute()> ByRef message As String, ByVal dllName As String, ByVal className As String, ByVal methodName As String, ByVal parameterList As String, ByVal xmlAvailable As Boolean) As String() Implements clsPrint.IxrinixService.IService1.ExecuteMobiData
            Return MyBase.Channel.ExecuteMobiData(message, dllName, className, methodName, parameterList, xmlAvailable)
        End Function

        ''' <summary>
        ''' Same argument flow as InsertUpdateDeleteForJScript, but xElement is a live XElement that
        ''' is serialized, sent, and replaced by a new object from the reply, so other references to
        ''' the old element no longer match the caller's variable afterwards. CompressData and
        ''' bCompress travel one way only; the array is not returned even if the service changes it.
        ''' </summary>
        Public Function InsertUpdateDelete(ByRef xElement As System.Xml.Linq.XElement, <System.Runtime.InteropServices.OutAttribute()> ByRef output1 As Object, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer, ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As GlobalHashTableMLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer, ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData() As Byte, ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean Implements clsPrint.IxrinixService.IService1.InsertUpdateDelete
            Return MyBase.Channel.InsertUpdateDelete(xElement, output1, Message, UserID, _ApplicayionType, _AllowEntryInDemo, _Userrights_Add, _Userrights_Modify, _Userrights_Delete, _DigitAfterDecimalRateAndAmount, bExportData, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, strReturnKey, bFromOutside, bSecurutyCheck, bValidateXML, iTimeOut, iCheckNoOfTime, IncomingVersion, IncomingHash, RemoteInsert, CheckForDuplication, bSeedData, CompressData, bCompress, iPriority, strConnectionString)
        End Function

        ''' <summary>
        ''' CompressData and xElement are both ByRef without Out, so each is sent and then
        ''' overwritten by the reply's version, while Message is reply-only. iOutBoxID goes out as a
        ''' Double, unlike the Decimal ID that ReceiveDataFromRootLocation takes.
        ''' </summary>
        Public Function SendDataToRootLocation(ByRef CompressData() As Byte, ByRef xElement As System.Xml.Linq.XElement, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal iFromLocationID As Integer, ByVal iForLocationID As Integer, ByVal iOutBoxID As Double, ByVal iUserID As Integer, ByVal IncomingHash As String, ByVal IncomingVersion As String, ByVal iPriority As Integer) As Boolean Implements clsPrint.IxrinixService.IService1.SendDataToRootLocation
            Return MyBase.Channel.SendDataToRootLocation(CompressData, xElement, Message, _DigitAfterDecimalRateAndAmount, iFromLocationID, iForLocationID, iOutBoxID, iUserID, IncomingHash, IncomingVersion, iPriority)
        End Function

        ''' <summary>
        ''' The returned bytes are passed through exactly as received; the proxy neither
        ''' decompresses nor interprets them.
        ''' </summary>
        Public Function ReceiveDataFromRootLocation(<System.Runtime.InteropServices.OutAttribute()> ByRef message As Object, ByVal iLocationID As Integer, ByVal ID As Decimal, ByVal TopCount As Integer) As Byte() Implements clsPrint.IxrinixService.IService1.ReceiveDataFromRootLocation
            Return MyBase.Channel.ReceiveDataFromRootLocation(message, iLocationID, ID, TopCount)
        End Function

        ''' <summary>
        ''' All formats, options and the connection string are sent as parameters for the service to
        ''' use; the returned byte array is whatever the service produced, and Message holds the
        ''' reply's message object.
        ''' </summary>
        Public Function PrintKOT(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal serialNumber As Double, ByVal ConnectionString As String, ByVal StationName As String, ByVal posPrintOptionData As String, ByVal voucherOptionData As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal MLDefaultLocation As Integer, ByVal SaleOperaionType As Integer, ByVal DateDisplayFormat As String, ByVal TimeDisplayFormat As String, ByVal bDirectAccess As Boolean, ByVal dblKOTNumber As Double, ByVal bIsRePrint As Boolean, ByVal bChangeSetting As Boolean, ByVal bPrintTag As Boolean, ByVal bMoveKot As Boolean, ByVal strOldTable As String) As Byte() Implements clsPrint.IxrinixService.IService1.PrintKOT
            Return MyBase.Channel.PrintKOT(Message, serialNumber, ConnectionString, StationName, posPrintOptionData, voucherOptionData, CreateLocation, ModifyLocation, ForLocation, MLDefaultLocation, SaleOperaionType, DateDisplayFormat, TimeDisplayFormat, bDirectAccess, dblKOTNumber, bIsRePrint, bChangeSetting, bPrintTag, bMoveKot, strOldTable)
        End Function

        ''' <summary>
        ''' Unlike PrintKOT this operation returns only a Boolean, so no print data comes back to
        ''' the caller.
        ''' </summary>
        Public Function PrintBill(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal serialNumber As Double, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal CreateLocation As Integer, ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, ByVal CurrentLocation As Integer, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal MLDefaultLocation As Integer) As Boolean Implements clsPrint.IxrinixService.IService1.PrintBill
            Return MyBase.Channel.PrintBill(Message, serialNumber, StationName, POSPrintOption, VoucherOption, CreateLocation, ModifyLocation, ForLocation, CurrentLocation, MainDateDisplayFormat, MainTimeDisplayFormat, MLDefaultLocation)
        End Function

        ''' <summary>
        ''' The command text runs on the service side, not locally. iTimeOut is only sent to the
        ''' service and does not change the binding's send timeout, so a long server-side timeout
        ''' can still be cut off on the client by the binding.
        ''' </summary>
        Public Function ExecuteDataset(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte() Implements clsPrint.IxrinixService.IService1.ExecuteDataset
            Return MyBase.Channel.ExecuteDataset(Message, sCommandText, iTimeOut)
        End Function

        ''' <summary>
        ''' The query parameters travel packed into the single param string, whose layout the
        ''' service defines.
        ''' </summary>
        Public Function ExecuteDataset_PARAM(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal strQuery As String, ByVal param As String, ByVal iTimeOut As Integer) As Byte() Implements clsPrint.IxrinixService.IService1.ExecuteDataset_PARAM
            Return MyBase.Channel.ExecuteDataset_PARAM(Message, strQuery, param, iTimeOut)
        End Function

        ''' <summary>
        ''' There is no return value: the only result is the replaced xElement, and if the caller
        ''' passes an expression rather than a variable, VB uses a temporary and the reply is lost.
        ''' </summary>
        Public Sub AddXmlForQuery(ByRef xElement As System.Xml.Linq.XElement, ByVal sQuery As String) Implements clsPrint.IxrinixService.IService1.AddXmlForQuery
            MyBase.Channel.AddXmlForQuery(xElement, sQuery)
        End Sub

        ''' <summary>
        ''' strData is round-tripped like the other ByRef parameters, so after the call the caller
        ''' holds the service's version of the string.
        ''' </summary>
        Public Function SaveDataToInbox(ByRef strData As String, <System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal dblOutboxID As Double, ByVal iCurrentLocationID As Integer, ByVal iFromLocationID As Integer) As Boolean Implements clsPrint.IxrinixService.IService1.SaveDataToInbox
            Return MyBase.Channel.SaveDataToInbox(strData, Message, dblOutboxID, iCurrentLocationID, iFromLocationID)
        End Function

        ''' <summary>
        ''' All three parameters are ByRef without Out, so the caller's current values are sent to
        ''' the service and then replaced by the reply.
        ''' </summary>
        Public Sub GetServerAndDB(ByRef ServerName As String, ByRef DBName As String, ByRef AuthMode As String) Implements clsPrint.IxrinixService.IService1.GetServerAndDB
            MyBase.Channel.GetServerAndDB(ServerName, DBName, AuthMode)
        End Sub

        Public Function GetRunningVersion() As Double Implements clsPrint.IxrinixService.IService1.GetRunningVersion
            Return MyBase.Channel.GetRunningVersion()
        End Function

        ''' <summary>
        ''' CompressData and bCompress are sent along with the command text and are not returned;
        ''' the Integer result comes from the service.
        ''' </summary>
        Public Function ExecuteNonQuery(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer Implements clsPrint.IxrinixService.IService1.ExecuteNonQuery
            Return MyBase.Channel.ExecuteNonQuery(Message, sCommandText, iTimeOut, CompressData, bCompress)
        End Function

        ''' <summary>
        ''' spName names a stored procedure, and sqlParams packs all of its parameters into one
        ''' string whose format the service defines.
        ''' </summary>
        Public Function ExecuteNonQuery_SP(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal spName As String, ByVal sqlParams As String, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean) As Integer Implements clsPrint.IxrinixService.IService1.ExecuteNonQuery_SP
            Return MyBase.Channel.ExecuteNonQuery_SP(Message, spName, sqlParams, iTimeOut, blnShowDeadlock)
        End Function

        ''' <summary>
        ''' Combines the parameter string of ExecuteNonQuery_SP with the compressed payload of
        ''' ExecuteNonQuery; neither the array nor sqlParams is returned.
        ''' </summary>
        Public Function ExecuteNonQuery_PARAM(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal sqlParams As String, ByVal iTimeOut As Integer, ByVal blnShowDeadlock As Boolean, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer Implements clsPrint.IxrinixService.IService1.ExecuteNonQuery_PARAM
            Return MyBase.Channel.ExecuteNonQuery_PARAM(Message, sCommandText, sqlParams, iTimeOut, blnShowDeadlock, CompressData, bCompress)
        End Function

        ''' <summary>
        ''' A Sub with only ByVal parameters, so nothing from the service comes back through this
        ''' method.
        ''' </summary>
        Public Sub AccessToHOData(ByVal statement As String, ByVal TableData As String, ByVal LocID As Integer, ByVal isTableData As Boolean) Implements clsPrint.IxrinixService.IService1.AccessToHOData
            MyBase.Channel.AccessToHOData(statement, TableData, LocID, isTableData)
        End Sub

        ''' <summary>
        ''' listFields is reply-only, while Message is ByVal here and cannot carry anything back;
        ''' XMLRoot and XMLFirstElement are sent unchanged.
        ''' </summary>
        Public Function GetXMLData(<System.Runtime.InteropServices.OutAttribute()> ByRef listFields() As String, ByVal queryString As String, ByVal Message As Object, ByVal XMLRoot As String, ByVal XMLFirstElement As String) As System.Xml.Linq.XElement Implements clsPrint.IxrinixService.IService1.GetXMLData
            Return MyBase.Channel.GetXMLData(listFields, queryString, Message, XMLRoot, XMLFirstElement)
        End Function

        ''' <summary>
        ''' Returns Object; with Option Strict Off a caller may assign it to a typed variable, and
        ''' the conversion then happens at run time and throws if the service's value cannot
        ''' convert.
        ''' </summary>
        Public Function ExecuteScalar(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Object Implements clsPrint.IxrinixService.IService1.ExecuteScalar
            Return MyBase.Channel.ExecuteScalar(Message, sCommandText, iTimeOut)
        End Function

        Public Function ExecuteScalar_PARAM(<System.Runtime.InteropServices.OutAttribute()> ByRef Message As Object, ByVal sCommandText As String, ByVal param As String, ByVal iTimeOut As Integer) As Object Implements clsPrint.IxrinixService.IService1.ExecuteScalar_PARAM
            Return MyBase.Channel.ExecuteScalar_PARAM(Message, sCommandText, param, iTimeOut)
        End Function
    End Class

    ''' <summary>
    ''' The contract Name contains a dot so it matches the service's nested enum name. Renaming this
    ''' VB enum is harmless, but changing Name or Namespace breaks the match with the service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="GlobalHashTable.MLExportImportDataType", [Namespace]:="http://schemas.datacontract.org/2004/07/IxrinixService.Common")> _
    Public Enum GlobalHashTableMLExportImportDataType As Integer

        ''' <summary>
        ''' Each member is serialized by its name, not its number, so names must match the service's
        ''' members exactly. Master is -1, so a loop over values starting at 0 skips it.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Master = -1

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        AccountingVoucher = 0

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        OpeningVoucherAccounts = 1

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerService = 2

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        RateChange = 3

        ''' <summary>
        ''' Values 4 and 5 have no member; casting such an integer to this enum compiles, but
        ''' sending it makes serialization throw. The same applies to 19 and 21.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        PhysicalStock = 6

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        StockJournal = 7

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Purchase = 8

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseReturn = 9

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        Sale = 10

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleReturn = 11

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        StockTransfer = 12

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        OpeningStock = 13

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleOrder = 14

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseOrder = 15

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        InventoryMaster = 16

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        AccountMaster = 17

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerMaster = 18

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleRestaurant = 20

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        RecdFromCustomer = 22

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        IssueToJobber = 23

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        RecdFromJobber = 24

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        IssueToCustomer = 25

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseChallan = 26

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseChallanReturn = 27

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleChallan = 28

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleChallanReturn = 29

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        StockTransferOrder = 30

        <System.Runtime.Serialization.EnumMemberAttribute()> _
        WorkOrder = 31
    End Enum
End Namespace
