Partial Public Class Printing
    ''' <summary>
    ''' Builds the batch whose result sets ShowPreview binds for the report named by strTag: one
    ''' SELECT per result set, in the order of ShowPreview's hshTable for the tag, then the row that
    ''' ShowPreview names "Session Detail". Tag 37 runs sp_TouchPOSBillPrint in ShowPreview itself.
    ''' Sale documents read their header and line tables, accounting vouchers TransactionMaster and
    ''' TransactionChild, and labels of masters (no serial number) the IDs listed in strHeader, e.g.
    ''' "'C1', 'C2'" or "C1,C2"; ledgers, pay slips, reservations and customers the IDs listed there; reports of a
    ''' period read DateRptFrom to DateRptTo at MLReportLocation.
    ''' </summary>
    Private Function GetPreviewQuery(ByVal strTag As String, ByVal strConstring As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, _
                                     ByVal MainTimeDisplayFormat As String, ByVal WindowsPrintOption As String, ByVal VoucherOption As String, _
                                     ByVal DigitAfterDecimalRateANDAmount As Integer, ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalPercent As Integer, _
                                     ByVal DigitAfterDecimalTax As Integer, ByVal DateRptFrom As String, ByVal DateRFrom As String, ByVal DateRptTo As String, _
                                     ByVal MLCurrentLocation As Integer, ByVal MLReportLocation As String, ByVal dblSerialNumber As Double, ByVal strHeader As String, _
                                     ByVal strCouponString As String, ByVal iBilledTo As Integer, ByVal strSessionID As String) As String
        Dim s As String = dblSerialNumber.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim ids As String = "'" & String.Join("', '", Split(strHeader, ",").Select(Function(x) Replace(Trim(x).Trim("'"c), "'", "''"))) & "'"
        ' {H}, {D} and {P} stand for the document's header, line and payment tables, {S} for its
        ' serial number and {I} for the listed IDs; each branch below names its tables.
        Dim h As String = "SaleHeader", d As String = "SaleDetail", p As String = "SalePayment"
        Dim ofDoc = Function(col As String, tbl As String) "(SELECT " & col & " FROM " & tbl & " WHERE SerialNumber = {S})"
        Dim fromLines As String = " FROM {H} AS H INNER JOIN {D} AS D ON D.SerialNumber = H.SerialNumber LEFT JOIN ProductMaster AS P ON P.ProductID = D.ProductID "
        Dim byLine As String = " WHERE H.SerialNumber = {S} ORDER BY D.SrlNo"
        ' One row per document line; ProductChildID is never null, as the "Data With Container"
        ' table reads it with CStr. AccountID is the customer's account (AccountUDF).
        Dim lines As String = "SELECT H.SerialNumber, H.VoucherID, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.CustomerID, C.AccountID, H.BillAmount, U.UserName, " &
            "D.SrlNo, D.ProductID, ISNULL(D.ProductChildID, '') AS ProductChildID, P.ProductName, P.PrintName, D.Quantity, D.SaleRate, D.DiscountFinal, D.FinalSaleAmount" &
            fromLines & "LEFT JOIN CustomerDetail AS C ON C.CustomerID = H.CustomerID LEFT JOIN UserMaster AS U ON U.UserID = H.UserID" & byLine
        Dim company As String = "SELECT L.* FROM LocationDetail AS L WHERE L.LocationID IN " & ofDoc("LocationID", "{H}")
        Dim tax As String = "SELECT D.SerialNumber, T.TaxName, D.TaxRate, SUM(D.FinalSaleAmount) AS TaxableAmount, SUM(D.TaxAmount) AS TaxAmount FROM {D} AS D " &
            "LEFT JOIN TaxMaster AS T ON T.TaxID = D.TaxID WHERE D.SerialNumber = {S} GROUP BY D.SerialNumber, T.TaxName, D.TaxRate"
        Dim containers As String = "SELECT C.* FROM ProductChildDetail AS C WHERE C.ProductChildID IN " & ofDoc("ProductChildID", "{D}")
        Dim summary As String = "SELECT SerialNumber, COUNT(DISTINCT ProductChildID) AS Containers, SUM(Quantity) AS Quantity FROM {D} WHERE SerialNumber = {S} GROUP BY SerialNumber"
        Dim charges As String = "SELECT CD.SerialNumber, CM.ChargesName, CD.Rate, CD.ChargesAmount FROM ChargesDetail AS CD INNER JOIN ChargesMaster AS CM ON CM.ChargesID = CD.ChargesID " &
            "INNER JOIN {H} AS H ON H.SerialNumber = CD.SerialNumber AND H.VoucherID = CD.VoucherID WHERE H.SerialNumber = {S} ORDER BY CD.ChargesSerialNumber"
        Dim payment As String = "SELECT P.SerialNumber, M.MOPName, P.Amount, P.TenderAmount, P.ReturnAmount FROM {P} AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID " &
            "WHERE P.SerialNumber = {S}"
        Dim product As String = "SELECT P.* FROM ProductDetail AS P WHERE P.ProductID IN ", docProduct As String = product & ofDoc("ProductID", "{D}")
        Dim customer As String = "SELECT C.* FROM CustomerDetail AS C WHERE C.CustomerID IN ", docCustomer As String = customer & ofDoc("CustomerID", "{H}")
        Dim account As String = "SELECT A.* FROM AccountWithAdd AS A WHERE A.AccountID IN "
        Dim docAccount As String = account & "(SELECT AccountID FROM CustomerDetail WHERE CustomerID IN " & ofDoc("CustomerID", "{H}") & ")"
        Dim label As String = "SELECT C.*, P.PrintName, P.UPCEAN, P.UserDefinedCode FROM ProductChildDetail AS C LEFT JOIN ProductMaster AS P ON P.ProductID = C.ProductID WHERE C.ProductChildID IN "
        ' A voucher's cost centre and bill-wise reference rows, under the header's accounts (and ToBy).
        Dim costCentres As String = "SELECT C.SerialNumber, C.AccountID, C.ToBy, CC.CostCenterName, C.DebitAmount, C.CreditAmount FROM TransactionChild AS C " &
            "LEFT JOIN CostCenterMaster AS CC ON CC.CostCenterID = C.CostCenterID WHERE C.SerialNumber = {S}"
        Dim references As String = "SELECT SerialNumber, AccountID, ToBy, RefName, RefDate, DebitAmount, CreditAmount FROM RefMaster WHERE SerialNumber = {S}"
        ' The period DateRptFrom to DateRptTo, the report locations (MLReportLocation) and both together on a table's VoucherDate and LocationID.
        Dim inPeriod As Func(Of String, String) = Function(col) CreateDateWhereCond(col, "'" & Replace(DateRptFrom, "'", "''") & "'", "'" & Replace(DateRptTo, "'", "''") & "'")
        Dim atLocation As Func(Of String, String) = Function(col) CreateLocationWhereCondition(col, MLReportLocation)
        Dim ofPeriod = Function(t As String) " WHERE " & inPeriod(t & ".VoucherDate") & " AND " & atLocation(t & ".LocationID")
        Dim location As String = "SELECT L.* FROM LocationDetail AS L WHERE " & atLocation("L.LocationID")
        Dim current As String = "SELECT L.* FROM LocationDetail AS L WHERE L.LocationID = " & MLCurrentLocation
        Dim reservations As String = "SELECT R.ReservationID, R.RoomID, M.PrintName AS RoomName FROM RoomReservationDetail AS R LEFT JOIN RoomMaster AS M ON M.RoomID = R.RoomID " &
            "WHERE R.ReservationID IN ({I})"
        Dim sets As String()
        Select Case CInt(strTag)
            Case 10
                ' header (with the bill's own totals), company, tax, container detail and summary,
                ' charges, gift vouchers (prepaid card payments), payments, product and customer
                ' fields, packages, employees (sales person per line), credit note (returned lines).
                sets = {"SELECT H.SerialNumber, H.VoucherID, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.CustomerID, H.TableName, H.QtyTotal, H.TaxTotal, H.SubTotal, " &
                        "H.RoundOffAmt, H.BillAmount, H.IsPrinted AS ReprintOPT, U.UserName, D.SrlNo, D.ProductID, ISNULL(D.ProductChildID, '') AS ProductChildID, " &
                        "P.ProductName, P.PrintName, D.Quantity, D.SaleRate, D.DiscountFinal, D.TaxRate, D.TaxAmount, D.FinalSaleAmount, D.Remarks" & fromLines &
                        "LEFT JOIN UserMaster AS U ON U.UserID = H.UserID" & byLine,
                    company, tax, containers, summary, charges,
                    "SELECT P.SerialNumber, P.CardSerial, M.MOPName, P.Amount FROM SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID " &
                        "WHERE P.SerialNumber = {S} AND P.CardSerial <> 0", payment, docProduct, docCustomer, "SELECT SerialNumber, Packages FROM SaleHeader WHERE SerialNumber = {S}",
                    "SELECT D.SerialNumber, ISNULL(D.ProductChildID, '') AS ProductChildID, SP.SalesPersonName, SP.SalesPersonInitial FROM SaleDetail AS D " &
                        "INNER JOIN SalesPersonMaster AS SP ON SP.SalesPersonID = D.SalesPersonID WHERE D.SerialNumber = {S}",
                    "SELECT SerialNumber, -SUM(FinalSaleAmount) AS Amount FROM SaleDetail WHERE SerialNumber = {S} AND Quantity < 0 GROUP BY SerialNumber"}
            Case 11 ' gift invoice
                sets = {lines, company, tax, containers, summary, charges, payment, docProduct, docCustomer}
            Case 1, 9, 45, 46 ' proforma, invoice and bill, tax invoice, bill of supply
                sets = {lines, company, tax, containers, summary, charges, docProduct, docAccount}
            Case 7, 89 ' prepared invoice
                sets = {lines, company, tax, charges, docProduct, docAccount}
            Case 30, 32, 35, 77 ' quantity certificate, sale forms 15CB and 15H, photo certificate
                sets = {lines, docProduct}
            Case 81 ' gate pass
                sets = {lines}
            Case 43, 44 ' credit and debit notes
                h = "SaleReturnHeader" : d = "SaleReturnDetail"
                sets = {lines, company, tax, containers, summary, charges, docProduct, docCustomer}
            Case 73 ' POS credit and debit note
                h = "SaleReturnHeader" : d = "SaleReturnDetail"
                sets = {lines, company}
            Case 16, 87, 88 ' order invoice: the order's lines are also its OrderChild rows
                h = "SaleOrderHeader" : d = "SaleOrderDetail" : p = "SaleOrderPayment"
                sets = {lines, company, tax, charges, lines, payment, docProduct, docCustomer}
            Case 3, 18, 49 ' sale order invoice; quotations are kept as sale orders
                h = "SaleOrderHeader" : d = "SaleOrderDetail"
                sets = If(CInt(strTag) = 3, {lines, containers, summary, docProduct}, {lines, docProduct})
            Case 5, 17 ' challans
                h = "SaleChallanHeader" : d = "SaleChallanDetail"
                sets = {lines, containers, summary, docProduct}
            Case 31, 34 ' production sheet, store issue
                h = "StockJournalHeader" : d = "StockJournalDetail"
                sets = {"SELECT H.*, D.SrlNo, D.JournalType, D.ProductID, ISNULL(D.ProductChildID, '') AS ProductChildID, P.ProductName, P.PrintName, D.Quantity" & fromLines & byLine, docProduct}
            Case 29 ' stock transfer
                h = "StockTransferHeader" : d = "StockTransferDetail"
                sets = {"SELECT H.SerialNumber, H.VchIDPrefix, H.VchNumber, H.VoucherDate, LF.LocationName AS FromLocation, LT.LocationName AS ToLocation, H.Narration, " &
                        "D.SrlNo, D.ProductID, ISNULL(D.ProductChildID, '') AS ProductChildID, P.ProductName, D.Quantity" & fromLines &
                        "LEFT JOIN LocationMaster AS LF ON LF.LocationID = H.FromLocationID LEFT JOIN LocationMaster AS LT ON LT.LocationID = H.ToLocationID" & byLine}
            Case 12, 13, 14, 15, 24, 25, 27, 76 ' debit, credit, contra, journal, payment, receipt and on-account vouchers: one header row per account and ToBy
                sets = {"SELECT M.SerialNumber, M.VoucherID, V.VoucherName, M.VchIDPrefix, M.VchNumber, M.VoucherDate, M.Narration, U.UserName, C.AccountID, A.AccountName, " &
                        "C.ToBy, C.DebitAmount, C.CreditAmount FROM TransactionMaster AS M INNER JOIN (SELECT SerialNumber, AccountID, ToBy, SUM(DebitAmount) AS DebitAmount, " &
                        "SUM(CreditAmount) AS CreditAmount FROM TransactionChild GROUP BY SerialNumber, AccountID, ToBy) AS C ON C.SerialNumber = M.SerialNumber " &
                        "LEFT JOIN AccountMaster AS A ON A.AccountID = C.AccountID LEFT JOIN VoucherMaster AS V ON V.VoucherID = M.VoucherID " &
                        "LEFT JOIN UserMaster AS U ON U.UserID = M.UserID WHERE M.SerialNumber = {S} ORDER BY C.ToBy, A.AccountName", costCentres, references}
            Case 50, 51 ' purchase order and bill, with the supplier's account postings
                h = If(CInt(strTag) = 50, "PurchaseOrderHeader", "PurchaseHeader") : d = If(CInt(strTag) = 50, "PurchaseOrderDetail", "PurchaseDetail")
                sets = {"SELECT H.SerialNumber, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.SupplierRef, H.AccountID, A.AccountName, H.BillAmount, D.SrlNo, D.ProductID, " &
                        "P.ProductName, D.Quantity, D.PurchaseCost" & fromLines & "LEFT JOIN AccountMaster AS A ON A.AccountID = H.AccountID" & byLine, costCentres, references}
            Case 19, 23, 26, 38, 39, 42 ' container labels
                sets = {label & "({I})"}
            Case 33 ' labels of a sale bill's containers
                sets = {label & ofDoc("ProductChildID", "{D}")}
            Case 20 ' product labels
                sets = {product & "({I})"}
            Case 28 ' customer cards
                sets = {customer & "({I})"}
            Case 54 ' ledger labels
                sets = {account & "({I})"}
            Case 75 ' reservation labels, with the current location
                sets = {reservations, current}
            Case 22, 53, 74, 79, 80 ' ledgers of the listed accounts at MLReportLocation, from DateRptFrom to DateRptTo
                ' An account's postings are its voucher lines and the sale and sale return bills of the
                ' customers it stands for; those before DateRptFrom make its opening.
                Dim before As Func(Of String, String) = Function(col) CreateDateWhereCond(col, DateRptFrom, "", Operators.LessThan)
                Dim bills = Function(tbl As String, onDate As Func(Of String, String)) " FROM " & tbl & " AS H INNER JOIN CustomerDetail AS Cu ON Cu.CustomerID = H.CustomerID " &
                    "LEFT JOIN VoucherMaster AS V ON V.VoucherID = H.VoucherID WHERE Cu.AccountID IN ({I}) AND " & onDate("H.VoucherDate") & " AND " & atLocation("H.LocationID")
                Dim vouchers = Function(onDate As Func(Of String, String)) " FROM TransactionMaster AS M INNER JOIN TransactionChild AS C ON C.SerialNumber = M.SerialNumber " &
                    "LEFT JOIN VoucherMaster AS V ON V.VoucherID = M.VoucherID LEFT JOIN CostCenterMaster AS CC ON CC.CostCenterID = C.CostCenterID WHERE C.AccountID IN ({I}) AND " & onDate("M.VoucherDate") & " AND " & atLocation("M.LocationID")
                Dim postings = Function(onDate As Func(Of String, String)) "(SELECT C.AccountID AS LedgerID, M.SerialNumber, C.ToBy, M.VoucherDate, V.VoucherName AS [Vch Name], " &
                    "M.VchIDPrefix, M.VchNumber, M.Narration, SUM(C.DebitAmount) AS DebitAmount, SUM(C.CreditAmount) AS CreditAmount" & vouchers(onDate) &
                    " GROUP BY C.AccountID, M.SerialNumber, C.ToBy, M.VoucherDate, V.VoucherName, M.VchIDPrefix, M.VchNumber, M.Narration UNION ALL " &
                    "SELECT Cu.AccountID, H.SerialNumber, 0, H.VoucherDate, V.VoucherName, H.VchIDPrefix, H.VchNumber, H.Narration, H.BillAmount, 0" & bills("SaleHeader", onDate) & " UNION ALL " &
                    "SELECT Cu.AccountID, H.SerialNumber, 0, H.VoucherDate, V.VoucherName, H.VchIDPrefix, H.VchNumber, '', 0, H.BillAmount" & bills("SaleReturnHeader", onDate) & ") AS P"
                Dim opening As String = "SELECT A.AccountID, ISNULL(SUM(P.DebitAmount), 0) AS DebitAmount, ISNULL(SUM(P.CreditAmount), 0) AS CreditAmount FROM AccountMaster AS A " &
                    "LEFT JOIN " & postings(before) & " ON P.LedgerID = A.AccountID WHERE A.AccountID IN ({I}) GROUP BY A.AccountID"
                Dim accountOf As String = " FROM AccountMaster AS A LEFT JOIN AccountWithAdd AS W ON W.AccountID = A.AccountID WHERE A.AccountID IN ({I}) ORDER BY A.AccountName"
                If CInt(strTag) = 22 Then
                    ' accounts, ledger lines, location, cost centre lines, bill-wise references, opening (on-account summary)
                    sets = {"SELECT A.AccountID, A.AccountName, ISNULL(W.Email, '') AS Ledger_Email" & accountOf,
                        "SELECT P.* FROM " & postings(inPeriod) & " ORDER BY P.LedgerID, P.VoucherDate, P.SerialNumber", location,
                        "SELECT C.AccountID, C.SerialNumber, C.ToBy, CC.CostCenterName, C.DebitAmount, C.CreditAmount" & vouchers(inPeriod),
                        "SELECT R.AccountID, R.SerialNumber, R.ToBy, R.RefName, R.RefDate, R.DebitAmount, R.CreditAmount FROM RefMaster AS R WHERE R.AccountID IN ({I}) AND R.SerialNumber IN (SELECT M.SerialNumber" &
                            vouchers(inPeriod) & ")", opening}
                Else
                    ' One header row per voucher and account; its detail rows are the voucher's other accounts. t is
                    ' "NOT " for journal vouchers and "" for receipts and payments (voucher types 5 and 6).
                    Dim ofKind = Function(t As String) vouchers(inPeriod) & " AND ISNULL(V.VoucherTypeID, 0) " & t & "IN (5, 6)"
                    Dim header = Function(t As String) "SELECT M.SerialNumber, V.VoucherName AS [Vch Name], C.AccountID, M.VoucherDate, M.VchIDPrefix, M.VchNumber, M.Narration, " &
                        "SUM(C.DebitAmount) AS DebitAmount, SUM(C.CreditAmount) AS CreditAmount" & ofKind(t) &
                        " GROUP BY M.SerialNumber, V.VoucherName, C.AccountID, M.VoucherDate, M.VchIDPrefix, M.VchNumber, M.Narration ORDER BY M.VoucherDate, M.SerialNumber"
                    Dim detail = Function(t As String) "SELECT X.SerialNumber, X.[Vch Name], X.AccountID, O.AccountID AS ContraAccountID, A.AccountName, O.ToBy, SUM(O.DebitAmount) AS DebitAmount, " &
                        "SUM(O.CreditAmount) AS CreditAmount FROM (SELECT DISTINCT M.SerialNumber, V.VoucherName AS [Vch Name], C.AccountID" & ofKind(t) & ") AS X " &
                        "INNER JOIN TransactionChild AS O ON O.SerialNumber = X.SerialNumber AND O.AccountID <> X.AccountID LEFT JOIN AccountMaster AS A ON A.AccountID = O.AccountID " &
                        "GROUP BY X.SerialNumber, X.[Vch Name], X.AccountID, O.AccountID, A.AccountName, O.ToBy"
                    Dim bill = Function(tbl As String, debit As String, credit As String) "SELECT H.SerialNumber, Cu.AccountID, H.VoucherDate, V.VoucherName, H.VchIDPrefix, H.VchNumber, " &
                        debit & " AS DebitAmount, " & credit & " AS CreditAmount" & bills(tbl, inPeriod) & " ORDER BY H.VoucherDate, H.SerialNumber"
                    Dim billLines = Function(tbl As String, lineTbl As String) "SELECT D.SerialNumber, D.SrlNo, D.ProductID, P.ProductName, D.Quantity, D.SaleRate, D.FinalSaleAmount FROM " & lineTbl &
                        " AS D LEFT JOIN ProductMaster AS P ON P.ProductID = D.ProductID WHERE D.SerialNumber IN (SELECT H.SerialNumber" & bills(tbl, inPeriod) & ") ORDER BY D.SerialNumber, D.SrlNo"
                    ' Account, Location, Opening, Others (the period), then journal, sale, sale return and receipt/payment headers with their details
                    sets = {"SELECT A.AccountID, A.AccountName, W.Address1, W.Address2, W.Address3, W.CityName, W.Phone, ISNULL(W.Email, '') AS Email, " &
                            "ISNULL((SELECT MAX(EMail) FROM CustomerDetail WHERE AccountID = A.AccountID), '') AS Email4Cust, " &
                            "ISNULL((SELECT MAX(EMailA) FROM CustomerDetail WHERE AccountID = A.AccountID), '') AS Email4CustA" & accountOf,
                        location, opening, "SELECT '" & Replace(DateRptFrom, "'", "''") & "' AS DateFrom, '" & Replace(DateRptTo, "'", "''") & "' AS DateTo",
                        header("NOT "), detail("NOT "), bill("SaleHeader", "H.BillAmount", "0"), billLines("SaleHeader", "SaleDetail"),
                        bill("SaleReturnHeader", "0", "H.BillAmount"), billLines("SaleReturnHeader", "SaleReturnDetail"), header(""), detail("")}
                End If
            Case 56 ' pay slips of the listed employees: Employee, Company, Attendance, Earning, Deduction and Location (of MLCurrentLocation)
                Dim pay = Function(kinds As String) "SELECT P.EmpID, P.PayName, SUM(P.Amount) AS Amount FROM EmployeePay AS P WHERE P.EmpID IN ({I}) AND " & inPeriod("P.PayDate") &
                    " AND P.PayTypeID IN (" & kinds & ") GROUP BY P.EmpID, P.PayName ORDER BY P.EmpID, P.PayName"
                sets = {"SELECT E.* FROM EmployeeMaster AS E WHERE E.EmpID IN ({I}) ORDER BY E.EmpName", current,
                        "SELECT A.EmpID, A.AttendanceDate FROM EmployeeAttendance AS A WHERE A.EmpID IN ({I}) AND " & inPeriod("A.AttendanceDate") & " ORDER BY A.EmpID, A.AttendanceDate",
                        pay(CInt(OptionResult.Earnings)), pay(CInt(OptionResult.Deductions) & ", " & CInt(OptionResult.Statutory_Deduction)), current}
            Case 58, 59 ' hotel bill and check-in card: the listed reservations, the sale bills charged to them (GroupOn: the bill) and those bills' lines
                sets = {reservations, "SELECT H.ReservationID, H.SerialNumber AS GroupOn, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.BillAmount FROM SaleHeader AS H " &
                            "WHERE H.ReservationID IN ({I}) ORDER BY H.VoucherDate, H.SerialNumber",
                        "SELECT D.SerialNumber AS GroupOn, D.SrlNo, D.ProductID, P.ProductName, D.Quantity, D.SaleRate, D.FinalSaleAmount FROM SaleDetail AS D LEFT JOIN ProductMaster AS P " &
                            "ON P.ProductID = D.ProductID WHERE D.SerialNumber IN (SELECT SerialNumber FROM SaleHeader WHERE ReservationID IN ({I})) ORDER BY D.SerialNumber, D.SrlNo"}
            Case 72 ' trip sheet: the period's home delivery bills at MLReportLocation, the location, then those bills' payments
                Dim trips As String = " FROM SaleHeader AS H" & ofPeriod("H") & " AND H.HDSerial <> 0"
                sets = {"SELECT H.SerialNumber, H.HDSerial, H.VchIDPrefix, H.VchNumber, H.VoucherDate, H.CustomerID, H.CompanyName, H.Address1, H.Address2, H.Address3, H.BillAmount" &
                            trips & " ORDER BY H.HDSerial", location, payment.Replace("= {S}", "IN (SELECT H.SerialNumber" & trips & ")")}
            Case 78 ' customer due service: the listed customers, the lines of their sale orders that no bill names in BillReference, without
                ' and with a unit set aside (ProductChildID), and the lines of each one's latest sale bill
                Dim pending = Function(t As String) "SELECT O.CustomerID, O.SerialNumber, O.VchIDPrefix, O.VchNumber, O.VoucherDate, O.DeliveryDate, D.SrlNo, D.ProductID, P.ProductName, " &
                    "ISNULL(D.ProductChildID, '') AS ProductChildID, D.Quantity, D.FinalSaleAmount FROM SaleOrderHeader AS O INNER JOIN SaleOrderDetail AS D ON D.SerialNumber = O.SerialNumber " &
                    "LEFT JOIN ProductMaster AS P ON P.ProductID = D.ProductID WHERE O.CustomerID IN ({I}) AND ISNULL(D.ProductChildID, '') " & t & " '' AND NOT EXISTS " &
                    "(SELECT B.SerialNumber FROM SaleHeader AS B WHERE B.BillReference = CONVERT(nvarchar(50), O.SerialNumber)) ORDER BY O.VoucherDate, D.SrlNo"
                sets = {customer & "({I})", pending("="), pending("<>"), "SELECT H.CustomerID, H.SerialNumber, H.VchIDPrefix, H.VchNumber, H.VoucherDate, D.SrlNo, D.ProductID, P.ProductName, " &
                        "D.Quantity, D.FinalSaleAmount" & fromLines & "WHERE H.CustomerID IN ({I}) AND H.VoucherDate = (SELECT MAX(B.VoucherDate) FROM {H} AS B WHERE B.CustomerID = H.CustomerID) " &
                        "ORDER BY H.CustomerID, D.SrlNo"}
            Case 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 82, 83, 84, 85, 86, 90, 91
                ' E-mailed reports: the locations of MLReportLocation (LinkLoc), then the report's rows at each, under their LinkLoc.
                Dim sale As String = " FROM SaleHeader AS H INNER JOIN SaleDetail AS D ON D.SerialNumber = H.SerialNumber LEFT JOIN ProductMaster AS P ON P.ProductID = D.ProductID " &
                    "LEFT JOIN ProductGroupMaster AS G ON G.ProductGroupID = P.ProductGroupID LEFT JOIN CancellationReasonMaster AS R ON R.CancellationReasonID = D.CancellationReasonID" & ofPeriod("H")
                ' Bills, quantity and amount sold by the columns of X named, e.g. ", X.VoucherDay" for each day.
                Dim salesBy = Function(cols As String) "SELECT X.LinkLoc" & cols & ", COUNT(DISTINCT X.SerialNumber) AS Bills, SUM(X.Quantity) AS Quantity, SUM(X.Amount) AS Amount FROM " &
                    "(SELECT H.LocationID AS LinkLoc, CONVERT(DATETIME, CONVERT(VARCHAR, H.VoucherDate, 111), 102) AS VoucherDay, H.SerialNumber, D.ProductID, P.ProductName, G.ProductGroupName, " &
                    "D.Quantity, D.FinalSaleAmount AS Amount" & sale & ") AS X GROUP BY X.LinkLoc" & cols & " ORDER BY X.LinkLoc" & cols
                ' What each mode of payment took at sale, sale return and sale order bills, by user; the X and Z reports add the cash counted.
                Dim paid = Function(tbl As String, amount As String) "SELECT H.LocationID AS LinkLoc, H.UserID, P.MOPID, 0 AS Opening, " & amount & " AS Amount, 0 AS Closing FROM " & tbl &
                    "Header AS H INNER JOIN " & tbl & "Payment AS P ON P.SerialNumber = H.SerialNumber" & ofPeriod("H")
                Dim payments As String = paid("Sale", "P.Amount - P.ReturnAmount") & " UNION ALL " & paid("SaleReturn", "P.ReturnAmount - P.Amount") & " UNION ALL " & paid("SaleOrder", "P.Amount - P.ReturnAmount")
                Dim byMop = Function(rows As String, cols As String) "SELECT X.LinkLoc, " & cols & ", SUM(X.Opening) AS Opening, SUM(X.Amount) AS Amount, SUM(X.Closing) AS Closing FROM (" & rows &
                    ") AS X INNER JOIN ModeOfPayment AS M ON M.MOPID = X.MOPID LEFT JOIN UserMaster AS U ON U.UserID = X.UserID GROUP BY X.LinkLoc, " & cols & " ORDER BY X.LinkLoc, " & cols
                Dim report As String()
                Select Case CInt(strTag)
                    Case 62 : report = {byMop(payments, "U.UserName, M.MOPName")} ' MOP summary
                    Case 63 ' stock on hand
                        report = {"SELECT S.LocationID AS LinkLoc, P.PrintName AS ProductName, SUM(S.Quantity) AS StkQty, SUM(S.Quantity * S.SRate) AS StkAmt FROM Stock AS S INNER JOIN ProductDetail AS P " &
                                  "ON P.ProductID = S.ProductID WHERE " & atLocation("S.LocationID") & " GROUP BY S.LocationID, P.PrintName HAVING SUM(S.Quantity) > 0 ORDER BY S.LocationID, P.PrintName"}
                    Case 64 ' sale report: quantities leave out sale types 5 and 6, and lines of no amount are left out
                        report = {"SELECT H.LocationID AS LinkLoc, D.ProductID, P.PrintName AS ProductName, SUM(CASE WHEN D.SaleType <> 5 AND D.SaleType <> 6 THEN D.Quantity ELSE 0 END) AS Quantity, " &
                                  "SUM(D.FinalSaleAmount) AS SaleAmt" & sale & " AND D.FinalSaleAmount <> 0 GROUP BY H.LocationID, D.ProductID, P.PrintName ORDER BY H.LocationID, P.PrintName"}
                    Case 65, 66 ' Z and X reports
                        report = {byMop(payments & " UNION ALL SELECT H.LocationID, H.UserID, H.MOPID, H.Opening, 0, H.Closing FROM CashDrawerBalancing AS H" & ofPeriod("H"), "M.MOPName")}
                    Case 67 : report = {salesBy(", X.ProductGroupName")} ' day end with group
                    Case 68 : report = {salesBy(", X.ProductID, X.ProductName")} ' day end without group
                    Case 69 : report = {salesBy(", X.VoucherDay")} ' daily report
                    Case 70 ' length of seating
                        report = {"SELECT H.LocationID AS LinkLoc, H.SerialNumber, H.VchNumber, H.TableName, H.NoOfPax, H.DateTimeIn, H.DateTimeOut, DATEDIFF(mi, H.DateTimeIn, H.DateTimeOut) AS Minutes " &
                                  "FROM SaleHeader AS H" & ofPeriod("H") & " ORDER BY H.LocationID, H.DateTimeIn"}
                    Case 71 ' units expiring in the period, at the location of their LocationCode
                        report = {"SELECT L.LocationID AS LinkLoc, C.ProductChildID, C.ProductID, P.ProductName, C.MfgDate, C.ExpDate FROM ProductChildMaster AS C INNER JOIN LocationMaster AS L " &
                                  "ON L.LocationCode = C.LocationCode LEFT JOIN ProductMaster AS P ON P.ProductID = C.ProductID WHERE " & inPeriod("C.ExpDate") & " AND " & atLocation("L.LocationID") &
                                  " ORDER BY L.LocationID, C.ExpDate"}
                    Case 82, 85 ' audits: reprinted bills, then cancelled lines
                        report = {"SELECT H.LocationID AS LinkLoc, H.SerialNumber, H.VchIDPrefix, H.VchNumber, H.VoucherDate, U.UserName, H.BillAmount, H.IsPrinted - 1 AS Reprints FROM SaleHeader AS H " &
                                  "LEFT JOIN UserMaster AS U ON U.UserID = H.UserID" & ofPeriod("H") & " AND H.IsPrinted > 1 ORDER BY H.LocationID, H.SerialNumber",
                            "SELECT H.LocationID AS LinkLoc, H.SerialNumber, H.VchNumber, D.SrlNo, D.ProductID, P.ProductName, D.Quantity, D.FinalSaleAmount, R.CancellationReasonName" & sale &
                                  " AND D.CancellationReasonID <> 0 ORDER BY H.LocationID, H.SerialNumber, D.SrlNo"}
                    Case 83 ' cash sheet
                        report = {"SELECT H.LocationID AS LinkLoc, H.VoucherDate, H.BatchID, U.UserName, M.MOPName, H.Opening, H.Closing FROM CashDrawerBalancing AS H INNER JOIN ModeOfPayment AS M " &
                                  "ON M.MOPID = H.MOPID LEFT JOIN UserMaster AS U ON U.UserID = H.UserID" & ofPeriod("H") & " ORDER BY H.LocationID, H.VoucherDate"}
                    Case 86 ' audit of masters: the change sets sent to each location
                        report = {"SELECT O.LocationID AS LinkLoc, O.ID, O.OutBoxXML, O.IsUploaded FROM OutBoxData AS O WHERE " & atLocation("O.LocationID") & " ORDER BY O.LocationID, O.ID"}
                    Case 90 ' replenishment: stock on hand beside what the period sold
                        report = {"SELECT X.LinkLoc, X.ProductID, P.ProductName, SUM(X.Stock) AS Stock, SUM(X.Sold) AS Sold FROM (SELECT S.LocationID AS LinkLoc, S.ProductID, S.Quantity AS Stock, " &
                                  "0 AS Sold FROM Stock AS S WHERE " & atLocation("S.LocationID") & " UNION ALL SELECT H.LocationID, D.ProductID, 0, D.Quantity" & sale & ") AS X " &
                                  "LEFT JOIN ProductMaster AS P ON P.ProductID = X.ProductID GROUP BY X.LinkLoc, X.ProductID, P.ProductName ORDER BY X.LinkLoc, P.ProductName"}
                    Case Else : report = {salesBy("")} ' 84 and 91: each location's totals
                End Select
                sets = {"SELECT L.LocationID AS LinkLoc, L.* FROM LocationDetail AS L WHERE " & atLocation("L.LocationID")}.Concat(report).ToArray()
            Case Else
                Throw New NotSupportedException("No preview query for report " & strTag)
        End Select
        ' The IDs go in last, so no text of theirs is read as a placeholder.
        Return String.Join("; ", sets).Replace("{H}", h).Replace("{D}", d).Replace("{P}", p).Replace("{S}", s).Replace("{I}", ids) & "; SELECT '" &
            Replace(strSessionID, "'", "''") & "' AS SessionID, '" & Replace(StationName, "'", "''") & "' AS StationName, '" &
            Replace(MainDateDisplayFormat, "'", "''") & "' AS DateFormat, '" & Replace(MainTimeDisplayFormat, "'", "''") & "' AS TimeFormat"
    End Function
End Class
