' Builds plain-text receipt-printer reports and hands each finished string to MakePrintingFile: a
' per-product sales report for one day or a date range, and a per-product report of stock on hand.
' Each report sub reloads print settings and stops when the destination port is "[none]". It then
' queries SQL Server and appends a company header, title, print date, a caption row, one padded
' row per product, a totals row and trailing lines. The caption functions set the shared
' column-width fields from iCol, so they must run before any product row is padded. Errors are
' caught and shown through DisplayMessage rather than raised to the caller.
Imports Microsoft.PointOfService
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Drawing.Printing
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data

Partial Public Class Printing

#Region "Common Print Variables"


#End Region

#Region "Sale Report"

    ''' <summary>
    ''' Builds a four-column Sr/Particulars/Debit/Credit caption and overwrites the shared column
    ''' widths as a side effect. The product column takes whatever is left after the other three
    ''' columns and three separator spaces. For example, with iCol 100 and not condensed, the widths
    ''' are 4, 25 and 25, so the product column is 100 - 57 = 43.
    ''' </summary>
    Private Function VoucherCaption(ByVal ideviceType As Integer, ByVal IsCondensed As Boolean) As String
        Dim StrCaption As String = ""

        If IsCondensed Then
            iSrlNumberColumn = 0.036 * iCol
            iAmountColumn = 0.14 * iCol
            iPriceColumn = 0.14 * iCol
        Else
            iSrlNumberColumn = 0.04 * iCol
            iAmountColumn = 0.25 * iCol
            iPriceColumn = 0.25 * iCol
        End If
        iProductNameColumn = iCol - (iSrlNumberColumn + iAmountColumn + iPriceColumn + 3)

        StrCaption = AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
        StrCaption &= AssignCmd(Command.Bold, False, True) & PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        StrCaption &= AssignCmd(Command.Bold, False, True) & PadCharacter("Particulars", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        StrCaption &= AssignCmd(Command.Bold, False, True) & PadCharacter("Debit", iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        StrCaption &= AssignCmd(Command.Bold, False, True) & PadCharacter("Credit", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "

        ' Ends by resetting to normal, left-aligned text so the lines that follow are not printed
        ' bold.
        StrCaption &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)

        Return StrCaption
    End Function

#End Region

#Region "Pos Caption"


    ''' <summary>
    ''' Prints sales grouped by product. Serverdate selects a single day unless both DateRptFrom and
    ''' DateRptTo are given. iReturnType and strReturnString are passed unchanged to
    ''' MakePrintingFile.
    ''' </summary>
    Public Sub SaleReportPosPrint(ByVal strConString As String, ByVal StationName As String, ByVal UserID As Integer, ByVal MLReportLocation As Integer, ByVal DisplayReportOfCurrentOperator As Integer, ByVal Serverdate As String, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, Optional ByVal DateRptFrom As String = "", Optional ByVal DateRptTo As String = "", Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")
        Dim dsPrint As DataSet = Nothing
        Dim iLoop As Integer = 0
        Dim PrinterName As String = ""
        Dim CmdList As String
        Dim iProductCount As Integer
        Dim strLocationWhere As String
        Dim dsLocation As DataSet
        Dim strLine As String
        Dim dTotalSaleAmt, dTotalQty As Double
        dTotalSaleAmt = 0 : dTotalQty = 0

        Dim strPrinterVal As String
        Dim bIsCondensed As Boolean = False

        Dim strSourcePort As String = ""
        Dim strDestinationPort As String = ""
        Dim strEcho As String = ""
        strPrinterVal = ""
        strEcho = ""
        ' Runs before any HashTable4Print lookup below, which reads the date, time, quantity and
        ' amount formats.
        UpdateHashTable()
        ' Supplies the destination port checked next and the condensed flag that later picks the
        ' narrower column widths.
        UpdatePrinterVariables(strSourcePort, strDestinationPort, bIsCondensed, strConString, StationName, False)

        ' The comparison ignores case; with no destination, nothing is queried or printed.
        If strDestinationPort.ToLower = "[none]" Then Exit Sub

        strDevice = ""
        ' Widths of at least 17 columns keep the percentage-based column widths usable. strLine is
        ' a dash rule spanning the full width.
        If iCol < 17 Then iCol = 17
        strLine = New String("-", iCol)

        Try
            ' A location of 0 or less leaves the report across all locations.
            If MLReportLocation > 0 Then strLocationWhere = " AND H.LocationID=" & MLReportLocation Else strLocationWhere = ""
            ' When the flag is 57 or 1, only sales recorded under the given UserID are counted.
            If DisplayReportOfCurrentOperator = 57 Or DisplayReportOfCurrentOperator = 1 Then strLocationWhere &= " AND H.UserID = " & UserID
            Dim DateWhere As String = ""
            ' If either range bound is empty, the report covers a single day. Style 111 turns
            ' VoucherDate into a yyyy/mm/dd string, dropping the time, so every voucher on that
            ' date matches Serverdate. Single quotes are doubled so the value stays inside the SQL
            ' literal.
            If DateRptFrom = "" OrElse DateRptTo = "" Then
                DateWhere = " CONVERT(DATETIME, CONVERT(VARCHAR, H.VoucherDate, 111), 102) = CONVERT(DateTime, '" & Replace(Serverdate, "'", "''") & "', 102) "
            Else
                ' BETWEEN includes both ends, so vouchers stamped exactly at DateRptFrom or
                ' DateRptTo are counted.
                DateWhere = " H.VoucherDate BETWEEN CONVERT(DateTime, '" & Replace(DateRptFrom, "'", "''") & "', 102) AND CONVERT(DateTime, '" & Replace(DateRptTo, "'", "''") & "', 102) "
            End If


            ' The inner query sums quantity and final amount per product, bill line and rate,
            ' skipping lines whose final amount is zero. Quantities for SaleType 5 and 6 count as
            ' 0 while their amounts still add in. The outer query re-sums per product and MenuID,
            ' so one product sold under two menus prints as two rows. Rows are sorted by print
            ' name, and every row carries the location's company fields for the header.
            strQuery = "SELECT L.CompanyName, L.StreetNumber AS Comp_Street_No, Street.StreetName AS Comp_Street, Locality.LocalityName As Comp_Locality, L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2,L.Address3 AS Comp_Add3,(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, (CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, (CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, L.Pincode AS Comp_Pincode, L.Phone AS Comp_Phone, L.Email AS Comp_Email, L.PanNo AS Comp_PanNo, L.CSTNo AS Comp_CSTNo, L.VATNO AS Comp_VatNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, SD.ProductID, SD.PrintName AS ProductName, SD.MenuID, SUM(SD.Quantity) AS Quantity, SUM(SD.Saleamt) AS SaleAmt FROM (SaleHeader AS H LEFT JOIN LocationDetail AS L ON H.LocationID = L.LocationID) INNER JOIN (SELECT D.ProductID, D.SerialNumber, PD.PrintName, D.MenuID, SUM(CASE WHEN D.SaleType <> 5 AND D.SaleType <> 6 THEN D.Quantity ELSE 0 END) AS Quantity, SUM(D.FinalSaleAmount) AS SaleAmt FROM SaleDetail AS D INNER JOIN ProductDetail AS PD ON D.ProductID = PD.ProductID WHERE D.FinalSaleamount <> 0 " & _
                 " GROUP BY D.ProductID, PD.PrintName, D.MenuID, D.FinalSaleRate, D.SerialNumber) AS SD ON H.SerialNumber=SD.SerialNumber INNER JOIN StreetMaster AS Street ON L.StreetID = Street.StreetID INNER JOIN LocalityMaster As Locality ON Locality.LocalityID = L.LocalityID WHERE " & DateWhere & strLocationWhere & " GROUP BY L.CompanyName, L.Address1, L.Address2, L.Address3, L.CityName, L.StateName, L.CountryName, L.Pincode, L.Phone, L.Email, L.PanNo, L.CSTNo, L.VATNO, L.ServiceTaxNo, SD.ProductID, SD.PrintName, SD.MenuID, L.StreetNumber, Street.StreetName, Locality.LocalityName ORDER BY SD.PrintName"

            dsPrint = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            Dim dtPrint As DataTable = dsPrint.Tables(0)

            ' No matching sales means the sub exits without printing and without any message.
            If dtPrint.Rows.Count < 1 Then Exit Sub
            'For ilineBefore
            For ilineBefore As Integer = 0 To iNoOfLinesBeforePrint - 1
                ' One blank line is added for each iNoOfLinesBeforePrint; zero or a negative value
                ' adds none.
                strPrinterVal &= vbCrLf
            Next ilineBefore

            iLoop = 0
            'Centered
            strPrinterVal &= AddCompanyANDAddress(dsPrint, "CompanyName", "", True, Command.Center, 0)

            'line 
            If DateRptFrom = "" OrElse DateRptTo = "" Then
                ' The single-day title shows only the date, formatted with the shared date format.
                strPrinterVal &= vbCrLf & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Sale Report For:" & Format(CultureDate(Serverdate), HashTable4Print(Key.FormatDate)) & vbCrLf & vbCrLf
            Else
                ' The range title shows both the date and the time of each end of the range.
                strPrinterVal &= vbCrLf & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Sale Report From:" & Format(CultureDate(DateRptFrom), HashTable4Print(Key.FormatDate)) & " " & Format(CultureDate(DateRptFrom), HashTable4Print(Key.FormatTime)) & " to " & Format(CultureDate(DateRptTo), HashTable4Print(Key.FormatDate)) & " " & Format(CultureDate(DateRptTo), HashTable4Print(Key.FormatTime)) & vbCrLf & vbCrLf
            End If

            'line 
            strPrinterVal &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strLine & vbCrLf

            'print date left and time right
            strPrinterVal &= AssignCmd(Command.None, True, False) & "Print Date: " & Format(Date.Now, MainDateBillFormat) & " Time: " & Format(Date.Now, MainTimeDisplayFormat) & vbCrLf


            ' SaleReportPosCaption must be called here, before the product loop, because it sets
            ' iQtyColumn, iAmountColumn and iProductNameColumn, which the rows and totals use for
            ' padding.
            strPrinterVal &= AssignCmd(Command.None, True, False) & strLine & vbCrLf & SaleReportPosCaption(iDeviceType, bIsCondensed) & vbCrLf & AssignCmd(Command.None, True, False) & strLine & vbCrLf


            'Item Wise Display of Sales
            For iProductCount = 0 To dtPrint.Rows.Count - 1
                ' Left truncates long names to the column width so the quantity and amount stay
                ' aligned. Numbers are padded on the left so they line up at the right edge.
                strPrinterVal &= PadCharacter(Left(dtPrint.Rows(iProductCount).Item("ProductName").ToString, iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strPrinterVal &= PadCharacter(Format(dtPrint.Rows(iProductCount).Item("Quantity"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                strPrinterVal &= PadCharacter(Format(dtPrint.Rows(iProductCount).Item("SaleAmt"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                'Storing Values of Sale Qty & Sale Amount
                dTotalSaleAmt += Val(dtPrint.Rows(iProductCount).Item("SaleAmt"))
                ' Totals are summed from the raw cell values, not from the formatted text, so
                ' display rounding does not build up in the totals.
                dTotalQty += Val(dtPrint.Rows(iProductCount).Item("Quantity"))
            Next iProductCount

            strPrinterVal &= strLine & vbCrLf

            'total line with total quantity and total amount
            strPrinterVal &= AssignCmd(Command.Bold, False, True) & PadCharacter("Total Sale", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strPrinterVal &= PadCharacter(Format(dTotalQty, HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strPrinterVal &= PadCharacter(Format(dTotalSaleAmt, HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

            strPrinterVal &= strLine & vbCrLf

            dtPrint = Nothing
            ' Trailing blank lines follow the same rule as the leading ones, using
            ' iNoOfLinesAfterPrint.
            For iLineAfter As Integer = 0 To iNoOfLinesAfterPrint - 1
                strPrinterVal &= vbCrLf
            Next

            strPrinterVal &= vbCrLf & AssignCmd(Command.Bold, False, True)
            strPrinterVal &= AssignCmd(Command.Right, False, False) & "Printed On " & Format(Date.Now, HashTable4Print(Key.FormatDate)) & " " & Format(Date.Now, HashTable4Print(Key.FormatTime)) & vbCrLf 'Print Date
            strPrinterVal &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)

            ' The cut command is added only when paper cutting is on and the device type is 212.
            If bCutPaper = True AndAlso iDeviceType = 212 Then strPrinterVal &= AssignCmd(Command.Cut, False, False)

            ' The "SR" tag and 10 go along with the text. The file is written only after the whole
            ' report has been built, so a failure earlier produces no partial output.
            MakePrintingFile(StationName, strPrinterVal, strTempPrinterName, 10, "SR", 0, "", "", Nothing, iReturnType, strReturnString)

        Catch ex As Exception
            ' Any failure in the query, formatting or file step ends up here and is shown to the
            ' user instead of being raised.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared widths for the three-column sales layout; the product column gets the
    ''' remainder after two separator spaces. For example, with iCol 40 and not condensed, the
    ''' widths are amount 10 and quantity 8, so the product column is 40 - 20 = 20. Condensed with
    ''' iCol 50, they are 9 and 7, so the product column is 32.
    ''' </summary>
    Private Function SaleReportPosCaption(ByVal iDriverType As Integer, ByVal bIsCondensed As Boolean) As String
        Dim strHeading As String = ""

        If bIsCondensed Then
            iAmountColumn = 0.18 * iCol
            iQtyColumn = 0.14 * iCol
        Else
            iAmountColumn = 0.25 * iCol
            iQtyColumn = 0.2 * iCol
        End If
        iProductNameColumn = iCol - (iAmountColumn + iQtyColumn + 2)


        ' The refresh command starts the heading only for drivers other than 212; for 212 the
        ' heading starts empty.
        strHeading = IIf(iDriverType <> 212, OPOS_RefreshCommand, "")
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Item", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Sale Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Sale Amt", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strHeading &= AssignCmd(Command.Normal, False, False)

        Return strHeading
    End Function

#End Region

#Region "Stock Report POS Print"
    ''' <summary>
    ''' Prints the stock on hand per product. The query and title carry no date filter.
    ''' </summary>
    Public Sub StockReportPOSPrint(ByVal strConString As String, ByVal stationName As String, ByVal MLReportLocation As Integer, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, Optional ByVal DateRptFrom As String = "", Optional ByVal DateRptTo As String = "", Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")

        Dim dsPrint As DataSet = Nothing
        Dim dTotalStkQty, dTotalStkAmt As Double
        dTotalStkAmt = 0 : dTotalStkQty = 0

        Dim iLoop As Integer = 0
        Dim iProductCount As Integer
        Dim CmdList As String
        Dim strLine As String
        Dim strRefreshCommand As String

        'Variable declaration
        Dim PrinterName As String = ""
        Dim PrinterDestination As String = ""
        Dim bIsCondensed As Boolean = False
        Dim strPrinterName As String = ""
        Dim strPrinterVal As String = ""
        Dim strDestPort As String = ""

        UpdateHashTable()
        UpdatePrinterVariables(strPrinterName, strDestPort, bIsCondensed, strConString, stationName, False)

        If strDestPort.ToLower = "[none]" Then Exit Sub

        strRefreshCommand = ""
        ' strWhere is a shared field, so it is cleared here to stop a filter from an earlier call
        ' being reused.
        strWhere = ""
        If iCol < 17 Then iCol = 17
        strLine = New String("-", iCol)
        ' As in the sales report, a location of 0 or less covers all locations.
        If MLReportLocation > 0 Then strWhere = " AND Stk.LocationID = " & MLReportLocation

        Try
            ' Stock is summed per print name and location, with the amount computed as quantity
            ' times SRate. SRate here is the average rate, using 1 in place of zero quantity to
            ' avoid dividing by zero. Only positive quantities are kept. Without a location
            ' filter, a product stocked in several locations prints once per location. Rows are
            ' ordered by quantity descending, then by name.
            strQuery = "SELECT L.CompanyName, L.LocationID, L.StreetNumber AS Comp_Street_No, Street.StreetName AS Comp_Street, Locality.LocalityName As Comp_Locality, L.Address1 AS Comp_Add1,L.Address2 AS Comp_Add2,L.Address3 AS Comp_Add3, (CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, (CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, (CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, L.Pincode AS Comp_Pincode, L.Phone AS Comp_Phone, L.Email AS Comp_EMail, L.PanNo AS Comp_PanNo, L.CSTNo AS Comp_CSTNo, L.VATNO AS Comp_VatNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, Stk.Quantity AS StkQty, Stk.SAmt / (CASE WHEN Stk.Quantity = 0 THEN 1 ELSE Stk.Quantity END) AS SRate, Stk.SAmt AS StkAmt, Stk.PrintName AS ProductName FROM LocationDetail AS L INNER JOIN (SELECT S.LocationID, SUM(S.Quantity) AS Quantity, SUM(S.Quantity * S.SRate) AS SAmt, PD.PrintName FROM Stock AS S INNER JOIN ProductDetail AS PD ON S.ProductID = PD.ProductID GROUP BY PD.PrintName, S.LocationID) AS Stk ON L.LocationID=Stk.LocationID INNER JOIN StreetMaster AS Street ON L.StreetID = Street.StreetID INNER JOIN LocalityMaster As Locality ON Locality.LocalityID = L.LocalityID WHERE 1 = 1 " & strWhere & " AND Stk.Quantity>0 ORDER BY StkQty Desc, ProductName Asc"
            dsPrint = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            Dim dtPrint As DataTable = dsPrint.Tables(0)

            ' An empty stock result exits without printing or showing a message.
            If dtPrint.Rows.Count < 1 Then Exit Sub
            'For ilineBefore
            For ilineBefore As Integer = 0 To iNoOfLinesBeforePrint - 1
                strPrinterVal &= vbCrLf
            Next ilineBefore

            iLoop = 0
            'Centered
            strPrinterVal &= AddCompanyANDAddress(dsPrint, "CompanyName", "", True, Command.Center, 0)

            'line 
            strPrinterVal &= vbCrLf & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Stock Report" & vbCrLf & vbCrLf

            'line 
            strPrinterVal &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strLine & vbCrLf

            'print date left and time right
            strPrinterVal &= AssignCmd(Command.None, True, False) & "Print Date: " & Format(Date.Now, MainDateBillFormat) & " Time: " & Format(Date.Now, MainTimeDisplayFormat) & vbCrLf

            ' The caption is built before the product rows because it sets the widths those rows
            ' pad to.
            strPrinterVal &= AssignCmd(Command.None, True, False) & strLine & vbCrLf & StockReportPosCaption(iDeviceType, bIsCondensed) & vbCrLf

            'print Line
            strPrinterVal &= AssignCmd(Command.None, True, False) & strLine & vbCrLf

            'Item Wise Display of Stock
            For iProductCount = 0 To dsPrint.Tables(0).Rows.Count - 1
                ' Each row starts with a None command and truncates the name to the product
                ' column, like the sales rows.
                strPrinterVal &= AssignCmd(Command.None, True, False) & PadCharacter(Left(dtPrint.Rows(iProductCount).Item("ProductName").ToString, iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strPrinterVal &= PadCharacter(Format(dtPrint.Rows(iProductCount).Item("StkQty"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                strPrinterVal &= PadCharacter(Format(dtPrint.Rows(iProductCount).Item("StkAmt"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                'Storing Values of Stock Qty & Stock Amount
                dTotalStkAmt += Val(dtPrint.Rows(iProductCount).Item("StkAmt"))
                ' Totals accumulate from the unformatted StkAmt and StkQty cells.
                dTotalStkQty += Val(dtPrint.Rows(iProductCount).Item("StkQty"))

            Next iProductCount

            strPrinterVal &= AssignCmd(Command.None, True, False) & strLine & vbCrLf

            'Total Quantity and Total Amount Line
            strPrinterVal &= AssignCmd(Command.Bold, False, True) & PadCharacter("Total Stock", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
            strPrinterVal &= PadCharacter(Format(dTotalStkQty, HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
            strPrinterVal &= PadCharacter(Format(dTotalStkAmt, HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

            strPrinterVal &= AssignCmd(Command.None, True, False) & strLine & vbCrLf

            For iLineAfter As Integer = 0 To iNoOfLinesAfterPrint - 1
                strPrinterVal &= vbCrLf
            Next iLineAfter

            strPrinterVal &= vbCrLf & AssignCmd(Command.Bold, False, True)
            strPrinterVal &= AssignCmd(Command.Right, False, False) & "Printed On " & Format(Date.Now, HashTable4Print(Key.FormatDate)) & " " & Format(Date.Now, HashTable4Print(Key.FormatTime)) & vbCrLf 'Print Date
            strPrinterVal &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)

            dtPrint = Nothing
            ' The cut rule matches the sales report: paper cutting must be on and the device type
            ' must be 212.
            If bCutPaper = True AndAlso iDeviceType = 212 Then strPrinterVal &= AssignCmd(Command.Cut, False, False)

            ' The report is sent with the "STK" tag; otherwise the call matches the sales
            ' report's.
            MakePrintingFile(stationName, strPrinterVal, strTempPrinterName, 10, "STK", 0, "", "", Nothing, iReturnType, strReturnString)
        Catch ex As Exception
            ' Errors are reported the same way as in the sales report, and nothing is printed.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared widths for the stock layout; condensed mode gives quantity and amount the
    ''' same share. For example, condensed with iCol 50 gives 9 and 9, so the product column is 50 -
    ''' 20 = 30. Not condensed with iCol 40 gives 10 and 8, so the product column is 20.
    ''' </summary>
    Private Function StockReportPosCaption(ByVal iDriverType As Integer, ByVal bIsCondensed As Boolean) As String
        Dim strHeading As String = ""

        If bIsCondensed Then
            iAmountColumn = 0.18 * iCol
            iQtyColumn = 0.18 * iCol
        Else
            iAmountColumn = 0.25 * iCol
            iQtyColumn = 0.2 * iCol
        End If
        iProductNameColumn = iCol - (iAmountColumn + iQtyColumn + 2)

        strHeading = IIf(iDriverType <> 212, OPOS_RefreshCommand, "")
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Item", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Stk Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strHeading &= AssignCmd(Command.Bold, False, True) & PadCharacter("Stk Amt", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' Unlike the sales caption, this one also ends with the refresh command for drivers other
        ' than 212. ToString turns the Object from IIf into a string.
        strHeading &= IIf(iDriverType <> 212, OPOS_RefreshCommand, "").ToString
        Return strHeading
    End Function
#End Region

End Class
