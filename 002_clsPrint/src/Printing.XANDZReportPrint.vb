Imports SyveRio.DataAccess

Partial Public Class Printing

    ''' <summary>
    ''' Builds the X or Z cash report for the batches in strBatch and prints it through
    ''' MakePrintingFile. It returns early without output when the first result set is empty or the
    ''' station's printer is "[none]". One SQL batch of fifteen statements is run. Each statement
    ''' that filters splices strWhere in as a raw condition, so strWhere must be valid against every
    ''' table aliased H: sale, return, order, prepaid, cash drawer, transaction and, after a column
    ''' rename, batch headers. ReportType "x" and "z" choose the title, "r" prints a reprinted Z
    ''' title, and Status is printed as the batch status.
    ''' </summary>
    Public Sub XANDZReportPrint(ByVal strconstring As String, ByVal strWhere As String,
                                ByVal StationName As String, _
                                ByVal MainDateDisplayFormat As String,
                                ByVal MainTimeDisplayFormat As String,
                                ByVal DigitAfterDecimalQty As Integer,
                                ByVal DigitAfterDecimalRateANDAmount As Integer,
                                ByVal iTransactionID As Integer,
                                ByVal ReportType As String, ByVal VoucherDate As String,
                                ByVal iLocationId As Integer, ByVal iStaionID As Integer, ByVal strBatch As String, ByVal iUserId As Integer,
                                ByVal strMOPQuery As String, bDepartmentAnalysis As Boolean, bHourlySales As Boolean, bPrintDetail As Boolean, bRemoveLineWithZero As Boolean, _
                                Optional ByVal Status As String = "Close", Optional ByVal iCreateLocationID As Integer = 1, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "", _
                                     Optional bPrintCOGS As Boolean = True)
        ' The empty DataSet is replaced by the one ExecuteDataSet returns. Tables are read by
        ' position afterwards, so the order in which statements are appended to strSql fixes every
        ' table index used below.
        Dim dsPrintDetail As DataSet = New DataSet

        ' Percentage base for the department section: SaleAmount minus ReturnAmount summed over
        ' all departments.
        Dim dDeptAnalysisTotalAmount As Double
        ' These sum the Closing and Opening of every Table 0 row, including rows whose lines are
        ' hidden when zero lines are removed.
        Dim dClosing_Cash, dOpeningTotal As Double
        Dim dOrder As Double
        ' Sales, returns and orders are summed net of their tax columns from Table 1, while
        ' dTaxTotal comes from the tax breakdown in Table 3.
        Dim dSalesTotal, dReturnTotal, dTaxTotal As Double
        Dim dCustomerCount As Double
        Dim dNoOfSale As Double
        ' Despite the prefix these are Doubles. Charge rows of ChargesType 133 add to iDiscToBills
        ' and rows of ChargesType 134 add to iDiscToItems; other charge types feed neither.
        Dim iDiscToBills As Double
        Dim iDiscToItems As Double
        Dim iRow As Integer
        Dim i As Integer
        ' Running sum of each mode's over/short figure after voucher receipts and payments are
        ' taken out of it.
        Dim dOverShort As Double
        ' dOvertender and dChange are read only from the first row of Table 0, not summed over all
        ' modes.
        Dim dOvertender, dChange As Double
        ' Prepaid rows of TransactionType 266 go to dRefund and every other type goes to
        ' dReceiptPrepaid.
        Dim dReceiptPrepaid, dRefund As Double
        ' Sums over all modes of the Receipt, Payment, ReceiptBank and PaymentBank columns of
        ' Table 9. They feed the Receipt, Payment and bank lines and the Total Tendered figure.
        Dim dNewReceipt, dNewPayment, dNewReceiptByBank, dNewPaymentByBank As Double

        Dim strDateFormat As String
        Dim strQTYFormat As String
        ' Reused for two running totals. It first accumulates the inflow side ending in the first
        ' Total line, then is reset to zero and accumulates the outflow side ending in the last
        ' Total line.
        Dim dTotalCount As Double

        ' The report body is built in four strings joined in a fixed order at the end:
        ' strMainDetail holds header facts, strRRR the two totals blocks, strOtherReturn tendered,
        ' charge, cost and count lines, and strDetail the per-mode, tax, department and hourly
        ' breakdowns.
        Dim strRRR As String = ""
        Dim strOtherReturn As String = ""
        Dim strMainDetail As String = ""
        Dim strDetail As String = ""
        Dim strSql As String
        ' Every accumulator starts at zero because each is only ever added to or subtracted from
        ' below.
        dOpeningTotal = 0
        dClosing_Cash = 0
        dSalesTotal = 0
        dTaxTotal = 0
        dOverShort = 0
        dOvertender = 0
        dChange = 0
        dCustomerCount = 0
        dNoOfSale = 0
        iDiscToItems = 0
        iDiscToBills = 0
        dTotalCount = 0
        dReturnTotal = 0
        dReceiptPrepaid = 0
        dRefund = 0
        dOrder = 0
        dNewReceipt = 0
        dNewPayment = 0
        dNewReceiptByBank = 0
        dNewPaymentByBank = 0
        strDateFormat = GetDataFormat(DigitAfterDecimalQty)
        ' strQTYFormat is built from the rate-and-amount digit count and is the format applied to
        ' every money figure in the report.
        strQTYFormat = GetDataFormat(DigitAfterDecimalRateANDAmount)
        Dim str_Report As String
        str_Report = ""
        Dim strModeOfPayment As String = ""
        Dim strIN As String
        ' With no MOP list the filter is empty and every mode is listed. Otherwise the filter
        ' keeps mode 1 plus the ids in strMOPQuery, which is inserted as-is after "'1'," and so
        ' has to be a comma-separated id list.
        strIN = IIf(strMOPQuery = "", "", " where M.MopId in ('1'," & strMOPQuery & ")")

        ' Derived table X gives, per mode of payment, sums of count, tender, net amount, change,
        ' customers and sales across four sources combined with UNION ALL. Completed sales (Status
        ' 2) add positively. Returns negate tender, amount and change but add their counts
        ' positively and contribute no sales. Orders add money only. Prepaid rows add Amount
        ' unsigned, while Tender is negated for TransactionType 266. The outer query groups again
        ' so each mode ends with one row.
        str_Report = "(Select Y.MOPName,Y.MOPID," & _
                    "sum(MOPCount) as MOPCount," & _
                      "Sum(Y.Tender) as Tender," & _
                      "Sum(Y.Amount) as Amount," & _
                       "Sum(Y.TotalChange) as TotalChange," & _
                       "Sum(Y.CustomerCount) as CustomerCount," & _
                       "Sum(Y.NoOfSale) as NoOfSale" & _
                       " from (Select M.MOPName,M.MopId,Count(MOPName) as MOPCount," & _
                       "Sum(P.TenderAmount) as Tender," & _
                      "(Sum(P.Amount)-Sum(P. ReturnAmount))  as Amount," & _
                       "Sum(P.ReturnAmount) as TotalChange , Sum(H.NoOfPax)as CustomerCount," & _
                       "Count(H.SerialNumber) as NoOfSale from SaleHeader as H inner join SalePayment P on " & _
                       "H.SerialNumber=P.SerialNumber inner join ModeOfPayment M on P.MOPId=M.MOPId where H.Status = 2 AND " & strWhere & " Group by M.MOPName,M.MopID " & _
                       "UNION ALL Select M.MOPName,M.MopId,Count(MOPName) as MOPCount," & _
                        "-1* Sum(P.TenderAmount) as Tender," & _
                      "-1 * (Sum(P.Amount)-Sum(P.ReturnAmount))  as Amount," & _
                       "-1 * Sum(P.ReturnAmount) as TotalChange , " & _
                       "Sum(H.NoOfPax)as CustomerCount,0 as NoOfSale from SaleReturnHeader as H inner join SaleReturnPayment P on H.SerialNumber=P." & _
                       " SerialNumber inner join ModeOfPayment M on P.MOPId=M.MOPId where  " & strWhere & " Group by M.MOPName,M.MopID " & _
                       "UNION ALL Select M.MOPName,M.MopId,Count(MOPName) as  MOPCount," & _
                       "Sum(P.TenderAmount) as Tender," & _
                      "(Sum(P.Amount)-Sum(P.ReturnAmount))  as Amount," & _
                       " Sum(P.ReturnAmount) as TotalChange , " & _
                       "0 as CustomerCount,0 as NoOfSale from SaleOrderHeader as H inner join " & _
                       "SaleOrderPayment P on H.SerialNumber=P. " & _
                       "SerialNumber inner join ModeOfPayment M on P.MOPId=M.MOPId where  " & strWhere & " Group by M.MOPName,M.MopID " & _
                        "UNION ALL Select M.MOPName,M.MopId,Count(MOPName)  as MOPCount," & _
                       "Sum( CASE WHEN H.TransactionType<>266 THEN H.Amount ELSE -1* H.Amount END) as Tender," & _
                      "Sum(H.Amount)  as Amount,0 as TotalChange , " & _
                       "0 as CustomerCount, " & _
                       " 0 as NoOfSale from PrepaidTransaction H join ModeOfPayment M on H.MOPId=M.MOPId where " & strWhere & " Group by M.MOPName,M.MopID) as  Y Group by Y.MOPName,Y.MopID) as X "

        ' Shared select list for both halves of the Table 0 union; it ends in "from " so each half
        ' appends its own joins. Mode 1 reports Tender as tendered cash, other modes report their
        ' net Amount. ActualClosing is Closing minus Opening minus Amount: Opening 100, Amount 500
        ' and Closing 590 give -10, with Status "(short)" since 600 exceeds 590. The printed
        ' status is recomputed later with voucher movements included.
        strModeOfPayment = "Select M.MOPID, M.MOPName,isNull(X.MOPCount,0) as MOPCount,IsNull(C.Opening,0) as Opening," & _
                    "CASE WHEN M.MOPID=1 " & _
                    "THEN isNull(X.Tender,0) " & _
                    "ELSE IsNull(X.Amount,0) " & _
                    "END  as Tender," & _
                    "IsNull(X.Amount,0) as Amount, " & _
                       "isNull(TotalChange,0) as TotalChange," & _
                       "IsNull(C.Closing,0) as Closing," & _
                       "( IsNull(C.closing,0)-IsNull(C.Opening,0)-IsNull(X. Amount,0))as ActualClosing, " & _
                       "(CASE WHEN (IsNull(C.Opening,0)+IsNull(X.Amount,0))<IsNull(C.closing,0) THEN '(over)' " & _
                       "WHEN (IsNull(C.Opening,0)+IsNull(X.Amount,0))> IsNull(C.closing,0) THEN '(short)' " & _
                       "ELSE '(even)' END) as Status, " & _
                       "IsNull(CustomerCount,0) as CustomerCount,isNull(NoOfSale,0) as NoOfSale " & _
                       "from "

        Dim str1 As String = ""

        ' First half lists every mode that passes the strIN filter, even with no activity. Each is
        ' joined to its sales totals and to the cash drawer opening and closing sums for the same
        ' strWhere.
        str1 = strModeOfPayment & " (ModeOfPayment M Left Join " & str_Report & " on M.MopId=X.MopId)" & _
                         " left Join " & _
                        "(Select MOpId,SUM(Opening) AS Opening,SUM(Closing) AS Closing" & _
                        " from CashDrawerBalancing as H where  " & strWhere & " Group by MopID) as C on M.MopID=C.MopID " & strIN & " "


        ' Second half adds modes that had activity (inner join to X) but fall outside the strIN
        ' list, found through the anti-join on M1. When strIN is empty, M1 is the whole
        ' ModeOfPayment table, so every mode matches and this half returns nothing, and no mode
        ' appears twice.
        str1 = str1 + " UNION ALL " + strModeOfPayment + " (ModeOfPayment M INNER Join " & str_Report & " on M.MopId=X.MopId)" & _
                         " left Join " & _
                        "(Select MOpId,SUM(Opening) AS Opening,SUM(Closing) AS Closing" & _
                        " from CashDrawerBalancing as H where  " & strWhere & " Group by MopID) as C on M.MopID=C.MopID LEFt JOIN (SELECT * FROM ModeOfPayment " & strIN.Replace("M.", "") & ") AS M1 ON M1.MOPID = M.MOPID WHERE M1.MOPID IS NULL "

        ' Table 0 is ordered by MopID. Later code takes tender, change and sale counts only from
        ' the first row, so those figures belong to the mode with the lowest id in the result.
        str1 = "Select MOPID, MOPName, MOPCount, Opening, Tender, Amount, TotalChange, Closing, ActualClosing, Status, CustomerCount, NoOfSale from (" + str1 + ") As Z Order By MopID; "

        ' Table 1 lists every department with its sale and return line amounts and tax. All order
        ' payments (tender minus returned amount) are attached to DepartmentID 1 with zero tax, so
        ' if no department has that id the order total reads as zero. Table 2 buckets completed
        ' sales and returns by hour of VoucherDate, using DateTimeOut's hour when VoucherDate's
        ' hour is 0. A one-digit hour such as "9:00" (length 4) is padded to "09:00" to match the
        ' keys built in the hourly loop.
        strSql = str1 & _
                        "Select DM.DepartMentName,isNull(X.Amount,0) as SaleAmount,isNull(X.SaleTaxAmount,0) as SaleTaxAmount,isNull(Y.Amount,0) as ReturnAmount, isNull(Y.ReturnTaxAmount,0) as ReturnTaxAmount, isNull(Z.Amount,0) as OrderAmount,isNull(Z.OrderTaxAmount,0) as OrderTaxAmount " & _
                        "from DepartmentMaster Dm Left Join " & _
                        "(Select DM.DepartmentID, (sum(D.FinalSaleAmount)) as Amount,(sum(D.TaxAmount)) as SaleTaxAmount from SaleHeader H Inner Join " & _
                        "SaleDetail D on H.SerialNumber=D.SerialNumber inner Join ProductMaster PD " & _
                        "on D.ProductId=PD.ProductID inner Join DepartmentMaster DM on PD.DepartmentID=Dm.DepartmentID where H.Status = 2 AND " & strWhere & " Group by DM.DepartmentID)X on DM.DepartmentID=X.DepartmentID " & _
                        "Left Join (Select DM.DepartmentID,(sum(D.FinalSaleAmount)) as Amount,(sum(D.TaxAmount)) as ReturnTaxAmount from SaleReturnHeader H " & _
                        "Inner Join SaleReturnDetail D on H.SerialNumber=D.SerialNumber inner Join ProductMaster PD on D.ProductId=PD.ProductID inner Join " & _
                        "DepartmentMaster DM on PD.DepartmentID=Dm.DepartmentID where  " & strWhere & " Group by DM.DepartmentID) Y on DM.DepartmentID=Y.DepartmentID  " & _
                        "Left Join (Select 1 AS DepartmentID, SUM(D.TenderAmount - D.ReturnAmount) as Amount, 0 as OrderTaxAmount from SaleOrderHeader H " & _
                        "Inner Join SaleOrderPayment D on H.SerialNumber = D.SerialNumber where  " & strWhere & ") Z on DM.DepartmentID=Z.DepartmentID ;" & _
                        "Select (CASE WHEN len(X.Hour)=4 then '0'+ X.Hour ELSE X.HOUR END) as [Hour],sum(X.Amount) as Amount,sum(X.NoOFSale) as NoofSale,sum(X.RO) as RO " & _
                        " from (SELECT LTRIM(RTRIM(CONVERT(Char, (CASE WHEN DatePart(hh, VoucherDate) = 0 THEN DatePart(hh, DateTimeOut) ELSE DatePart(hh, VoucherDate) END)))) + ':00' AS Hour, " & _
                        "SUM(BillAmount) AS Amount, Count(SerialNumber) AS NoOfSale,sum(RoundOffAmt) as RO " & _
                        "FROM SaleHeader AS H WHERE H.Status = 2 AND " & strWhere & " GROUP BY LTRIM(RTRIM(CONVERT(Char, (CASE WHEN DatePart(hh, VoucherDate) = 0 THEN DatePart(hh, DateTimeOut) ELSE DatePart(hh, VoucherDate) END)))) + ':00'" & _
                        "UNION ALL " & _
                        "SELECT LTRIM(RTRIM(CONVERT(Char, (CASE WHEN DatePart(hh, VoucherDate) = 0 THEN DatePart(hh, DateTimeOut) ELSE DatePart(hh, VoucherDate) END)))) + ':00' AS Hour, " & _
                        "-1* SUM(BillAmount) AS Amount, Count(SerialNumber) AS NoOfSale,-1* sum(RoundOffAmt) as RO " & _
                        "FROM SaleReturnHeader AS H WHERE  " & strWhere & " GROUP BY LTRIM(RTRIM(CONVERT(Char, (CASE WHEN DatePart(hh, VoucherDate) = 0 THEN DatePart(hh, DateTimeOut) ELSE DatePart(hh, VoucherDate) END)))) + ':00' ) as X Group by x.Hour ; "


        ' Table 3 unfolds the four tax slots of each sale and return line into rows, negating tax
        ' amounts from returns. It groups by tax account, IncludeInRate and CalcMethod, so one
        ' account can appear on more than one row, and TaxRate is the lowest rate in the group.
        ' Table 4 sums charges by name and type, with returns negated, ordered by ChargesType.
        strSql = strSql & _
            "Select X.TaxID,T.AccountName, sum(TaxAmount) as TaxAmount, IncludeInRate, CalcMethod, MIN(ISNULL(TaxRate, 0)) AS TaxRate, SUM(AValue) As AValue from AccountMaster T Inner Join " & _
            "(Select TaxID1 as TaxID,TaxAmount1 as TaxAmount, IncludeInRate, TC.CalcMethod, TC.UserInputValue AS TaxRate, TaxableValue1 AS AValue  from SaleDetail D Inner Join SaleHeader H " & _
            "on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID1" & _
            " Where H.Status = 2 AND " & strWhere & " UNION All Select TaxID2 as TaxID,TaxAmount2 as TaxAmount, IncludeInRate, TC.CalcMethod, TC.UserInputValue AS TaxRate, TaxableValue2 AS AValue " & _
            "from SaleDetail D Inner Join SaleHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID2" & _
            " Where H.Status = 2 AND " & strWhere & " UNION All Select TaxID3 as TaxID,TaxAmount3 as TaxAmount, IncludeInRate, TC.CalcMethod, TC.UserInputValue AS TaxRate, TaxableValue3 AS AValue  " & _
            "from SaleDetail D Inner Join SaleHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID3" & _
            " Where H.Status = 2 AND " & strWhere & " UNION All Select TaxID4 as TaxID,TaxAmount4 as TaxAmount, IncludeInRate, TC.CalcMethod, TC.UserInputValue AS TaxRate, TaxableValue4 AS AValue  " & _
            "from SaleDetail D Inner Join SaleHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID4" & _
            " Where H.Status = 2 AND " & strWhere & " UNION ALL Select TaxID1 as TaxID,-1 * TaxAmount1 as TaxAmount, IncludeInRate, TC.CalcMethod, " & _
            "TC.UserInputValue AS TaxRate, TaxableValue1 AS AValue  from SaleReturnDetail D Inner Join " & _
            "SaleReturnHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID1" & _
            " Where " & strWhere & " UNION All Select TaxID2 as TaxID,-1 * TaxAmount2 as TaxAmount, IncludeInRate, TC.CalcMethod, " & _
            "TC.UserInputValue AS TaxRate, TaxableValue2 AS AValue  from SaleReturnDetail D Inner Join " & _
            "SaleReturnHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID2" & _
            " Where " & strWhere & " UNION All Select TaxID3 as TaxID,-1 * TaxAmount3 as TaxAmount, IncludeInRate, TC.CalcMethod, " & _
            "TC.UserInputValue AS TaxRate, TaxableValue3 AS AValue  from SaleReturnDetail D Inner Join " & _
            "SaleReturnHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID3" & _
            " Where " & strWhere & " UNION All Select TaxID4 as TaxID,-1 * TaxAmount4 as TaxAmount, IncludeInRate, TC.CalcMethod, " & _
            "TC.UserInputValue AS TaxRate, TaxableValue4 AS AValue  from SaleReturnDetail D Inner Join " & _
            "SaleReturnHeader H on D.SerialNumber=H.SerialNumber  " & _
            "LEFT JOIN TaxChild AS TC ON TC.TaxID = D.TaxID AND TC.AccountID = D.TaxID4" & _
            " Where " & strWhere & ") X on X.taxId=T.AccountID Group By X.TaxID,T.AccountName, X.IncludeInRate, X.CalcMethod; " & _
            "Select X.ChargesName,sum(X.Amount) as Amount,X.ChargesType From (Select M.ChargesName,sum(C.ChargesAmount) as Amount,C.ChargesType from ChargesMaster M Inner Join ChargesDetail C on M.ChargesID=C.ChargesID Inner Join " & _
            "SaleHeader H on H.SerialNumber=C.SerialNumber AND H.VoucherID=C.VoucherId Where H.Status = 2 AND " & strWhere & " Group By M.ChargesName,C.ChargesType " & _
            "UNION ALL Select M.ChargesName,-1 * sum(C.ChargesAmount) as Amount,C.ChargesType from ChargesMaster M Inner Join ChargesDetail C on M.ChargesID=C.ChargesID Inner Join " & _
            "SaleReturnHeader H on H.SerialNumber=C.SerialNumber AND H.VoucherID=C.VoucherId Where  " & strWhere & " Group By M.ChargesName,C.ChargesType ) as X Group By X.ChargesName,X.ChargesType  order by X.ChargesType ;"

        ' Table 5 holds the earliest start and latest end of the chosen batches at
        ' iCreateLocationID. strBatch goes straight inside IN ( ), so it has to be a non-empty
        ' list of batch ids. As an aggregate without GROUP BY it always yields one row, with nulls
        ' when nothing matches.
        strSql = strSql & _
            "Select Min(StartDateTime) as StartDate,Max(EndDateTime) as EndDate " & _
            "From Batchmaster where LocationID = " & iCreateLocationID & " AND BatchID in (" & strBatch & ") "

        ' Table 6 counts completed sales that have no line with CancellationReasonID 0, meaning
        ' every line is cancelled or the sale has no lines at all.
        strSql = strSql & "select count(H.SerialNumber) as Void from SaleHeader AS H LEFT JOIN (SELECT SerialNumber, Count(SrlNo) AS Number FROM SaleDetail WHERE CancellationReasonID = 0 GROUP BY SerialNumber) AS D ON H.SerialNumber = D.SerialNumber WHERE H.Status = 2 AND D.SerialNumber IS NULL AND (" & strWhere & ");"
        ' Table 7 is the cost of goods. Non-cancelled sale quantities minus return quantities are
        ' grouped by day, location, warehouse and product child. Return lines whose reason has
        ' ReduceInventory = 0 are dropped, as are groups netting to 0. Each group's MAX unit cost
        ' times net quantity is summed. GenerateProduction = 1 products use recipe cost, others
        ' the child's PurchaseCost, else StandardCostPrice. A recipe line costs PurchaseCost ×
        ' (RecipeQuantity / Factor) / Quantity, or 1 when Factor or Quantity is 0, plus OverHead
        ' percent: 10 × (2 / 1) / 4 = 5, and with 10% overhead 5.5.
        strSql = strSql & _
            "SELECT isNull(SUM(PurchaseCost * Quantity),0) as Cost " & _
            "FROM (SELECT MAX(ISNULL((CASE WHEN PM.GenerateProduction = 1 THEN PR.Cost ELSE PC.PurchaseCost END), ISNULL(PC.PurchaseCost, PM.StandardCostPrice))) AS PurchaseCost, SUM(X.Quantity) AS Quantity " & _
            "FROM ((SELECT DATEADD(d, 0, DATEDIFF(d, 0, H.VoucherDate)) AS VoucherDate, H.LocationID, D.ProductID, D.ChildID, D.LocationCode, D.WarehouseID, D.ProductChildID, D.SaleRate, D.Quantity " & _
            "FROM SaleHeader AS H INNER JOIN (" & _
            "SaleDetail AS D LEFT JOIN CancellationReason AS C ON D.CancellationReasonID = C.CancellationReasonID) ON H.SerialNumber = D.SerialNumber " & _
            "WHERE ISNULL(C.CancellationReasonID, 0) = 0 AND H.Status = 2 AND " & strWhere & " UNION ALL " & _
            "SELECT DATEADD(d, 0, DATEDIFF(d, 0, H.VoucherDate)) AS VoucherDate, H.LocationID, D.ProductID, D.ChildID, D.LocationCode, D.WarehouseID, " & _
            "D.ProductChildID, D.SaleRate, D.Quantity * -1 AS Quantity FROM SaleReturnHeader AS H INNER JOIN (SaleReturnDetail AS D LEFT JOIN (SELECT * FROM CancellationReasonMaster WHERE ReduceInventory = 0) AS C " & _
            "ON D.CancellationReasonID = C.CancellationReasonID) ON H.SerialNumber = D.SerialNumber WHERE ISNULL(C.CancellationReasonID, 0) = 0 AND " & strWhere & ") AS X " & _
            "LEFT JOIN ProductChildMaster AS PC ON  PC.ProductChildID = X.ProductChildID) " & _
            "INNER JOIN (ProductMaster AS PM LEFT JOIN (SELECT R.ProductID, SUM(CASE WHEN R.Factor = 0 OR R.Quantity = 0 THEN 1 ELSE (L.PurchaseCost * (R.RecipeQuantity / R.Factor)) / R.Quantity END)  + " & _
            "SUM((CASE WHEN R.Factor = 0 OR R.Quantity = 0 THEN 1 ELSE (L.PurchaseCost * (R.RecipeQuantity / R.Factor)) / R.Quantity END) * R.OverHead / 100) AS Cost " & _
            "FROM ProductRecipeMaster AS R LEFT JOIN LastRate AS L ON L.ProductID = R.RecipeProductID GROUP BY R.ProductID) AS PR ON PR.ProductID = PM.ProductID) " & _
            "ON X.ProductID = PM.ProductID GROUP BY X.VoucherDate, X.LocationID, X.WarehouseID, X.ProductChildID " & _
            "HAVING SUM(Quantity) <> 0) AS Z;"

        ' Table 8 totals cash drawer opening and closing for strWhere. It always has one row, and
        ' a Closing of 0 is what blanks the End Date and End Time lines.
        strSql = strSql & "Select isNull(Sum(H.Opening),0) as Opening,isNull(sum(H.Closing),0) as Closing,Min(VoucherDate) as OpeningDate,Max(ClosingDate) as ClosingDate " & _
                  "from CashDrawerBalancing as H where " & strWhere & ";"

        ' Table 9 holds debit and credit amounts posted to the accounts of modes with MOPTypeID 1,
        ' excluding voucher types 12, 13, 14 and 27. Voucher type 1 fills ReceiptBank and
        ' PaymentBank, and every other type fills Receipt and Payment. Modes sharing an account
        ' collapse to their lowest MOPID, so each account's movements are attributed to one mode
        ' and not counted twice.
        strSql = strSql & _
            "SELECT M.MOPID, SUM(CASE WHEN V.VoucherTypeID = 1 THEN 0 ELSE D.DebitAmount END) AS Receipt, SUM(CASE WHEN V.VoucherTypeID = 1 THEN 0 ELSE D.CreditAmount END) AS Payment, " & _
            "SUM(CASE WHEN V.VoucherTypeID <> 1 THEN 0 ELSE D.DebitAmount END) AS ReceiptBank, SUM(CASE WHEN V.VoucherTypeID <> 1 THEN 0 ELSE D.CreditAmount END) AS PaymentBank " & _
            "FROM (SELECT MIN(MOPID) AS MOPID, AccountID FROM ModeOfPayment WHERE MOPTypeID = 1 GROUP BY AccountID)  AS M " & _
            "INNER JOIN TransactionChild AS D ON  M.AccountID = D.AccountID INNER JOIN TransactionMaster AS H ON H.SerialNumber = D.SerialNumber INNER JOIN " & _
            "VoucherMaster AS V ON H.VoucherID = V.VoucherID WHERE (" & strWhere & ") AND " & _
            "V.VoucherTypeID <> 12 AND V.VoucherTypeID <> 13  AND V.VoucherTypeID <> 14 AND V.VoucherTypeID <> 27 GROUP BY  M.MOPID ;"

        ' Table 10 holds prepaid amounts per TransactionType, split later into fill/refill and
        ' refund totals.
        strSql = strSql & "Select H.TransactionType,Sum(H.Amount)  as Amount from PrepaidTransaction H join ModeOfPayment M on H.MOPId=M.MOPId where " & strWhere & " Group by H.TransactionType ;"

        ' Table 11 lists the batches. BatchMaster keys location on LocationID, so the text
        ' "CreateLocationId" in strWhere is swapped for H.LocationID. String.Replace is
        ' case-sensitive, so the swap happens only when strWhere uses that exact casing.
        strSql = strSql & "Select H.BatchID,H.LocationID,L.LocationCode,H.StartDateTime,H.EndDateTime From BatchMaster H Inner Join LocationMaster L On H.LocationID=L.LocationID WHERE (" & strWhere.Replace("CreateLocationId", "H.LocationID") & "); "

        ' Table 12 holds the distinct station names found in any of the five activity sources for
        ' strWhere, printed as the register list.
        strSql = strSql & "Select distinct StationName from (Select S.StationName from StationMaster S INNER Join SaleHeader H on " & _
                "S.StationID=H.StationID where H.Status = 2 AND (" & strWhere & ") Union ALL Select S.StationName from StationMaster S INNER Join " & _
                "CashDrawerBalancing H on S.StationID=H.StationID where (" & strWhere & ") Union ALL Select S.StationName from StationMaster S INNER Join " & _
                "SaleReturnHeader H on S.StationID=H.StationID where (" & strWhere & ") UNION ALL Select S.StationName from StationMaster S INNER Join " & _
                "PrepaidTransaction  H on S.StationID=H.StationID where (" & strWhere & ") UNION ALL SELECT S.StationName FROM StationMaster AS S INNER JOIN TransactionMaster AS H ON H.StationID = S.StationID INNER JOIN VoucherMaster AS V ON H.VoucherID = V.VoucherID WHERE (" & strWhere & ") AND " & _
                "V.VoucherTypeID <> 12 AND V.VoucherTypeID <> 13 AND V.VoucherTypeID <> 14 AND V.VoucherTypeID <> 27) as X;"

        ' Table 13 holds the distinct location names, joined on each header's CreateLocationID,
        ' from the same five sources.
        strSql = strSql & "Select distinct LocationName from (Select L.LocationName from LocationMaster L INNER Join SaleHeader H on " & _
                "L.LocationID=H.CreateLocationID where H.Status = 2 AND (" & strWhere & ") Union ALL Select L.LocationName from LocationMaster L INNER Join " & _
                "CashDrawerBalancing H on L.LocationID=H.CreateLocationID where (" & strWhere & ") Union ALL Select L.LocationName from LocationMaster L INNER Join " & _
                "SaleReturnHeader H on L.LocationID=H.CreateLocationID where (" & strWhere & ") UNION ALL Select L.LocationName from LocationMaster L INNER Join " & _
                "PrepaidTransaction  H on L.LocationID=H.CreateLocationID where (" & strWhere & ") UNION ALL SELECT L.LocationName FROM LocationMaster AS L INNER JOIN TransactionMaster AS H ON H.CreateLocationID = L.LocationID INNER JOIN VoucherMaster AS V ON H.VoucherID = V.VoucherID WHERE (" & strWhere & ") AND " & _
                "V.VoucherTypeID <> 12 AND V.VoucherTypeID <> 13 AND V.VoucherTypeID <> 14 AND V.VoucherTypeID <> 27) as X;"

        ' Table 14 holds the distinct user names from the same five sources, printed as the
        ' operator list.
        strSql = strSql & "Select distinct Username from (Select U.Username from UserMaster U INNER Join SaleHeader H on " & _
                "U.UserID=H.UserID where H.Status = 2 AND (" & strWhere & ") union all Select U.Username from UserMaster U INNER Join " & _
                "CashDrawerBalancing H on U.UserID=H.UserID where (" & strWhere & ") Union ALL Select U.Username from UserMaster U INNER Join " & _
                "SaleReturnHeader H on U.UserID=H.UserID where (" & strWhere & ") UNION ALL Select U.Username from UserMaster U INNER Join " & _
                "PrepaidTransaction  H on U.UserID=H.UserID where (" & strWhere & ") UNION ALL SELECT U.Username FROM UserMaster AS U INNER JOIN TransactionMaster AS H ON H.UserID = U.UserID INNER JOIN VoucherMaster  AS V ON H.VoucherID = V.VoucherID WHERE (" & strWhere & ") AND " & _
                "V.VoucherTypeID <> 12 AND V.VoucherTypeID <> 13 AND V.VoucherTypeID <> 14 AND V.VoucherTypeID <> 27) as X;"

        ' The tables by index are: 0 modes, 1 departments, 2 hours, 3 taxes, 4 charges, 5 batch
        ' dates, 6 void count, 7 cost, 8 drawer totals, 9 voucher movements, 10 prepaid, 11
        ' batches, 12 stations, 13 locations, 14 users. Adding, removing or reordering a statement
        ' shifts every later index.
        dsPrintDetail = clsDataAccess.ExecuteDataSet(strconstring, strSql, 600, False, False)
        ' Nothing is printed at all when Table 0 comes back empty.
        If dsPrintDetail.Tables(0).Rows.Count > 0 Then
            ' The station's printer settings are loaded here, before strTempPrinterName and the
            ' column widths below are read.
            Call SetVariables(strconstring, StationName)
            ' The comparison is lower-cased, so "[NONE]" in any casing also suppresses printing.
            If strTempPrinterName.ToLower = "[none]" Then 'No need to print
                Exit Sub
            End If

            ' Combined with the next check, any line width of 30 or less ends up as 40, which
            ' leaves room for the 24 characters of value and tag columns.
            If iCol < 17 Then iCol = 17
            If iCondensedCol < 16 Then iCondensedCol = 16
            Dim bCondensed As Boolean = False

            ' Condensed mode is on whenever a condensed command string is configured; it is passed
            ' to the Normal command used for the body text.
            If Condensed_Cmd <> "" Then
                bCondensed = True
            End If
            If iCol <= 30 Then
                iCol = 40
            End If
            ' Each data line is label (lSpace) plus value (16, right-aligned) plus tag (8), which
            ' adds up to iCol. With iCol 40 the label gets 16 characters; with 48 it gets 24.
            Dim lSpace As Integer = iCol - 24
            Dim SpaceBWColumn As Integer = 16
            Dim SpaceBWColumnBreakDown As Integer = 8
            Dim strAutoComnt As String = ""

            ''Blank lines before the report
            strTemp = ""
            ' Blank lines the printer settings ask for ahead of the report.
            For i = 0 To iNoOfLinesBeforePrint - 1
                strTemp = strTemp & vbCrLf
            Next
            ' The title is printed bold and left-aligned.
            strTemp = strTemp & AssignCmd(Command.Bold, False, False) & AssignCmd(Command.Left, False, False)
            ' Only lowercase "x", "z" and "r" produce a title; any other value leaves the bold
            ' title line empty.
            If ReportType = "x" Then
                strTemp = strTemp & "X REPORT"
            ElseIf ReportType = "z" Then
                strTemp = strTemp & "Z REPORT"
            ElseIf ReportType = "r" Then
                strTemp = strTemp & "*** Re Printed ***  Z REPORT"
            End If

            strTemp = strTemp & vbCrLf
            ' After the title the text switches back to normal, condensed when configured, and a
            ' dashed rule is printed.
            strTemp = strTemp & AssignCmd(Command.Normal, bCondensed, False) & PadCharacter("- - - - - - - - - - - - - - - - - - -  - - - - ", 2, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)

            strMainDetail = strMainDetail & AssignCmd(Command.Normal, bCondensed, True) & PadCharacter("Report Date", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

            ' VoucherDate arrives as a string and is converted with CDate, so it must parse under
            ' the current culture.
            strMainDetail = strMainDetail & PadCharacter(Format(CDate(VoucherDate), MainDateDisplayFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & vbCrLf
            strMainDetail = strMainDetail & PadCharacter("Report Time", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Report Time is the moment of printing, not a stored time.
            strMainDetail = strMainDetail & PadCharacter(Format(Now, MainTimeDisplayFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & vbCrLf
            strMainDetail = strMainDetail & vbCrLf
            strMainDetail = strMainDetail & PadCharacter("Register # ", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Each list puts its first name on the label line and indents later names by lSpace
            ' blanks, with a comma after every name but the last: stations A, B and C print as
            ' "A,", "B," and "C". With an empty table the label gets no value and no line break,
            ' so the next label follows on the same line.
            For i = 0 To dsPrintDetail.Tables(12).Rows.Count - 1
                If i > 0 Then
                    strMainDetail = strMainDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
                If dsPrintDetail.Tables(12).Rows.Count > 1 And i <> dsPrintDetail.Tables(12).Rows.Count - 1 Then
                    strAutoComnt = ","
                Else
                    strAutoComnt = ""
                End If
                strMainDetail = strMainDetail & PadCharacter(dsPrintDetail.Tables(12).Rows(i).Item("StationName") & strAutoComnt, SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
            Next
            strMainDetail = strMainDetail & PadCharacter("Location # ", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Locations use the same list layout as stations.
            For i = 0 To dsPrintDetail.Tables(13).Rows.Count - 1
                If i > 0 Then
                    strMainDetail = strMainDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
                If dsPrintDetail.Tables(13).Rows.Count > 1 And i <> dsPrintDetail.Tables(13).Rows.Count - 1 Then
                    strAutoComnt = ","
                Else
                    strAutoComnt = ""
                End If
                strMainDetail = strMainDetail & PadCharacter(dsPrintDetail.Tables(13).Rows(i).Item("LocationName") & strAutoComnt, SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
            Next

            strMainDetail = strMainDetail & PadCharacter("Operator # ", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Operators use the same list layout as stations.
            For i = 0 To dsPrintDetail.Tables(14).Rows.Count - 1
                If i > 0 Then
                    strMainDetail = strMainDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
                If dsPrintDetail.Tables(14).Rows.Count > 1 And i <> dsPrintDetail.Tables(14).Rows.Count - 1 Then
                    strAutoComnt = ","
                Else
                    strAutoComnt = ""
                End If
                strMainDetail = strMainDetail & PadCharacter(dsPrintDetail.Tables(14).Rows(i).Item("Username") & strAutoComnt, SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
            Next
            strAutoComnt = ""
            strMainDetail = strMainDetail & PadCharacter("Batch # ", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Batches print as BatchID, a dot and LocationCode, so batch 12 at location code "A"
            ' prints "12.A".
            For i = 0 To dsPrintDetail.Tables(11).Rows.Count - 1
                If i > 0 Then
                    strMainDetail = strMainDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                End If
                If dsPrintDetail.Tables(11).Rows.Count > 1 And i <> dsPrintDetail.Tables(11).Rows.Count - 1 Then
                    strAutoComnt = ","
                Else
                    strAutoComnt = ""
                End If
                strMainDetail = strMainDetail & PadCharacter(dsPrintDetail.Tables(11).Rows(i).Item("BatchID") & "." & dsPrintDetail.Tables(11).Rows(i).Item("LocationCode") & strAutoComnt, SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
            Next
            strMainDetail = strMainDetail & PadCharacter("Batch Status", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            ' Status comes from the caller and defaults to "Close".
            strMainDetail = strMainDetail & PadCharacter(Status, SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strMainDetail = strMainDetail & vbCrLf
            ' A null StartDate becomes an empty string through ToString, so the start and end
            ' block is skipped when no batch matched.
            If dsPrintDetail.Tables(5).Rows(0).Item("StartDate").ToString <> "" Then
                strMainDetail = strMainDetail & PadCharacter("Start Date", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter(Format(CDate(dsPrintDetail.Tables(5).Rows(0).Item("StartDate")), MainDateDisplayFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
                strMainDetail = strMainDetail & PadCharacter("Start Time", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter(Format(CDate(dsPrintDetail.Tables(5).Rows(0).Item("StartDate")), MainTimeDisplayFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
                strMainDetail = strMainDetail & PadCharacter("End Date", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                ' End Date is left blank while the drawer's closing total is 0 or the batch end is
                ' stored as 1/1/1900; otherwise the latest batch end is shown.
                If CDbl(dsPrintDetail.Tables(8).Rows(0).Item("Closing")) = 0 Then
                    strMainDetail = strMainDetail & PadCharacter("" _
                            , SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                Else
                    If CDate(dsPrintDetail.Tables(5).Rows(0).Item("EndDate")) = CDate("1/1/1900") Then
                        strMainDetail = strMainDetail & PadCharacter("" _
                            , SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    Else
                        strMainDetail = strMainDetail & PadCharacter(Format(CDate(dsPrintDetail.Tables(5).Rows(0).Item("EndDate")), MainDateDisplayFormat) _
                                , SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    End If
                End If


                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
                strMainDetail = strMainDetail & PadCharacter("End Time", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                ' End Time follows the same blanking rules as End Date.
                If CDbl(dsPrintDetail.Tables(8).Rows(0).Item("Closing")) = 0 Then
                    strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                Else
                    If CDate(dsPrintDetail.Tables(5).Rows(0).Item("EndDate")) = CDate("1/1/1900") Then
                        strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    Else
                        strMainDetail = strMainDetail & PadCharacter(Format(CDate(dsPrintDetail.Tables(5).Rows(0).Item("EndDate")), MainTimeDisplayFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    End If
                End If
                strMainDetail = strMainDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strMainDetail = strMainDetail & vbCrLf
            End If

            'Sales Tax Collected 
            If dsPrintDetail.Tables(3).Rows.Count > 0 Then
                ' The tax section header spans the full line width.
                strDetail = strDetail & AssignCmd(Command.Normal, bCondensed, False) & PadCharacter("Tax Collected : ", iCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                For iRow = 0 To dsPrintDetail.Tables(3).Rows.Count - 1
                    ' The total is taken before the zero check, so hidden zero lines still count
                    ' toward the Tax line of the totals block.
                    dTaxTotal = dTaxTotal + CDbl(dsPrintDetail.Tables(3).Rows(iRow).Item("TaxAmount"))
                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(3).Rows(iRow).Item("TaxAmount")) = 0 Then
                        Continue For
                    End If

                    ' Names are cut to lSpace characters with Mid so they never push the value
                    ' column out of place.
                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(3).Rows(iRow).Item("AccountName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(3).Rows(iRow).Item("TaxAmount")), strQTYFormat), _
                                                         SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf

                    ' A second line shows rate and taxable base. A rate of 5 on a base of 200
                    ' prints as "(5% on 200)", with the decimals strQTYFormat adds, trimmed of
                    ' padding.
                    strDetail = strDetail & "(" & Format(dsPrintDetail.Tables(3).Rows(iRow).Item("TaxRate"), strQTYFormat).Trim() & _
                        "% on " & Format(dsPrintDetail.Tables(3).Rows(iRow).Item("AValue"), strQTYFormat).Trim() & ")"
                    strDetail = strDetail & vbCrLf
                Next
                strDetail = strDetail & vbCrLf
            End If

            ''Opening amounts
            If dsPrintDetail.Tables(0).Rows.Count > 0 Then
                For iRow = 0 To dsPrintDetail.Tables(0).Rows.Count - 1

                    ' Added before the zero check so the Opening Total line includes every mode.
                    dOpeningTotal = dOpeningTotal + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Opening"))

                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Opening")) = 0 Then

                        Continue For

                    End If

                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Opening")), strQTYFormat), _
                                                         SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter("(open)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & vbCrLf

                Next

                strDetail = strDetail & vbCrLf

                For iRow = 0 To dsPrintDetail.Tables(0).Rows.Count - 1
                    ' Each mode's voucher movements are looked up in Table 9 by MOPID.
                    ' FirstOrDefault yields 0 for a mode with no row there, such as a mode not of
                    ' MOPTypeID 1.
                    Dim dtotalAdd As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("Receipt"))).FirstOrDefault

                    Dim dtotalSubtract As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("Payment"))).FirstOrDefault

                    Dim dCloseAdd As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("ReceiptBank"))).FirstOrDefault

                    Dim dCloseMinus As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("PaymentBank"))).FirstOrDefault
                    ' Added before the zero check so the Receipt, Payment and bank lines cover all
                    ' modes.
                    dNewReceipt = dNewReceipt + Convert.ToDouble(dtotalAdd)
                    dNewPayment = dNewPayment + Convert.ToDouble(dtotalSubtract)
                    dNewReceiptByBank = dNewReceiptByBank + Convert.ToDouble(dCloseAdd)
                    dNewPaymentByBank = dNewPaymentByBank + Convert.ToDouble(dCloseMinus)

                    ' The "(batch)" figure is the mode's net sales amount plus voucher receipts
                    ' minus payments, bank included. Amount 500, Receipt 50, Payment 20,
                    ' ReceiptBank 0 and PaymentBank 100 give 430.
                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Amount")) + Convert.ToDouble(dtotalAdd) - Convert.ToDouble(dtotalSubtract) + Convert.ToDouble(dCloseAdd) - Convert.ToDouble(dCloseMinus) = 0 Then

                        Continue For

                    End If

                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Amount") + dtotalAdd - dtotalSubtract + dCloseAdd - dCloseMinus), strQTYFormat), _
                                                         SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter("(batch)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & vbCrLf

                Next

                strDetail = strDetail & vbCrLf


            End If


            If dsPrintDetail.Tables(0).Rows.Count > 0 Then

                For iRow = 0 To dsPrintDetail.Tables(0).Rows.Count - 1

                    ' Added before the zero check so the Closing Total line includes every mode.
                    dClosing_Cash = dClosing_Cash + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Closing"))

                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Closing")) = 0 Then

                        Continue For

                    End If

                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Closing")), strQTYFormat), _
                                                         SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter("(close)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strDetail = strDetail & vbCrLf

                Next

                strDetail = strDetail & vbCrLf

                For iRow = 0 To dsPrintDetail.Tables(10).Rows.Count - 1
                    ' Prepaid totals are split on TransactionType: 266 adds to dRefund and every
                    ' other type adds to dReceiptPrepaid.
                    If CInt(dsPrintDetail.Tables(10).Rows(iRow).Item("TransactionType")) <> 266 Then
                        dReceiptPrepaid = dReceiptPrepaid + CDbl(dsPrintDetail.Tables(10).Rows(iRow).Item("Amount"))

                    Else
                        dRefund = dRefund + CDbl(dsPrintDetail.Tables(10).Rows(iRow).Item("Amount"))

                    End If


                Next

                For iRow = 0 To dsPrintDetail.Tables(0).Rows.Count - 1
                    ' Tender, change, customer and sale counts come only from the first mode row,
                    ' the lowest MopID, not from a sum over modes.
                    If iRow = 0 Then

                        dOvertender = dOvertender + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Tender"))
                        dChange = dChange + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("TotalChange"))
                        dCustomerCount = dCustomerCount + CInt(dsPrintDetail.Tables(0).Rows(iRow).Item("CustomerCount"))
                        dNoOfSale = dNoOfSale + CInt(dsPrintDetail.Tables(0).Rows(iRow).Item("NoOfSale"))

                    End If


                    ' The same Table 9 lookups as in the batch loop, repeated because over/short
                    ' needs them per row.
                    Dim dtotalAdd As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("Receipt"))).FirstOrDefault


                    Dim dtotalSubtract As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("Payment"))).FirstOrDefault


                    Dim dCloseAdd As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("ReceiptBank"))).FirstOrDefault

                    Dim dCloseMinus As Decimal = (From r In dsPrintDetail.Tables(9) Where r.Item("MOPID") = dsPrintDetail.Tables(0).Rows(iRow).Item("MOPID") Select CDec(r.Item("PaymentBank"))).FirstOrDefault

                    ' Over/short per mode is ActualClosing with voucher movements removed. Opening
                    ' 100, Amount 500, Closing 590 and Receipt 50 give -10 - 50 = -60, and the
                    ' expected 650 exceeds 590, so the line reads -60 "(short)". A positive figure
                    ' pairs with "(over)".
                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("ActualClosing")) - Convert.ToDouble(dtotalAdd) + Convert.ToDouble(dtotalSubtract) - Convert.ToDouble(dCloseAdd) + Convert.ToDouble(dCloseMinus) = 0 Then

                        Continue For

                    End If


                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)

                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("ActualClosing") - dtotalAdd + dtotalSubtract - dCloseAdd + dCloseMinus), strQTYFormat), _
                                                         SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)


                    ' Rows skipped above are exactly those whose figure is 0, so skipping them
                    ' does not change dOverShort.
                    dOverShort = dOverShort + (CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("ActualClosing")) - Convert.ToDouble(dtotalAdd) + Convert.ToDouble(dtotalSubtract) - Convert.ToDouble(dCloseAdd) + Convert.ToDouble(dCloseMinus))


                    ' The tag is recomputed here rather than taken from the SQL Status column,
                    ' because that column leaves out the Table 9 receipts and payments.
                    If (CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Opening")) + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Amount")) + Convert.ToDouble(dtotalAdd) - Convert.ToDouble(dtotalSubtract) + Convert.ToDouble(dCloseAdd) - Convert.ToDouble(dCloseMinus)) < CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Closing")) Then
                        strDetail = strDetail & PadCharacter("(over)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    ElseIf (CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Opening")) + CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Amount")) + Convert.ToDouble(dtotalAdd) - Convert.ToDouble(dtotalSubtract) + Convert.ToDouble(dCloseAdd) - Convert.ToDouble(dCloseMinus)) > CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("Closing")) Then
                        strDetail = strDetail & PadCharacter("(short)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    Else
                        strDetail = strDetail & PadCharacter("(even)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    End If

                    strDetail = strDetail & vbCrLf
                Next

                strDetail = strDetail & "" + vbCrLf

                For iRow = 0 To dsPrintDetail.Tables(0).Rows.Count - 1
                    ' Count lines show each mode's payment row count summed across sales, returns,
                    ' orders and prepaid rows.
                    If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPCount")) = 0 Then
                        Continue For
                    End If
                    strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(0).Rows(iRow).Item("MOPCount")), strQTYFormat), _
                        SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("(count)", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf

                Next

                strDetail = strDetail & vbCrLf

            End If
            ' Turning detail off discards the tax, open, batch, close, over/short and count lines
            ' built so far, but the totals they fed are kept. Department and hourly sections are
            ' added after this point and still print when their own flags are set.
            If bPrintDetail = False Then
                strDetail = ""
            End If


            ''department analysis

            If dsPrintDetail.Tables(1).Rows.Count > 0 Then
                If (bDepartmentAnalysis = True) Then
                    strDetail = strDetail & PadCharacter("Department Sales/Returns : ", iCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                End If

                ' A first pass finds the net total that serves as the percentage base.
                dDeptAnalysisTotalAmount = 0
                For iRow = 0 To dsPrintDetail.Tables(1).Rows.Count - 1
                    dDeptAnalysisTotalAmount = dDeptAnalysisTotalAmount + (CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnAmount")))
                Next

                For iRow = 0 To dsPrintDetail.Tables(1).Rows.Count - 1

                    ' These net-of-tax totals are gathered whether or not the department lines
                    ' print.
                    dSalesTotal = dSalesTotal + (CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleTaxAmount")))
                    dReturnTotal = dReturnTotal + (CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnTaxAmount")))
                    dOrder = dOrder + (CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("OrderAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("OrderTaxAmount")))

                    If bDepartmentAnalysis = True Then
                        ' A department is hidden when its sales minus returns is zero, even if
                        ' both sales and returns are nonzero.
                        If bRemoveLineWithZero = True And CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnAmount")) = 0 Then

                            Continue For

                        End If
                        strDetail = strDetail & PadCharacter(Mid(dsPrintDetail.Tables(1).Rows(iRow).Item("DepartmentName").ToString, 1, lSpace), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                        strDetail = strDetail & PadCharacter(Format(CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnAmount")), strQTYFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        ' Each department's share of the net total is rounded to a whole percent:
                        ' 250 of 1000 prints "25%", and a zero total prints "0%".
                        strDetail = strDetail & PadCharacter(FormatNumber(IIf(dDeptAnalysisTotalAmount = 0, 0, (CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("SaleAmount")) - CDbl(dsPrintDetail.Tables(1).Rows(iRow).Item("ReturnAmount"))) / dDeptAnalysisTotalAmount) * 100, 0) & "%", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strDetail = strDetail & vbCrLf
                    End If
                Next
                If (bDepartmentAnalysis = True) Then
                    strDetail = strDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("==========", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("======", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf

                    strDetail = strDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter(Format(dDeptAnalysisTotalAmount, strQTYFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    ' The footer shows 100% unless the net total is zero.
                    strDetail = strDetail & PadCharacter(IIf(dDeptAnalysisTotalAmount = 0, "0%", "100%"), SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf & vbCrLf

                End If
            End If

            ' Declared outside the hourly block so the R/O line still has a value, 0, when Table 2
            ' is empty.
            Dim dRosquare As Double = 0
            ''hour analysis
            If dsPrintDetail.Tables(2).Rows.Count > 0 Then

                Dim strHour As String

                If (bHourlySales = True) Then
                    strDetail = strDetail & PadCharacter("Hourly Sales/Returns : ", iCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                End If

                Dim dHourAnalysisTotalAmount, dLastHourCount As Double
                dHourAnalysisTotalAmount = 0
                dLastHourCount = 0

                ' Totals run over every hour row regardless of bHourlySales. NoOfSale includes
                ' returns as well as sales because return counts are not negated, while R/O is net
                ' of returns.
                For iRow = 0 To dsPrintDetail.Tables(2).Rows.Count - 1
                    dHourAnalysisTotalAmount = dHourAnalysisTotalAmount + CDbl(dsPrintDetail.Tables(2).Rows(iRow).Item("Amount"))
                    dLastHourCount = dLastHourCount + CInt(dsPrintDetail.Tables(2).Rows(iRow).Item("NoOfSale"))
                    dRosquare = dRosquare + CDbl(dsPrintDetail.Tables(2).Rows(iRow).Item("RO"))
                Next
                strHour = ""

                If (bHourlySales = True) Then
                    ' All 24 hours are walked in order. The "09:00" style key matches the padded
                    ' SQL Hour, and an hour with no row gets 0 amount and count from
                    ' FirstOrDefault.
                    For i = 0 To 23
                        strHour = IIf(i < 10, "0", "") & i & ":00"

                        Dim dAmt As Decimal = (From r In dsPrintDetail.Tables(2) Where r.Item("Hour") = strHour Select CDec(r.Item("Amount"))).FirstOrDefault()

                        Dim dCnt As Integer = (From r In dsPrintDetail.Tables(2) Where r.Item("Hour") = strHour Select CInt(r.Item("NoOfSale"))).FirstOrDefault()

                        ' Hours are hidden on a zero net amount, so an hour whose sales and
                        ' returns cancel disappears even though its count is nonzero.
                        If bRemoveLineWithZero = True And Convert.ToDouble(dAmt) = 0 Then
                            Continue For
                        End If

                        ' The "HH:00" key is converted to a Date so it can be shown in the
                        ' caller's time format.
                        strDetail = strDetail & PadCharacter(Format(CType(strHour, Date), MainTimeDisplayFormat), lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                        strDetail = strDetail & PadCharacter(Format(Convert.ToDouble(dAmt), strQTYFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strDetail = strDetail & PadCharacter(dCnt, SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strDetail = strDetail & vbCrLf
                    Next
                End If

                If (bHourlySales = True) Then
                    strDetail = strDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("==========", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter("======", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf

                    strDetail = strDetail & PadCharacter("", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strDetail = strDetail & PadCharacter(Format(dHourAnalysisTotalAmount, strQTYFormat), SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    ' The count column closes with the summed sale and return count.
                    strDetail = strDetail & PadCharacter(dLastHourCount, SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strDetail = strDetail & vbCrLf
                End If

            End If

            ' Over/Short, Total Tendered and Total Change open the strOtherReturn block. Each
            ' prints unless zero lines are removed and its value is 0.
            If bRemoveLineWithZero = False OrElse dOverShort <> 0 Then
                strOtherReturn = strOtherReturn & PadCharacter("Over/Short", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter(Format(dOverShort, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & vbCrLf & vbCrLf
            End If


            If bRemoveLineWithZero = False OrElse dOvertender <> 0 Then
                strOtherReturn = strOtherReturn + PadCharacter("Total Tendered", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                ' Total Tendered is the first mode's tender plus net voucher movements, but
                ' whether it prints depends only on the tender value.
                strOtherReturn = strOtherReturn & PadCharacter(Format(dOvertender + dNewReceipt - dNewPayment + dNewReceiptByBank - dNewPaymentByBank, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & vbCrLf
            End If

            If bRemoveLineWithZero = False OrElse dChange <> 0 Then
                strOtherReturn = strOtherReturn + PadCharacter("Total Change", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter(Format(dChange, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & vbCrLf
            End If
            If dsPrintDetail.Tables(4).Rows.Count > 0 Then
                For iRow = 0 To dsPrintDetail.Tables(4).Rows.Count - 1
                    ' ChargesType is compared directly with 133 and 134. Rows of other types are
                    ' still listed below but feed neither total.
                    If dsPrintDetail.Tables(4).Rows(iRow).Item("ChargesType") = 133 Then
                        iDiscToBills = iDiscToBills + CDbl(dsPrintDetail.Tables(4).Rows(iRow).Item("Amount"))
                    ElseIf dsPrintDetail.Tables(4).Rows(iRow).Item("ChargesType") = 134 Then
                        iDiscToItems = iDiscToItems + CDbl(dsPrintDetail.Tables(4).Rows(iRow).Item("Amount"))
                    End If
                Next

                For iRow = 0 To dsPrintDetail.Tables(4).Rows.Count - 1
                    ' Every charge row is listed by name with its amount net of returns.
                    If bRemoveLineWithZero = False OrElse CDbl(dsPrintDetail.Tables(4).Rows(iRow).Item("Amount")) <> 0 Then

                            strOtherReturn = strOtherReturn & PadCharacter(dsPrintDetail.Tables(4).Rows(iRow).Item("ChargesName").ToString, lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                            strOtherReturn = strOtherReturn + PadCharacter(Format(CDbl(dsPrintDetail.Tables(4).Rows(iRow).Item("Amount")), strQTYFormat), _
                                                                       SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                            strOtherReturn = strOtherReturn + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                            strOtherReturn = strOtherReturn + vbCrLf

                    End If


                Next
            End If


            ' Cost of goods prints only when bPrintCOGS is set. Table 7 always has one row because
            ' its outer query is an aggregate without GROUP BY.
            If bPrintCOGS = True Then
                If bRemoveLineWithZero = False OrElse CDbl(dsPrintDetail.Tables(7).Rows(0).Item("Cost")) <> 0 Then
                    strOtherReturn = strOtherReturn & PadCharacter("Cost Of Goods", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strOtherReturn = strOtherReturn & PadCharacter(Format(CDbl(dsPrintDetail.Tables(7).Rows(0).Item("Cost")), strQTYFormat), _
                        SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strOtherReturn = strOtherReturn + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                    strOtherReturn = strOtherReturn + vbCrLf

                End If
            End If

            ' The Customer Count line shows dNoOfSale, read from the first mode row.
            If bRemoveLineWithZero = False OrElse dNoOfSale <> 0 Then
                strOtherReturn = strOtherReturn & PadCharacter("Customer Count", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn & PadCharacter(dNoOfSale, _
                                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strOtherReturn = strOtherReturn + vbCrLf
            End If

            If dsPrintDetail.Tables(6).Rows.Count > 0 Then

                ' The void count prints only when it is nonzero, whatever bRemoveLineWithZero
                ' says.
                If dsPrintDetail.Tables(6).Rows(0).Item("Void") <> 0 Then

                    If bRemoveLineWithZero = False OrElse dsPrintDetail.Tables(6).Rows(0).Item("Void") <> 0 Then
                        strOtherReturn = strOtherReturn & PadCharacter("Void Trans", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                        strOtherReturn = strOtherReturn + PadCharacter(dsPrintDetail.Tables(6).Rows(0).Item("Void"), _
                                                                       SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strOtherReturn = strOtherReturn + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strOtherReturn = strOtherReturn + vbCrLf
                    End If

                End If

            End If

            ' First totals block, inflows: Opening + Fill/Refill + Orders + Sales − Returns + Tax
            ' + R/O + Charges − Discounts + Receipt + Receipt from Bank. Each value is added
            ' whether or not its line is shown, so hiding zero lines never changes the Total.
            If bRemoveLineWithZero = False OrElse dOpeningTotal <> 0 Then
                strRRR = strRRR & PadCharacter("Opening Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dOpeningTotal, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If


            dTotalCount = dTotalCount + dOpeningTotal

            If bRemoveLineWithZero = False OrElse dReceiptPrepaid <> 0 Then
                strRRR = strRRR + PadCharacter("Fill/Refill", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dReceiptPrepaid, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If

            dTotalCount = dTotalCount + dReceiptPrepaid


            If bRemoveLineWithZero = False OrElse dOrder <> 0 Then
                strRRR = strRRR + PadCharacter("Orders", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dOrder, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If

            dTotalCount = dTotalCount + dOrder
            If bRemoveLineWithZero = False OrElse dSalesTotal <> 0 Then
                strRRR = strRRR & PadCharacter("Sales", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dSalesTotal, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If
            dTotalCount = dTotalCount + dSalesTotal
            If bRemoveLineWithZero = False OrElse dReturnTotal <> 0 Then
                strRRR = strRRR & PadCharacter("Returns", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dReturnTotal, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If

            ' Returns are subtracted; discounts are the only other item taken away in this block.
            dTotalCount = dTotalCount - dReturnTotal

            If bRemoveLineWithZero = False OrElse dTaxTotal <> 0 Then
                strRRR = strRRR & PadCharacter("Tax", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dTaxTotal, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If
            dTotalCount = dTotalCount + dTaxTotal

            If bRemoveLineWithZero = False OrElse dRosquare <> 0 Then
                strRRR = strRRR & PadCharacter("R/O", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dRosquare, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If
            dTotalCount = dTotalCount + dRosquare


            If bRemoveLineWithZero = False OrElse iDiscToBills <> 0 Then
                strRRR = strRRR + PadCharacter("Charges Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter(Format(iDiscToBills, strQTYFormat), _
                                                          SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If

            dTotalCount = dTotalCount + iDiscToBills

            If bRemoveLineWithZero = False OrElse iDiscToItems <> 0 Then
                strRRR = strRRR & PadCharacter("Discount Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(iDiscToItems, strQTYFormat), _
                                                           SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR & vbCrLf
            End If
            dTotalCount = dTotalCount - iDiscToItems

            'calculation part
            If bRemoveLineWithZero = False OrElse dNewReceipt <> 0 Then
                strRRR = strRRR & PadCharacter("Receipt", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dNewReceipt, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If
            dTotalCount = dTotalCount + dNewReceipt

            If bRemoveLineWithZero = False OrElse dNewReceiptByBank <> 0 Then
                strRRR = strRRR & PadCharacter("Receipt from Bank", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dNewReceiptByBank, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If
            dTotalCount = dTotalCount + dNewReceiptByBank

            ' For example, Opening 100, Sales 1000, Returns 50, Tax 80, R/O 0.5, Charges 10,
            ' Discounts 20, Receipt 30 and zero elsewhere give a Total of 1150.5.
            If bRemoveLineWithZero = False OrElse dTotalCount <> 0 Then
                strRRR = strRRR & PadCharacter("Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dTotalCount, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf & vbCrLf
            End If
            ' Reset so the second Total covers only outflows and the closing amount.
            dTotalCount = 0

            ' Second block: Payment + Deposit in Bank + Refund + Closing Total, for example 20 +
            ' 100 + 0 + 1030 = 1150.
            If bRemoveLineWithZero = False OrElse dNewPayment <> 0 Then
                strRRR = strRRR + PadCharacter("Payment", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter(Format(dNewPayment, strQTYFormat), _
                                                          SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If
            dTotalCount = dTotalCount + dNewPayment

            If bRemoveLineWithZero = False OrElse dNewPaymentByBank <> 0 Then
                strRRR = strRRR & PadCharacter("Deposit in Bank", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dNewPaymentByBank, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If
            dTotalCount = dTotalCount + dNewPaymentByBank
            If bRemoveLineWithZero = False OrElse dRefund <> 0 Then
                strRRR = strRRR & PadCharacter("Refund", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dRefund, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If
            dTotalCount = dTotalCount + dRefund

            If bRemoveLineWithZero = False OrElse dClosing_Cash <> 0 Then
                strRRR = strRRR & PadCharacter("Closing Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                strRRR = strRRR & PadCharacter(Format(dClosing_Cash, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                strRRR = strRRR + vbCrLf
            End If

            dTotalCount = dTotalCount + dClosing_Cash

            ' This last Total prints even when it is zero and zero lines are removed.
            strRRR = strRRR & PadCharacter("Total", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            strRRR = strRRR & PadCharacter(Format(dTotalCount, strQTYFormat), _
                                               SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strRRR = strRRR + PadCharacter("", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strRRR = strRRR + vbCrLf

            ' Final order is title, header facts, the two totals blocks, the other figures, then
            ' the breakdowns.
            strTemp = strTemp & vbCrLf & vbCrLf & strMainDetail & vbCrLf & strRRR & vbCrLf & strOtherReturn & vbCrLf & strDetail

            strTemp = strTemp & vbCrLf

            strTemp = strTemp & vbCrLf
            ' The signature area has two dashed rules over "Prepared by" and "Signed By", laid out
            ' in the same column widths.
            strTemp = strTemp + PadCharacter("----------", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            strTemp = strTemp + PadCharacter("", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strTemp = strTemp + PadCharacter("----------", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

            'Signature lines
            strTemp = strTemp & vbCrLf
            strTemp = strTemp & PadCharacter("Prepared by", lSpace, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            strTemp = strTemp & PadCharacter("", SpaceBWColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            strTemp = strTemp & PadCharacter("Signed By", SpaceBWColumnBreakDown, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

            ' Trailing blank lines requested by the printer settings.
            For i = 0 To iNoOfLinesAfterPrint - 1
                strTemp = strTemp & vbCrLf
            Next
            ' The cut command is appended only when paper cutting is enabled and the device type
            ' is 212.
            If bCutPaper Then
                If iDeviceType = 212 Then
                    strTemp = strTemp & AssignCmd(Command.Cut, False, False)
                End If
            End If
            ' The text goes to MakePrintingFile with "CDX" for X reports and "CDZ" for everything
            ' else, reprints included. iReturnType and strReturnString are passed through
            ' unchanged.
            MakePrintingFile(StationName, strTemp, strTempPrinterName,
                             iUserId, IIf(ReportType = "x", "CDX", "CDZ"), 0, "", "", Nothing, iReturnType, strReturnString)

        End If
    End Sub

End Class
