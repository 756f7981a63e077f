' Data holders shaped for deserializing a payment service's JSON reply: JioMoneyAPIReturnJSON
' carries the top-level status, message and token, plus an array of JioMoneyAPIResultJSON entries.
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Public Class JioMoneyAPIReturnJSON
    Public Property StatusCode As String
    Public Property StatusMessage As String
    Public Property newToken As String
    ''' <summary>
    ''' Every field in the entries is a String, so numeric and date values arrive as text that
    ''' callers must parse.
    ''' </summary>
    Public Property result As JioMoneyAPIResultJSON()
End Class

Public Class JioMoneyAPIResultJSON
    Public Property responseCode() As String
    Public Property dealerId() As String
    Public Property cardHolderName() As String
    Public Property invoiceNumber() As String
    Public Property dealerSubId() As String
    Public Property MID() As String
    Public Property pinEncryptKey() As String
    Public Property txnId() As String
    Public Property transactionDateTime() As String
    Public Property message() As String
    Public Property rrefNo() As String
    Public Property printData() As String
    Public Property AuthCode() As String
    Public Property signatureRequired() As String
    Public Property originatedTransactionId() As String
    Public Property pinBlock() As String
End Class
