' Stand-in for the data service's contract IService1 (client side: IxrinixService.Service1Client in clsPrint):
' only the three operations the library calls, with the same contract name, namespace, actions and parameter names,
' so the client's messages match on the wire.
<ServiceContract(Name:="IService1", [Namespace]:="http://tempuri.org/")>
Public Interface IService1

    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteDataset", ReplyAction:="http://tempuri.org/IService1/ExecuteDatasetResponse")>
    Function ExecuteDataset(<Runtime.InteropServices.Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer) As Byte()

    <OperationContract(Action:="http://tempuri.org/IService1/ExecuteNonQuery", ReplyAction:="http://tempuri.org/IService1/ExecuteNonQueryResponse")>
    Function ExecuteNonQuery(<Runtime.InteropServices.Out()> ByRef Message As Object, ByVal sCommandText As String, ByVal iTimeOut As Integer, ByVal CompressData() As Byte, ByVal bCompress As Boolean) As Integer

    ' iMLDataType travels as the enum member's name; the stand-in does not use it, so it takes the text.
    <OperationContract(Action:="http://tempuri.org/IService1/InsertUpdateDelete", ReplyAction:="http://tempuri.org/IService1/InsertUpdateDeleteResponse")>
    Function InsertUpdateDelete(ByRef xElement As XElement, <Runtime.InteropServices.Out()> ByRef output1 As Object, <Runtime.InteropServices.Out()> ByRef Message As Object, ByVal UserID As Integer, ByVal _ApplicayionType As Integer, ByVal _AllowEntryInDemo As Boolean, ByVal _Userrights_Add As Integer, ByVal _Userrights_Modify As Integer,
                                ByVal _Userrights_Delete As Integer, ByVal _DigitAfterDecimalRateAndAmount As Integer, ByVal bExportData As Boolean, ByVal iMLDataType As String, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer,
                                ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByVal bFromOutside As Boolean, ByVal bSecurutyCheck As Boolean, ByVal bValidateXML As Boolean, ByVal iTimeOut As Integer, ByVal iCheckNoOfTime As Integer,
                                ByVal IncomingVersion As String, ByVal IncomingHash As String, ByVal RemoteInsert As Boolean, ByVal CheckForDuplication As Boolean, ByVal bSeedData As Boolean, ByVal CompressData As Byte(), ByVal bCompress As Boolean, ByVal iPriority As Integer, ByVal strConnectionString As String) As Boolean

End Interface
