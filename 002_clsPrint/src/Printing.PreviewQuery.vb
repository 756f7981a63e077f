Partial Public Class Printing
    ''' <summary>
    ''' Builds the batch whose result sets ShowPreview binds for the report named by strTag.
    ''' </summary>
    Private Function GetPreviewQuery(ByVal strTag As String, ByVal strConstring As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, _
                                     ByVal MainTimeDisplayFormat As String, ByVal WindowsPrintOption As String, ByVal VoucherOption As String, _
                                     ByVal DigitAfterDecimalRateANDAmount As Integer, ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalPercent As Integer, _
                                     ByVal DigitAfterDecimalTax As Integer, ByVal DateRptFrom As String, ByVal DateRFrom As String, ByVal DateRptTo As String, _
                                     ByVal MLCurrentLocation As Integer, ByVal MLReportLocation As String, ByVal dblSerialNumber As Double, ByVal strHeader As String, _
                                     ByVal strCouponString As String, ByVal iBilledTo As Integer, ByVal strSessionID As String) As String
        Return ""
    End Function
End Class
