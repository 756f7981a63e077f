' Builds a text mode-of-payment summary report mixed with printer command codes from AssignCmd,
' then hands the finished string to MakePrintingFile. MOPSummary runs five SQL queries in a fixed
' order: the company header, the payment modes seen in the period, a pivoted per-user breakdown of
' payments by mode, sales per product group, and bill, quantity and SKU counts. The mode list has
' to come first because its names become the PIVOT column list and the select lists of the
' breakdown query. Layout reads class-level state such as iCol, HashTable4Print and the line-count
' and cut settings. The two update calls at the top run before any of that state is read.
Imports clsBusinessLogic
Imports clsGlobals
Imports System.Net.Mail
Imports Microsoft.PointOfService
Imports System.Drawing

Partial Public Class Printing

#Region "MOPSummary"
    ''' <summary>
    ''' Empty DateRptFrom or DateRptTo gives a report for the single day in ServerDate; when both
    ''' are given, the report covers the range between them, times included. MLReportLocation above
    ''' zero limits the figures to one location. A DisplayReportOfCurrentOperator of 57 or 1 limits
    ''' them to UserID. iReturnType and the ByRef strReturnString are only passed on to
    ''' MakePrintingFile.
    ''' </summary>
    Public Sub MOPSummary(ByVal strConString As String,
                          ByVal StationName As String,
                          ByVal ServerDate As String,
                          ByVal UserID As Integer,
                          ByVal MLReportLocation As Integer,
                          ByVal MLDefaultLocation As Integer,
                          ByVal DisplayReportOfCurrentOperator As Integer,
                          Optional ByVal DateRptFrom As String = "",
                          Optional ByVal DateRptTo As String = "",
                          Optional iReturnType As Integer = 0,
                          Optional ByRef strReturnString As String = "")

        Dim strBillPrint As String = ""
        Dim ds As DataSet = Nothing
        Dim dsTemp As DataSet = Nothing
        Dim strModeOfPayment As String = ""
        Dim strPaymentColumn As String = ""
        Dim strTemp As String = ""
        Dim strSelect As String = ""
        ' Fallback pivot column used when the period has no payments at all.
        Const strNoMOP As String = "Cash"
        Dim ctr As Integer = 0, ctr2 As Integer = 0
        Dim strLine As String = ""
        Dim strMOP As String = ""
        Dim strLocationID As String = ""
        Dim strBillPaymentLocationID As String = ""
        ' Holds each user's running payment total, is reset after every user, and is then reused
        ' for the group-summary total and the per-bill average.
        Dim dTotalMOPAmountSum As Double = 0
        Dim dOtherCharges As Double = 0
        Dim dDiscount As Double = 0
        Dim dRoundOff As Double = 0
        Dim strPaperSize As String = ""
        Dim strCaption As String = ""

        ' When True, the amount column gets 18% of the line width instead of 25%.
        Dim bCurrencyNoteDenoGTZERO As Boolean = False


        UpdateHashTable()
        ' strCaption is read right after this call, so the off switch is checked before any query
        ' runs.
        Call UpdatePrinterVariables(strPaperSize, strCaption, bCurrencyNoteDenoGTZERO, strConString, StationName, False)

        ' If Printing is turned off, then just return without printing
        If strCaption.ToLower = "[none]" Then Exit Sub

        strBillPrint = ""
        'line length with font used
        If iCol < 20 Then iCol = 20
        ' iCol was just raised to at least 20, so this dash rule and the column arithmetic below
        ' never work with a narrower width.
        strLine = New String("-"c, iCol)
        Try
            ' CInt rounds to even. For iCol = 42, 0.18*42 = 7.56 gives 8 and a name column of 42-9
            ' = 33. 0.25*42 = 10.5 gives 10 and a name column of 31.
            If bCurrencyNoteDenoGTZERO Then
                iAmountColumn = CInt(0.18 * iCol)
            Else
                iAmountColumn = CInt(0.25 * iCol)
            End If
            ' The extra 1 is the single space printed between the name and amount columns on every
            ' detail line.
            iProductNameColumn = iCol - (iAmountColumn + 1)

            ' The header always comes from MLDefaultLocation, not the report location, and
            ' '[NONE]' city, state or country values print as blank.
            strTemp = "SELECT CompanyName, StreetName AS Comp_Street, StreetNumber AS Comp_Street_No, LocalityName As Comp_Locality, Address1 AS Comp_Add1, Address2 AS Comp_Add2, Address3 AS Comp_Add3, (CASE WHEN CityName<>'[NONE]' THEN [CityName] ELSE '' END) AS Comp_City, (CASE WHEN StateName<>'[NONE]' THEN [StateName] ELSE '' END) AS Comp_State, (CASE WHEN CountryName<>'[NONE]' THEN [CountryName] ELSE '' END) AS Comp_Country, Pincode AS Comp_Pincode, Phone AS Comp_Phone, Email AS Comp_EMail, PanNo AS Comp_PANNo, CSTNo AS Comp_CSTNo, VATNO AS Comp_VatNo, ServiceTaxNo AS Comp_ServiceTaxNo FROM LocationDetail WHERE [LocationID]=" & MLDefaultLocation
            ds = clsDataAccess.ExecuteDataSet(strConString, strTemp, 600, False, False)

            strBillPrint = strBillPrint & AddCompanyANDAddress(ds, "CompanyName", "", True, Command.Center, 0)

            ' These filters use alias H, which every branch of the mode-list query gives to its
            ' header table.
            If MLReportLocation > 0 Then
                strLocationID = " AND H.LocationID=" & MLReportLocation
            Else
                strLocationID = ""
            End If
            ' Adds a user filter on top of any location filter.
            If (DisplayReportOfCurrentOperator = 57 Or DisplayReportOfCurrentOperator = 1) Then
                strLocationID = strLocationID & " AND H.UserID = " & UserID
            End If

            Dim strToday As String = ""
            ' If either bound is missing, the day is matched by converting VoucherDate with style
            ' 111 (yyyy/mm/dd), which drops the time. It is then compared to ServerDate read with
            ' style 102. Quotes in the date strings are doubled so they stay inside the SQL
            ' literal.
            If DateRptFrom = "" Or DateRptTo = "" Then
                strToday = " CONVERT(DATETIME, CONVERT(VARCHAR, H.VoucherDate, 111), 102) = CONVERT(DateTime, '" & Replace(ServerDate, "'", "''") & "', 102) "
            Else
                strToday = " H.VoucherDate BETWEEN CONVERT(DateTime, '" & Replace(DateRptFrom, "'", "''") & "', 102) AND CONVERT(DateTime, '" & Replace(DateRptTo, "'", "''") & "', 102) "
            End If
            ' Collects distinct mode names from non-tip sale payments, sale return payments and
            ' sale order payments. Tip sale payments are listed separately as 'TIP in ' plus the
            ' mode name, so tips get their own pivot columns.
            strTemp = "SELECT DISTINCT M.MOPName FROM (SELECT DISTINCT P.MOPID FROM SaleHeader AS H INNER JOIN SalePayment AS P ON H.SerialNumber = P.SerialNumber WHERE " & strToday & strLocationID & " AND P.IsTIP = 0 UNION ALL SELECT DISTINCT P.MOPID FROM SaleReturnHeader AS H INNER JOIN SaleReturnPayment AS P ON H.SerialNumber = P.SerialNumber WHERE " & strToday & strLocationID & " UNION ALL SELECT DISTINCT P.MOPID FROM SaleOrderHeader AS H INNER JOIN SaleOrderPayment AS P ON H.SerialNumber = P.SerialNumber WHERE " & strToday & strLocationID & ") AS X INNER JOIN ModeOfPayment AS M ON M.MOPID = X.MOPID UNION ALL SELECT DISTINCT 'TIP in ' + M.MOPName FROM SaleHeader AS H INNER JOIN SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID ON H.SerialNumber = P.SerialNumber WHERE " & strToday & strLocationID & " AND P.IsTIP = 1"
            dsTemp = clsDataAccess.ExecuteDataSet(strConString, strTemp, 600, False, False)

            ' With no modes found, a single Cash column is used so the PIVOT IN list below is
            ' never empty, which SQL Server would reject.
            If dsTemp.Tables(0).Rows.Count > 0 Then
                For ctr = 0 To dsTemp.Tables(0).Rows.Count - 1
                    ' Each name is bracket-quoted with any ']' doubled, so names with spaces or
                    ' brackets stay valid identifiers. The three lists are built in the same
                    ' order, one entry per mode.
                    strModeOfPayment = strModeOfPayment & IIf(strModeOfPayment.Length > 0, ", ISNULL([", "ISNULL([").ToString & dsTemp.Tables(0).Rows(ctr).Item(0).ToString.Replace("]", "]]") & "], 0) AS [" & dsTemp.Tables(0).Rows(ctr).Item(0).ToString.Replace("]", "]]") & "]"
                    strPaymentColumn = strPaymentColumn & IIf(strPaymentColumn.Length > 0, ", ISNULL(sum(X.[", "ISNULL(sum(X.[").ToString & dsTemp.Tables(0).Rows(ctr).Item(0).ToString.Replace("]", "]]") & "]), 0) AS [" & dsTemp.Tables(0).Rows(ctr).Item(0).ToString.Replace("]", "]]") & "]"
                    strMOP = strMOP & IIf(strMOP.Length > 0, ", [", "[").ToString & dsTemp.Tables(0).Rows(ctr).Item(0).ToString.Replace("]", "]]") & "]"
                Next ctr
            Else
                strModeOfPayment = "ISNULL([" & strNoMOP & "], 0) AS [" & strNoMOP & "]"
                strPaymentColumn = "ISNULL(sum(X.[" & strNoMOP & "]), 0) AS [" & strNoMOP & "]"
                strMOP = "[Cash]"
            End If

            ' The filters are rebuilt for two aliases: SH for the per-user aggregate subqueries
            ' and H for the payment rows they are joined to.
            If MLReportLocation > 0 Then
                strLocationID = " AND SH.LocationID=" & MLReportLocation
                strBillPaymentLocationID = " AND H.LocationID=" & MLReportLocation
            Else
                strLocationID = ""
                strBillPaymentLocationID = ""
            End If
            If (DisplayReportOfCurrentOperator = 57 Or DisplayReportOfCurrentOperator = 1) Then
                strLocationID = strLocationID & " AND SH.UserID = " & UserID
                strBillPaymentLocationID = strBillPaymentLocationID & " AND H.UserID = " & UserID
            End If

            Dim strTodayForBillingForPayments As String = ""

            ' Same single-day versus range rule as before, written once for each alias.
            If DateRptFrom = "" Or DateRptTo = "" Then
                strToday = " CONVERT(DATETIME, CONVERT(VARCHAR, SH.VoucherDate, 111), 102) = CONVERT(DateTime, '" & Replace(ServerDate, "'", "''") & "', 102) "
                strTodayForBillingForPayments = " CONVERT(DATETIME, CONVERT(VARCHAR, H.VoucherDate, 111), 102) = CONVERT(DateTime, '" & Replace(ServerDate, "'", "''") & "', 102) "
            Else
                strToday = " SH.VoucherDate BETWEEN CONVERT(DateTime, '" & Replace(DateRptFrom, "'", "''") & "', 102) AND CONVERT(DateTime, '" & Replace(DateRptTo, "'", "''") & "', 102) "
                strTodayForBillingForPayments = " H.VoucherDate BETWEEN CONVERT(DateTime, '" & Replace(DateRptFrom, "'", "''") & "', 102) AND CONVERT(DateTime, '" & Replace(DateRptTo, "'", "''") & "', 102) "
            End If

            ' Section title in bold, then the printer is switched back to normal left-aligned
            ' text.
            strBillPrint = strBillPrint & vbCrLf & AssignCmd(Command.Bold, False, True) & "MOP Summary" & vbCrLf & vbCrLf & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)

            ' Four branches each give one row per user and mode: sales, sale tips (named 'TIP in
            ' ...'), sale returns (multiplied by -1 so they subtract) and sale orders. Temp holds
            ' one row per user, so MAX(Temp.x) just carries that user's totals through the GROUP
            ' BY. PIVOT turns each mode into a column, and the outer query sums across transaction
            ' types to one row per user. The print loop depends on this column order: UserName,
            ' UserID, Total, the mode columns, Tip Total, DiscountFinal, OtherDiscount, RoundOff,
            ' OtherCharges.
            strSelect = "select X.UserName, X.UserID,sum(X.Total) as Total, " & strPaymentColumn & ", sum(X.TIPTotal) as [Tip Total],sum(X.DiscountFinal) as DiscountFinal, SUM(X.OtherDiscount) As OtherDiscount, sum(X.ROAmt) as RoundOff, sum(X.OtherCharges)as OtherCharges From (" &
                        "SELECT TransactionType, UserName, UserID, SUM(BillAmount) AS Total, SUM(TIPAmount) AS TIPTotal, " & strModeOfPayment & ", SUM(DiscountFinal) AS DiscountFinal, SUM(OtherDiscount) As OtherDiscount, SUM(ROAmt) AS ROAmt, SUM(OtherCharges) AS OtherCharges " &
                        "FROM " &
                        "(" &
                            "SELECT 'Sale' AS TransactionType, U.UserName, U.UserID, MAX(Temp.BillAmount) AS BillAmount, 0 AS TIPAmount, MAX(Temp.DiscountFinal) AS DiscountFinal, MAX(Temp.OtherDiscount) AS OtherDiscount, MAX(Temp.ROAmt) AS ROAmt, MAX(Temp.OtherCharges) AS OtherCharges, M.MOPName, SUM(P.Amount - P.ReturnAmount) AS MOPAmount " &
                            "FROM " &
                            "((SaleHeader AS H INNER JOIN (SELECT SH.UserID, SUM(SH.BillAmount) AS BillAmount, SUM(D.DiscountFinal) As DiscountFinal, 0 AS OtherDiscount, SUM(SH.RoundOffAmt) AS ROAmt, 0 AS OtherCharges FROM SaleHeader AS SH INNER JOIN (SELECT SerialNumber, SUM(DiscountFinal) AS DiscountFinal FROM SaleDetail GROUP BY SerialNumber) AS D ON SH.SerialNumber = D.SerialNumber WHERE " & strToday & strLocationID & " GROUP BY UserID) AS Temp ON Temp.UserID = H.UserID) LEFT JOIN UserMaster AS U ON U.UserID = H.UserID) INNER JOIN (SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID) ON H.SerialNumber = P.SerialNumber " &
                            "WHERE " & strTodayForBillingForPayments & strBillPaymentLocationID & " AND P.IsTIP = 0 " &
                            "GROUP BY U.UserName, U.[UserID], M.MOPName " &
                            "UNION ALL " &
                            "SELECT 'Sale' AS TransactionType, U.UserName, U.UserID, 0 AS BillAmount, MAX(Temp.TIPAmount) AS TIPAmount, 0 AS DiscountFinal, 0 AS OtherDiscount, 0 AS ROAmt, 0 AS OtherCharges, 'TIP in ' + M.MOPName AS MOPName, SUM(P.Amount - P.ReturnAmount) AS MOPAmount " &
                            "FROM " &
                            "((SaleHeader AS H INNER JOIN (SELECT SH.UserID, SUM(SP.Amount - SP.ReturnAmount) AS TIPAmount FROM SaleHeader AS SH INNER JOIN SalePayment AS SP ON SH.SerialNumber = SP.SerialNumber WHERE " & strToday & strLocationID & " AND SP.IsTIP = 1 GROUP BY UserID) AS Temp ON Temp.UserID = H.UserID) LEFT JOIN UserMaster AS U ON U.UserID = H.UserID) INNER JOIN (SalePayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID) ON H.SerialNumber = P.SerialNumber " &
                            "WHERE " & strTodayForBillingForPayments & strBillPaymentLocationID & " AND P.ISTIP = 1 " &
                            "GROUP BY U.UserName, U.[UserID], M.MOPName " &
                            "UNION ALL " &
                            "SELECT 'Sale Return' AS TransactionType, U.UserName, U.UserID, MAX(Temp.BillAmount)*-1 AS BillAmount, 0 AS TIPAmount, MAX(Temp.DiscountFinal)*-1 AS DiscountFinal, MAX(Temp.OtherDiscount)*-1 AS OtherDiscount, MAX(Temp.ROAmt)*-1 AS ROAmt, MAX(Temp.OtherCharges)*-1 AS OtherCharges, M.MOPName, SUM(P.Amount - P.ReturnAmount)*-1 AS MOPAmount " &
                            "FROM " &
                            "((SaleReturnHeader AS H INNER JOIN (SELECT SH.UserID, SUM(SH.BillAmount) AS BillAmount, SUM(D.DiscountFinal) As DiscountFinal, 0 AS OtherDiscount, SUM(SH.RoundOffAmt) AS ROAmt, 0 AS OtherCharges FROM SaleReturnHeader AS SH INNER JOIN (SELECT SerialNumber, SUM(DiscountFinal) AS DiscountFinal FROM SaleReturnDetail GROUP BY SerialNumber) AS D ON SH.SerialNumber = D.SerialNumber WHERE " & strToday & strLocationID & " GROUP BY UserID) AS Temp ON Temp.UserID = H.UserID) LEFT JOIN UserMaster AS U ON U.UserID = H.UserID) INNER JOIN (SaleReturnPayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID) ON H.SerialNumber = P.SerialNumber " &
                            "WHERE " & strTodayForBillingForPayments & strBillPaymentLocationID &
                            " GROUP BY U.UserName, U.[UserID], M.MOPName " &
                            "UNION ALL " &
                            "SELECT 'Sale Order' AS TransactionType, U.UserName, U.UserID, MAX(Temp.BillAmount) AS BillAmount, 0 AS TIPAmount, MAX(Temp.DiscountFinal) AS DiscountFinal, MAX(Temp.OtherDiscount) AS OtherDiscount, MAX(Temp.ROAmt) AS ROAmt, MAX(Temp.OtherCharges) AS OtherCharges, M.MOPName, SUM(P.Amount - P.ReturnAmount) AS MOPAmount " &
                            "FROM " &
                            "((SaleOrderHeader AS H INNER JOIN (SELECT SH.UserID, SUM(P.Pmnt) AS BillAmount, SUM(D.DiscountFinal) As DiscountFinal, 0 AS OtherDiscount, SUM(SH.RoundOffAmt) AS ROAmt, 0 AS OtherCharges FROM (SaleOrderHeader AS SH INNER JOIN " &
                            "(SELECT SerialNumber, SUM(DiscountFinal) AS DiscountFinal FROM SaleOrderDetail GROUP BY SerialNumber) AS D ON SH.SerialNumber = D.SerialNumber ) INNER JOIN " &
                            "(SELECT SUM(Amount - ReturnAmount) AS Pmnt, SerialNumber FROM SaleOrderPayment GROUP BY SerialNumber) AS P ON SH.SerialNumber = P.SerialNumber " &
                            "WHERE " & strToday & strLocationID & " GROUP BY UserID) AS Temp ON Temp.UserID = H.UserID) LEFT JOIN UserMaster AS U ON U.UserID = H.UserID) INNER JOIN (SaleOrderPayment AS P INNER JOIN ModeOfPayment AS M ON M.MOPID = P.MOPID) ON H.SerialNumber = P.SerialNumber " &
                            "WHERE " & strTodayForBillingForPayments & strBillPaymentLocationID & " " &
                            "GROUP BY U.UserName, U.[UserID], M.MOPName" &
                            ") AS X PIVOT (SUM (MOPAmount) FOR MOPName IN ( " & strMOP & ")) AS Pvt GROUP BY UserName, [UserID], TransactionType, " & strMOP & ") as X group by X.UserName, X.UserID"
            ds = clsDataAccess.ExecuteDataSet(strConString, strSelect, 600, False, False)

            ' A single-day report prints only the date, while a range prints the date and time of
            ' both ends.
            If DateRptFrom = "" Or DateRptTo = "" Then
                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & "MOP Summary for: " & Format(CultureDate(ServerDate), HashTable4Print(Key.FormatDate)) & vbCrLf & vbCrLf
            Else
                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & "MOP Summary From: " & Format(CultureDate(DateRptFrom), HashTable4Print(Key.FormatDate)) & " " & Format(CultureDate(DateRptFrom), HashTable4Print(Key.FormatTime)) & " to " & Format(CultureDate(DateRptTo), HashTable4Print(Key.FormatDate)) & " " & Format(CultureDate(DateRptTo), HashTable4Print(Key.FormatTime)) & vbCrLf & vbCrLf
            End If
            With ds.Tables(0)
                If .Rows.Count > 0 Then
                    ' One block per user, with a blank line between blocks.
                    For ctr2 = 0 To .Rows.Count - 1
                        If ctr2 > 0 Then
                            strBillPrint = strBillPrint & vbCrLf
                        End If
                        strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & "MOP Summary: " & .Rows(ctr2).Item("UserName").ToString & vbCrLf
                        ' Discount, other charges and round-off add up across all users and are
                        ' printed later under the group summary, not per user.
                        dDiscount = dDiscount + Val(.Rows(ctr2).Item("OtherDiscount")) + Val(.Rows(ctr2).Item("DiscountFinal"))
                        dOtherCharges = dOtherCharges + Val(.Rows(ctr2).Item("OtherCharges"))
                        dRoundOff = dRoundOff + Val(.Rows(ctr2).Item("RoundOff"))

                        ' With n modes the table has n+8 columns, so this loop covers indexes 3 to
                        ' n+3: the n mode columns plus Tip Total. For n = 2 there are 10 columns;
                        ' 3 and 4 are modes and 5 is Tip Total. Zero amounts are left off.
                        For ctr = 3 To .Columns.Count - 5
                            If Val(.Rows(ctr2).Item(ctr)) <> 0 Then
                                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & PadCharacter(Strings.Left(.Columns(ctr).Caption.ToString, iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                                strBillPrint = strBillPrint & PadCharacter(IIf(ctr <> 0, Format(.Rows(ctr2).Item(ctr), HashTable4Print(Key.FormatAmount)), .Rows(ctr2).Item(ctr)).ToString, iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                                ' Tip Total is printed but kept out of the user's total; tips
                                ' already counted in 'TIP in' mode columns are included.
                                If ctr <> .Columns.Count - 5 Then
                                    dTotalMOPAmountSum = dTotalMOPAmountSum + Val(.Rows(ctr2).Item(ctr))
                                End If
                            End If
                        Next ctr

                        strBillPrint = strBillPrint & AssignCmd(Command.Bold, False, True) & PadCharacter("Total", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        ' After the loop, ctr equals Columns.Count-4, which is not zero, so the
                        ' formatted sum is printed. IIf evaluates both branches, and that index is
                        ' the DiscountFinal column, so the unused branch still reads a valid
                        ' column.
                        strBillPrint = strBillPrint & PadCharacter(IIf(ctr <> 0, Format(dTotalMOPAmountSum, HashTable4Print(Key.FormatAmount)), .Rows(ctr2).Item(ctr)).ToString, iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        ' Reset so the next user, and later the group section, start from zero.
                        dTotalMOPAmountSum = 0
                    Next ctr2
                End If
            End With

            ' strToday is a predicate, so it sits in CASE WHEN: lines outside the period add 0
            ' instead of being removed. strLocationID starts with ' AND SH.', so it extends the
            ' join's ON condition. With IncludeInRate = 1 a line counts as SaleRate*Quantity;
            ' otherwise TaxAmount is added, so rate 100, quantity 2, tax 18 gives 218. Return
            ' lines are negated.
            strSelect = "SELECT G.ProductGroupName,G.ProductGroupID, SUM(Today) AS Today " &
                        "FROM " &
                        "(SELECT D.ProductID, (CASE WHEN " & strToday & " " &
                        "THEN (Case When D.IncludeInRate=1 Then D.SaleRate*D.Quantity Else (D.SaleRate*D.Quantity)+D.TaxAmount End) ELSE 0 END) AS Today, (Case When D.IncludeInRate=1 Then D.SaleRate*D.Quantity Else (D.SaleRate*D.Quantity)+D.TaxAmount End) As FinalSaleAmount  " &
                        "FROM SaleHeader AS SH INNER JOIN SaleDetail AS D ON D.SerialNumber = SH.SerialNumber " & strLocationID &
                        " UNION ALL " &
                        "SELECT D.ProductID, (CASE WHEN " & strToday & " " &
                        "THEN (Case When D.IncludeInRate=1 Then D.SaleRate*D.Quantity Else (D.SaleRate*D.Quantity)+D.TaxAmount End) ELSE 0 END)*-1 AS Today, (Case When D.IncludeInRate=1 Then D.SaleRate*D.Quantity Else (D.SaleRate*D.Quantity)+D.TaxAmount End) As FinalSaleAmount FROM SaleReturnHeader AS SH INNER JOIN SaleReturnDetail AS D ON D.SerialNumber = SH.SerialNumber " & strLocationID & ") AS X " &
                        "INNER JOIN " &
                        "(ProductMaster AS P INNER JOIN ProductGroupMaster AS G ON G.ProductGroupID = P.ProductGroupID) ON P.ProductID = X.ProductID GROUP BY G.ProductGroupName, G.ProductGroupID ORDER BY G.ProductGroupName"
            ' Rows come back one per product group, sorted by group name.
            ds = clsDataAccess.ExecuteDataSet(strConString, strSelect, 600, False, False)

            strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & strLine & vbCrLf
            ' Pads so 'Amount' ends at column iCol: for iCol = 40 that is 40-19 = 21 spaces. The
            ' floor of 20 keeps the Space argument from going negative.
            strBillPrint = strBillPrint & "Group Summary" & Space(iCol - ("Group Summary".Length + "Amount".Length)) & "Amount" & vbCrLf
            With ds.Tables(0)
                For ctr = 0 To .Rows.Count - 1
                    ' Groups that net to zero are skipped, and the running total only adds the
                    ' groups that are printed.
                    If Val(.Rows(ctr).Item("Today")) <> 0 Then
                        strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & PadCharacter(Strings.Left(ds.Tables(0).Rows(ctr).Item("ProductGroupName").ToString, iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight)
                        strBillPrint = strBillPrint & " " & PadCharacter(Format(ds.Tables(0).Rows(ctr).Item("Today"), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        dTotalMOPAmountSum = dTotalMOPAmountSum + Val(.Rows(ctr).Item("Today"))
                    End If
                Next ctr

                ' The net item total across all printed groups.
                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & PadCharacter(Strings.Left("Item Total", iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strBillPrint = strBillPrint & PadCharacter(Format(dTotalMOPAmountSum, HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                ' Discount, other charges and round-off print as absolute values, since returns
                ' can make their sums negative. The total below still uses their signed values.
                If dDiscount <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter(Strings.Left("Discount", iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(Math.Abs(dDiscount), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If
                If dOtherCharges <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter(Strings.Left("Other Charges", iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(Math.Abs(dOtherCharges), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If
                If dRoundOff <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter(Strings.Left("Round Off", iProductNameColumn), iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(Math.Abs(dRoundOff), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                ' For items 1000, other charges 20, discount 50 and round-off -0.4, the total is
                ' 1000 + 20 - 50 - 0.4 = 969.6. Sales/Bill later reuses this value.
                dTotalMOPAmountSum = dTotalMOPAmountSum + dOtherCharges - dDiscount + dRoundOff
                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & PadCharacter("Total", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strBillPrint = strBillPrint & PadCharacter(Format(dTotalMOPAmountSum, HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End With

            ' Bill count and quantity come from scalar subqueries on SaleHeader, and SKU is the
            ' number of distinct products in sale lines, so returns and orders are not counted. An
            ' aggregate with no GROUP BY always returns exactly one row, which makes Rows(0) below
            ' safe.
            strSelect = "Select (Select Count(SH.SerialNumber) from SaleHeader SH Where " & strToday & strLocationID & " ) as TotalBills, 0 as WorkingDays, (Select isNull(Sum(SH.QtyTotal),0) from SaleHeader SH Where " & strToday & strLocationID & ") as QtyTotal, Count(distinct SD.ProductID) as SKU from SaleHeader SH inner Join SaleDetail SD on SH.SerialNumber = SD.SerialNumber Where " & strToday & strLocationID
            ds = clsDataAccess.ExecuteDataSet(strConString, strSelect, 600, False, False)
            With ds.Tables(0)

                ' Blank lines before the statistics block, as many as the class setting asks for.
                For ctr = 0 To iNoOfLinesBeforePrint - 1
                    strBillPrint = strBillPrint & vbCrLf
                Next ctr

                ctr = 0

                strBillPrint = strBillPrint & AssignCmd(Command.None, True, False) & strLine & vbCrLf

                ' Counts go through the amount format string, like the amounts above.
                If Val(.Rows(0).Item("TotalBills")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Total Bills", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight)
                    strBillPrint = strBillPrint & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(.Rows(0).Item("TotalBills"), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If


                If Val(.Rows(0).Item("WorkingDays")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Working Days", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(.Rows(0).Item("WorkingDays"), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                ' Uses the net total from the group section: 969.6 over 12 bills prints 80.8. Both
                ' checks keep this from dividing by zero or printing a zero average.
                If Val(.Rows(0).Item("TotalBills")) <> 0 And dTotalMOPAmountSum <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Sales/Bill", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(dTotalMOPAmountSum / Val(.Rows(0).Item("TotalBills")), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                If Val(.Rows(0).Item("QtyTotal")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Total Qty", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(.Rows(0).Item("QtyTotal"), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                ' Guarded on both counts so a division by zero cannot happen.
                If Val(.Rows(0).Item("TotalBills")) <> 0 And Val(.Rows(0).Item("QtyTotal")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Qty/Bill", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(Val(.Rows(0).Item("QtyTotal")) / Val(.Rows(0).Item("TotalBills")), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                If Val(.Rows(0).Item("SKU")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("Total SKU", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(.Rows(0).Item("SKU"), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

                ' SKU/Bill divides the distinct-product count by the bill count, again only when
                ' both are non-zero.
                If Val(.Rows(0).Item("SKU")) <> 0 And Val(.Rows(0).Item("TotalBills")) <> 0 Then
                    strBillPrint = strBillPrint & PadCharacter("SKU/Bill", iProductNameColumn, Space(1), FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strBillPrint = strBillPrint & PadCharacter(Format(Val(.Rows(0).Item("SKU")) / Val(.Rows(0).Item("TotalBills")), HashTable4Print(Key.FormatAmount)), iAmountColumn, Space(1), FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                End If

            End With


            ' Trailing blank lines, as many as the class setting asks for.
            For ctr = 0 To iNoOfLinesAfterPrint - 1
                strBillPrint = strBillPrint & vbCrLf
            Next ctr
            ' The footer is printed bold and right-aligned, then the printer is set back to normal
            ' left-aligned text so later output starts in the default state.
            strBillPrint = strBillPrint & vbCrLf & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.Right, False, False) & "Printed On " & Format(Date.Now, HashTable4Print(Key.FormatDate)) & " " & Format(Date.Now, HashTable4Print(Key.FormatTime)) & vbCrLf & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
            ' A cut command is added only when paper cutting is on and the device type is 212.
            If bCutPaper AndAlso iDeviceType = 212 Then strBillPrint = strBillPrint & AssignCmd(Command.Cut, False, False)

            ' Sends the assembled text to the temporary printer name, along with the caller's
            ' return type and return string.
            MakePrintingFile(StationName, strBillPrint, strTempPrinterName, 10, "MOP", 0, "", "", Nothing, iReturnType, strReturnString)

        Catch ex As Exception
            ' Any failure in a query or while formatting ends up here before MakePrintingFile is
            ' reached, so no partial report is sent and only the message is shown.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try

    End Sub
#End Region

End Class
