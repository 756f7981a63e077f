Partial Public Class Printing
    ''' <summary>
    ''' Builds the batch whose result sets ShowPreview binds for the report named by strTag: one
    ''' SELECT per result set, in the order of ShowPreview's hshTable for the tag, then the row that
    ''' ShowPreview names "Session Detail". Built for the POS invoice (tag 10); tag 37 runs
    ''' sp_TouchPOSBillPrint in ShowPreview itself, and other tags have no query here.
    ''' </summary>
    Private Function GetPreviewQuery(ByVal strTag As String, ByVal strConstring As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, _
                                     ByVal MainTimeDisplayFormat As String, ByVal WindowsPrintOption As String, ByVal VoucherOption As String, _
                                     ByVal DigitAfterDecimalRateANDAmount As Integer, ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalPercent As Integer, _
                                     ByVal DigitAfterDecimalTax As Integer, ByVal DateRptFrom As String, ByVal DateRFrom As String, ByVal DateRptTo As String, _
                                     ByVal MLCurrentLocation As Integer, ByVal MLReportLocation As String, ByVal dblSerialNumber As Double, ByVal strHeader As String, _
                                     ByVal strCouponString As String, ByVal iBilledTo As Integer, ByVal strSessionID As String) As String
        If CInt(strTag) <> 10 Then Throw New NotSupportedException("No preview query for report " & strTag)
        Dim s As String = dblSerialNumber.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim sets As String() = {
            "SELECT H.SerialNumber, H.VoucherID, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.CustomerID, H.TableName, H.QtyTotal, H.TaxTotal, H.SubTotal, " &
                "H.RoundOffAmt, H.BillAmount, H.IsPrinted AS ReprintOPT, U.UserName, D.SrlNo, D.ProductID, ISNULL(D.ProductChildID, '') AS ProductChildID, " &
                "P.ProductName, P.PrintName, D.Quantity, D.SaleRate, D.DiscountFinal, D.TaxRate, D.TaxAmount, D.FinalSaleAmount, D.Remarks " &
                "FROM SaleHeader AS H INNER JOIN SaleDetail AS D ON D.SerialNumber = H.SerialNumber LEFT JOIN ProductMaster AS P ON P.ProductID = D.ProductID " &
                "LEFT JOIN UserMaster AS U ON U.UserID = H.UserID WHERE H.SerialNumber = " & s & " ORDER BY D.SrlNo",
            "SELECT L.* FROM LocationDetail AS L INNER JOIN SaleHeader AS H ON H.LocationID = L.LocationID WHERE H.SerialNumber = " & s,
            "SELECT D.SerialNumber, T.TaxName, D.TaxRate, SUM(D.FinalSaleAmount) AS TaxableAmount, SUM(D.TaxAmount) AS TaxAmount FROM SaleDetail AS D " &
                "LEFT JOIN TaxMaster AS T ON T.TaxID = D.TaxID WHERE D.SerialNumber = " & s & " GROUP BY D.SerialNumber, T.TaxName, D.TaxRate",
            "SELECT C.* FROM ProductChildDetail AS C WHERE C.ProductChildID IN (SELECT ProductChildID FROM SaleDetail WHERE SerialNumber = " & s & ")",
            "SELECT SerialNumber, COUNT(DISTINCT ProductChildID) AS Containers, SUM(Quantity) AS Quantity FROM SaleDetail WHERE SerialNumber = " & s & " GROUP BY SerialNumber",
            "SELECT CD.SerialNumber, CM.ChargesName, CD.Rate, CD.ChargesAmount FROM ChargesDetail AS CD INNER JOIN ChargesMaster AS CM ON CM.ChargesID = CD.ChargesID " &
                "INNER JOIN SaleHeader AS H ON H.SerialNumber = CD.SerialNumber AND H.VoucherID = CD.VoucherID WHERE H.SerialNumber = " & s & " ORDER BY CD.ChargesSerialNumber",
            "SELECT P.SerialNumber, P.CardSerial, M.MOPName, P.Amount FROM SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID " &
                "WHERE P.SerialNumber = " & s & " AND P.CardSerial <> 0",
            "SELECT P.SerialNumber, M.MOPName, P.Amount, P.TenderAmount, P.ReturnAmount FROM SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID " &
                "WHERE P.SerialNumber = " & s,
            "SELECT P.* FROM ProductDetail AS P WHERE P.ProductID IN (SELECT ProductID FROM SaleDetail WHERE SerialNumber = " & s & ")",
            "SELECT C.* FROM CustomerDetail AS C INNER JOIN SaleHeader AS H ON H.CustomerID = C.CustomerID WHERE H.SerialNumber = " & s,
            "SELECT SerialNumber, Packages FROM SaleHeader WHERE SerialNumber = " & s,
            "SELECT D.SerialNumber, ISNULL(D.ProductChildID, '') AS ProductChildID, SP.SalesPersonName, SP.SalesPersonInitial FROM SaleDetail AS D " &
                "INNER JOIN SalesPersonMaster AS SP ON SP.SalesPersonID = D.SalesPersonID WHERE D.SerialNumber = " & s,
            "SELECT SerialNumber, -SUM(FinalSaleAmount) AS Amount FROM SaleDetail WHERE SerialNumber = " & s & " AND Quantity < 0 GROUP BY SerialNumber",
            "SELECT '" & Replace(strSessionID, "'", "''") & "' AS SessionID, '" & Replace(StationName, "'", "''") & "' AS StationName, '" &
                Replace(MainDateDisplayFormat, "'", "''") & "' AS DateFormat, '" & Replace(MainTimeDisplayFormat, "'", "''") & "' AS TimeFormat"}
        ' In order: header (one row per bill line; ProductChildID never null, as the "Data With
        ' Container" table reads it with CStr), company, tax, container detail and summary, charges,
        ' gift vouchers (prepaid card payments), payments, product and customer fields, packages,
        ' employees (sales person per line), credit note (returned lines), session.
        Return String.Join("; ", sets)
    End Function
End Class
