' Builds the printable text of a card statement for one card ID, made from a single SQL query and
' then laid out as fixed-width lines. The query merges prepaid transactions, card-paid sales and
' card-paid sale returns, folds everything dated on or before the from-date into Opening rows, and
' orders the result by date and voucher. Each line is built from printer commands from AssignCmd,
' padding from PadCharacter, and column widths and HashTable4Print formats held elsewhere in the
' Printing class; UpdateHashTable is called before any of those lookups. A detail layout prints a
' title line per voucher followed by one line per product or payment, while a summary layout
' prints one line per voucher. A balance footer is added unless the statement is for a refund, and
' the whole text is returned as one string.
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraPrinting.Control
Imports DevExpress.XtraPrinting.XlsxExport
Imports DevExpress.XtraPrinting.Preview
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Printing
Imports C1.Win.C1FlexGrid

Imports Microsoft.PointOfService

Imports System.ServiceModel
Imports System.Data.SqlClient

Imports log4net

Partial Public Class Printing

    ''' <summary>
    ''' icol is the line width in characters, and iCondensedCol replaces it when bIsCondensed is
    ''' set. An iCardSerial of 0 means no single serial; any other value limits prepaid, sale and
    ''' return rows to that serial, and prints it beside the card ID.
    ''' </summary>
    Public Function CreateCustStatement(ByVal strConString As String, ByVal CardID As String, ByVal bIsCondensed As Boolean, Optional ByVal IsRefund As Boolean = False, Optional ByVal IsRefundDetail As Boolean = False, Optional ByVal IsDetail As Boolean = False, Optional ByVal icol As Integer = 40, Optional ByVal iDriverType As Integer = 212, Optional ByVal iCardSerial As Integer = 0, Optional ByVal strFromDate As String = "01/01/1900", Optional ByVal strToDate As String = "12/31/2070") As String
        Dim strPrint As String = ""
        Dim strVchNumber As String = ""
        Dim strChkVchNumber As String = ""
        Dim dsData As DataSet = Nothing
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim strWHD As String
        Dim strWHD_Sale As String
        ' Single quotes are doubled because the card ID is spliced into the SQL text as a string
        ' literal, once in each of the three customer subqueries.
        Dim strCardIDSql As String = Replace(CardID, "'", "''")
        ' Every row dated on or before this value joins the Opening group. Its voucher numbers,
        ' MOP and print name are blanked, its date is set to this value, and its quantity and item
        ' value are zeroed. Amount is kept only on the row whose PrintName is the smallest in its
        ' ChkVchNumber and FormatType, so a sale payment repeated on each product line is counted
        ' once in the opening sum.
        Dim strFromDateSql As String = Replace(Format(CultureDate(strFromDate), "MM/dd/yyyy HH:mm"), "'", "''")

        'Start - HashTable
        UpdateHashTable()

        ' The condensed width overrides the caller's icol, so the dash rule and the balance
        ' padding both follow it.
        If (bIsCondensed) Then
            icol = iCondensedCol
        End If

        ' Both sources get only an upper date bound; earlier rows are not dropped but folded into
        ' the Opening group by the outer query.
        strWHD = CreateDateWhereCond("P.VoucherDate", Format(CultureDate(strToDate), "MM/dd/yyyy HH:mm"), "", Operators.LessThanEquals)
        strWHD_Sale = CreateDateWhereCond("S.VoucherDate", Format(CultureDate(strToDate), "MM/dd/yyyy HH:mm"), "", Operators.LessThanEquals)
        ' This serial filter applies to the prepaid branch only; the sale and return branches add
        ' their own serial filter inside their subqueries.
        If (iCardSerial <> 0) Then
            strWHD = strWHD & " AND P.CardSerial = " & iCardSerial
        End If
        ' Dash rule of exactly icol characters, reused between the heading, the column header, the
        ' body and the balance footer.
        repstr = New String("-", icol)

        ' UNION ALL stacks three branches. Prepaid rows have their amount negated when
        ' TransactionType is 266, sales are tagged 'Sale' with amount and bill amount negated, and
        ' returns are tagged 'Sale Return' and kept positive. Each branch joins CustomerMaster on
        ' CustomerID and CardSerial for this card, requiring Status=1, or the given serial when
        ' IsRefund is set. Sale and return rows come one per product print name, each carrying the
        ' voucher's card payment. GROUP BY sums rows that match on every key, and ordering by
        ' VoucherDate puts the Opening rows first.
        strQuery = "SELECT VchNumber, ChkVchNumber, VoucherDate, SUM(Amount) AS Amount, FormatType, MOPName, SUM(ExchangeAmount) AS ExchangeAmount, AVG(ExchangeRate) " &
                            "AS ExchangeRate, CurrencySymbol, SUM(BillAmount) AS BillAmount, PrintName, SUM(Quantity) AS Quantity, SUM(ItemValue) AS ItemValue, " &
                            "MAX(CustomerName) AS CustomerName, MAX(CustomerID) AS CustomerID, MAX(CardID) AS CardID, MAX(CardSerial) AS CardSerial, MAX(Status) AS Status, MAX(BALANCE) AS BALANCE " &
                            "FROM (SELECT (CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN '' ELSE VchNumber END) AS VchNumber, " &
                            "(CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN '' ELSE ChkVchNumber END) AS ChkVchNumber, " &
                            "(CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN '" & strFromDateSql & "' ELSE VoucherDate END) AS VoucherDate, " &
                            "(CASE WHEN VoucherDate <= '" & strFromDateSql & "' AND PrintName <> MIN(PrintName) OVER (PARTITION BY ChkVchNumber, FormatType) THEN 0 ELSE Amount END) AS Amount, (CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN 'Opening' ELSE FormatType END) AS FormatType, (CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN '' ELSE MOPName END) AS MOPName, " &
                            "ExchangeAmount, ExchangeRate, CurrencySymbol, BillAmount, (CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN '' ELSE PrintName END) AS PrintName, " &
                            "(CASE WHEN VoucherDate <= '" & strFromDateSql & "' " &
                            "THEN 0 ELSE Quantity END) AS Quantity, (CASE WHEN VoucherDate <= '" & strFromDateSql & "' THEN 0 ELSE ItemValue END) AS ItemValue, " &
                            "CustomerName, CustomerID, CardID, CardSerial, Status, BALANCE " &
                            "FROM (SELECT P.VchIDPrefix + (CASE WHEN P.VchIDPrefix <> '' THEN '/' ELSE'' END) + P.VchIDYMD + (CASE WHEN P.VchIDYMD <> '' THEN '/' ELSE '' END) + " &
                            "CONVERT(NVARCHAR,P.VchNumber) AS VchNumber, P.VchIDPrefix + (CASE WHEN P.VchIDPrefix <> '' THEN '/' ELSE'' END) + P.VchIDYMD + (CASE WHEN P.VchIDYMD <> '' THEN '/' ELSE '' END) + " &
                            "CONVERT(NVARCHAR,P.VchNumber) + '/' + CONVERT(NVARCHAR,P.SerialNumber) AS ChkVchNumber, P.VoucherDate, " &
                            "P.Amount * (CASE WHEN P.TransactionType = 266 THEN -1 ELSE 1 END) AS Amount, FM.FormatType, MOP.MOPName, " &
                            "(Case When P.ExchangeRate<>0 Then P.Amount/P.ExchangeRate Else 0 End) * (CASE WHEN P.TransactionType = 266" &
                            " THEN -1 ELSE 1 END)  As ExchangeAmount, P.ExchangeRate, L.CurrencySymbol, 0 AS [BillAmount], '' AS [PrintName], " &
                            "0 AS [Quantity], 0 AS [ItemValue], C.* FROM (((PrepaidTransaction AS P Inner Join LocationDetail As L On P.LocationID=L.LocationID) INNER JOIN ModeOfPayment AS MOP ON P.MOPID=MOP.MOPID) INNER JOIN " &
                            "FormatMaster AS FM ON P.TransactionType=FM.FormatID) INNER JOIN (SELECT CustomerName, CustomerID, CardSerial, CardID, Status, (Limit-(Spent+Deposit)) AS Balance " &
                            "FROM CustomerMaster WHERE " & IIf(IsRefund, " CardSerial=" & iCardSerial, " Status=1") & " AND CardID='" & strCardIDSql & "') AS C ON " &
                            "P.CustomerID=C.CustomerID AND P.CardSerial=C.CardSerial WHERE " & strWHD &
                            " UNION ALL " &
                            "SELECT S.VchNumber, S.ChkVchNumber, S.VoucherDate, S.Amount, FormatType, MOPName, S.ExchangeAmount, S.ExchangeRate, S.CurrencySymbol, S.BillAmount, S.PrintName, " &
                            "S.Quantity, S.ItemValue, C.CustomerName, C.CustomerID, C.CardSerial, C.CardID, C.Status, C.Balance FROM (SELECT H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE '' " &
                            "END) + H.VchIDYMD + " &
                            "(CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + CONVERT(NVARCHAR,H.VchNumber) AS VchNumber, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE'' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + " &
                            "CONVERT(NVARCHAR,H.VchNumber) + '/' + CONVERT(NVARCHAR,H.SerialNumber) AS ChkVchNumber, H.VoucherDate, P.Amount * -1 AS Amount, 'Sale' AS [FormatType], " &
                            "'' AS [MOPName], (Case When P.ExchangeRate<>0 Then P.Amount/P.ExchangeRate Else 0 End)  * -1 As ExchangeAmount, P.ExchangeRate, L.CurrencySymbol, H.BillAmount  * -1 AS BillAmount, " &
                            "D.PrintName, D.Quantity, D.ItemValue, H.CustomerID, P.CardSerial FROM ((SaleHeader AS H Inner Join LocationDetail As L On H.LocationID=L.LocationID) INNER JOIN " &
                            "(SELECT SUM(SD.Quantity) AS Quantity, SUM(SD.FinalSaleAmount) AS ItemValue, SerialNumber, PD.PrintName FROM SaleDetail AS SD INNER JOIN ProductDetail " &
                            "AS PD ON SD.ProductID=PD.ProductID GROUP BY SD.SerialNumber, PD.PrintName) AS D ON H.SerialNumber = D.SerialNumber) INNER JOIN SalePayment AS P " &
                            "ON H.SerialNumber = P.SerialNumber WHERE CardSerial<>0 AND " & IIf(iCardSerial = 0, " 1 = 1 ", " P.CardSerial = " & iCardSerial) &
                            ") AS S INNER JOIN (SELECT CustomerName, CustomerID,CardID, CardSerial, Status, (Limit-(Spent+Deposit)) AS " &
                            "BALANCE FROM CustomerMaster WHERE " & IIf(IsRefund, " CardSerial=" & iCardSerial, " Status=1") & " AND CardID='" & strCardIDSql & "') AS C ON " &
                            "S.CustomerID = C.CustomerID AND S.CardSerial = C.CardSerial WHERE " & strWHD_Sale &
                            " UNION ALL SELECT S.VchNumber, S.ChkVchNumber, S.VoucherDate, S.Amount, FormatType, MOPName, S.ExchangeAmount, S.ExchangeRate, S.CurrencySymbol, S.BillAmount, S.PrintName, " &
                            "S.Quantity, S.ItemValue, C.CustomerName, C.CustomerID, C.CardSerial, C.CardID, C.Status, C.Balance FROM (SELECT H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE '' END) + " &
                            "H.VchIDYMD + " &
                            "(CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + CONVERT(NVARCHAR,H.VchNumber) AS VchNumber, H.VchIDPrefix + (CASE WHEN H.VchIDPrefix <> '' THEN '/' ELSE'' END) + H.VchIDYMD + (CASE WHEN H.VchIDYMD <> '' THEN '/' ELSE '' END) + " &
                            "CONVERT(NVARCHAR,H.VchNumber) + '/' + CONVERT(NVARCHAR,H.SerialNumber) AS ChkVchNumber, H.VoucherDate, P.Amount, 'Sale Return' AS " &
                            "[FormatType], '' AS [MOPName], (Case When P.ExchangeRate<>0 Then P.Amount/P.ExchangeRate Else 0 End) As ExchangeAmount, P.ExchangeRate, L.CurrencySymbol, H.BillAmount, " &
                            "D.PrintName, D.Quantity, D.ItemValue, H.CustomerID, P.CardSerial FROM ((SaleReturnHeader AS H Inner Join LocationDetail As L On H.LocationID=L.LocationID) INNER JOIN " &
                            "(SELECT SUM(SD.Quantity) AS Quantity, SUM(SD.FinalSaleAmount) AS ItemValue, SerialNumber, PD.PrintName FROM SaleReturnDetail AS SD INNER JOIN " &
                            "ProductDetail AS PD ON SD.ProductID = PD.ProductID GROUP BY SD.SerialNumber, PD.PrintName) AS D ON H.SerialNumber=D.SerialNumber) INNER JOIN " &
                            "SaleReturnPayment AS P ON H.SerialNumber = P.SerialNumber WHERE CardSerial<>0 AND " & IIf(iCardSerial = 0, " 1 = 1 ", " P.CardSerial = " & iCardSerial) &
                            ") AS S INNER JOIN (SELECT CustomerName, CustomerID,CardID, CardSerial, Status, " &
                            "(Limit-(Spent+Deposit)) AS BALANCE FROM CustomerMaster WHERE " & IIf(IsRefund, " CardSerial=" & iCardSerial, " Status=1") & " AND CardID='" & strCardIDSql & "') AS C ON S.CustomerID = C.CustomerID AND S.CardSerial=C.CardSerial WHERE " & strWHD_Sale & ") AS X) AS Y " &
                            "GROUP BY VchNumber, ChkVchNumber, VoucherDate, FormatType, " &
                            "MOPName, CurrencySymbol, PrintName ORDER BY VoucherDate, VchNumber"

        ' The loops below group consecutive rows by ChkVchNumber, so they depend on this ordering
        ' to keep a voucher's rows together.
        dsData = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

        If (dsData.Tables(0).Rows.Count > 0) Then
            With dsData.Tables(0)
                ' The first row picks the heading. When the customer name equals the card ID, only
                ' the card number is printed; otherwise the name is printed with the card number
                ' in brackets. A non-zero serial is appended, so serial 2 prints as "card - 2".
                If (CStr(.Rows(i).Item("CustomerName")) = CStr(.Rows(i).Item("CardID"))) Then
                    strPrint = AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & _
                                    "Customer Stmt of Card # " & CardID & IIf(iCardSerial = 0, "", " - " & iCardSerial) & vbCrLf
                Else
                    strPrint = AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & _
                                        "Stmt of " & CStr(.Rows(i).Item("CustomerName")) & "(" & CardID & IIf(iCardSerial = 0, "", " - " & iCardSerial) & ")" & vbCrLf
                End If

                ' A date range line appears only when the caller supplied a from-date other than
                ' the default; the to-date is printed with it, even if left at its default.
                If (strFromDate <> "01/01/1900") Then
                    strWHD_Sale = CreateDateWhereCond("S.VoucherDate", "'" & Format(CultureDate(strFromDate), "MM/dd/yyyy HH:mm") & "'", "'" & Format(CultureDate(strToDate), "MM/dd/yyyy HH:mm") & "'", Operators.Equals)
                    strPrint = strPrint & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & _
                                                            "Date : " & Format(CultureDate(strFromDate), HashTable4Print(Key.FormatDate)) & " - " & Format(CultureDate(strToDate), HashTable4Print(Key.FormatDate)) & vbCrLf
                End If

                strPrint = strPrint & repstr & vbCrLf

                ' The column header comes from CreateCustStatementHeader, and the detail flag is
                ' passed through so the header matches the layout chosen below.
                If (IsDetail) Then
                    strPrint = strPrint & CreateCustStatementHeader(iDriverType, bIsCondensed, icol, IsDetail)
                Else
                    strPrint = strPrint & CreateCustStatementHeader(iDriverType, bIsCondensed, icol, False)
                End If

                strPrint = strPrint & vbCrLf & AssignCmd(Printing.Command.None, True, False) & repstr & vbCrLf

                ' In the detail layout, i only moves forward. Each outer pass starts a voucher at
                ' row i, prints its title line, then consumes that voucher's rows in the inner
                ' loop.
                If (IsDetail) Then
                    While i <= dsData.Tables(0).Rows.Count - 1
                        strVchNumber = dsData.Tables(0).Rows(i).Item("VchNumber").ToString
                        strChkVchNumber = dsData.Tables(0).Rows(i).Item("ChkVchNumber").ToString
                        ' The title line holds type, voucher number, time and the row's Amount.
                        ' Every product row of a sale carries the voucher's summed card payment,
                        ' so the first row's Amount stands for the whole voucher.
                        strPrint = strPrint & CStr(dsData.Tables(0).Rows(i).Item("FormatType")) & "# " & CStr(dsData.Tables(0).Rows(i).Item("VchNumber")) & _
                                Format(CultureDate(CStr(dsData.Tables(0).Rows(i).Item("VoucherDate"))), HashTable4Print(Key.FormatTime)) & " Amount " & _
                                Format(dsData.Tables(0).Rows(i).Item("Amount"), HashTable4Print(Key.FormatAmount)) & vbCrLf

                        ' These types have no product lines, so only the title line is printed.
                        ' The row is consumed before the jump into the item loop.
                        If (CStr(.Rows(i).Item("FormatType")) = "Opening" Or CStr(.Rows(i).Item("FormatType")) = "Fill" Or CStr(.Rows(i).Item("FormatType")) = "Refill" Or CStr(.Rows(i).Item("FormatType")) = "Refund") Then
                            i += 1

                            If (i > dsData.Tables(0).Rows.Count - 1) Then
                                Exit While
                            Else
                                ' strChkVchNumber still holds the consumed row's value across the
                                ' jump. A following row with the same ChkVchNumber, such as
                                ' another payment method of the same prepaid voucher or an Opening
                                ' row in another currency, is printed as an item line. Any other
                                ' row ends the inner loop at once.
                                GoTo Detail
                            End If
                        Else
Detail:
                            ' Consumes each consecutive row with the current voucher's
                            ' ChkVchNumber. AndAlso checks the bound first, so Rows(i) is never
                            ' read past the end.
                            While (i <= dsData.Tables(0).Rows.Count - 1 AndAlso strChkVchNumber = .Rows(i).Item("ChkVchNumber").ToString)
                                ' j numbers item lines across the whole statement and is not reset
                                ' for each voucher.
                                j += 1

                                strPrint = strPrint & AssignCmd(Printing.Command.None, True, False) & PadCharacter(j, iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "

                                ' When the quantity is zero, as on payment-only rows where the
                                ' query sets it to 0, the column is left blank instead of printing
                                ' zero.
                                If (.Rows(i).Item("Quantity") <> 0) Then
                                    strPrint = strPrint & PadCharacter(Format(.Rows(i).Item("Quantity"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                                Else
                                    strPrint = strPrint & PadCharacter("", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                                End If

                                ' ItemValue is the summed FinalSaleAmount of the product line.
                                ' When it is zero, as on prepaid and Opening rows, the row's
                                ' Amount is shown instead.
                                If (.Rows(i).Item("ItemValue") <> 0) Then
                                    strPrint = strPrint & PadCharacter(Format(.Rows(i).Item("ItemValue"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                                Else
                                    strPrint = strPrint & PadCharacter(Format(.Rows(i).Item("Amount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                                End If

                                ' Product rows show their print name, cut to the column width;
                                ' rows without a print name show their type instead.
                                If (CStr(.Rows(i).Item("PrintName")) <> "") Then
                                    strPrint = strPrint & PadCharacter(Microsoft.VisualBasic.Left(CStr(.Rows(i).Item("PrintName")), iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                                Else
                                    ' Only a positive ExchangeAmount adds the foreign amount and
                                    ' rate, so negated prepaid and sale rows print the bare type.
                                    ' A type with ExchangeAmount 10 and rate 3.5 reads as type(10
                                    ' @ symbol 3.5000000000), with 10 in the amount format, cut to
                                    ' the column width.
                                    If (.Rows(i).Item("ExchangeAmount") > 0) Then
                                        strPrint = strPrint & PadCharacter(Microsoft.VisualBasic.Left(CStr(.Rows(i).Item("FormatType") & "(" & Format(.Rows(i).Item("ExchangeAmount"), HashTable4Print(Key.FormatAmount)) &
                                                       " @ " & CStr(.Rows(i).Item("CurrencySymbol")) & " " & Format(.Rows(i).Item("ExchangeRate"), "#0.0000000000") & ")"), iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                                    Else
                                        strPrint = strPrint & PadCharacter(Microsoft.VisualBasic.Left(CStr(.Rows(i).Item("FormatType")), iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                                    End If
                                End If

                                ' The early exit at the last row keeps the inner While from
                                ' indexing beyond the table.
                                i = i + 1

                                If (i > dsData.Tables(0).Rows.Count - 1) Then
                                    Exit While
                                End If
                            End While

                            ' After the inner loop, either the table is exhausted or row i begins
                            ' a new voucher. Its ChkVchNumber is recorded here, and the outer loop
                            ' reads it again at the top.
                            If (i > dsData.Tables(0).Rows.Count - 1) Then
                                Exit While
                            Else
                                strChkVchNumber = dsData.Tables(0).Rows(i).Item("ChkVchNumber").ToString
                            End If
                        End If
                    End While
                Else
                    ' The summary layout prints the first row of each ChkVchNumber run and skips
                    ' the rest of that run.
                    While i <= dsData.Tables(0).Rows.Count - 1
                        ' The j > 0 test forces the first row out. strChkVchNumber starts empty,
                        ' and an Opening row's ChkVchNumber is also empty, so without it that row
                        ' would be skipped.
                        If (j > 0 AndAlso strChkVchNumber = .Rows(i).Item("ChkVchNumber").ToString) Then
                            i += 1
                        Else
                            j += 1

                            strPrint = strPrint & PadCharacter(j, iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                            ' Date and time both come from VoucherDate; on the Opening row this is
                            ' the from-date itself.
                            strPrint = strPrint & PadCharacter(Format(CultureDate(CStr(.Rows(i).Item("VoucherDate"))), HashTable4Print(Key.FormatDate)), iDateColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                            strPrint = strPrint & PadCharacter(Format(CultureDate(CStr(.Rows(i).Item("VoucherDate"))), HashTable4Print(Key.FormatTime)), iTimeColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                            ' Only the first row's Amount is printed; later rows of the same
                            ' voucher, such as other product lines or payment methods, are not
                            ' added to it.
                            strPrint = strPrint & PadCharacter(Format(.Rows(i).Item("Amount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "

                            If (CStr(.Rows(i).Item("MOPName")) <> "") Then
                                strPrint = strPrint & PadCharacter(CStr(.Rows(i).Item("FormatType")), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                            Else
                                strPrint = strPrint & PadCharacter(CStr(.Rows(i).Item("FormatType")), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                            End If

                            ' The printed row's ChkVchNumber is stored so the rest of its run is
                            ' skipped on the following passes.
                            strChkVchNumber = dsData.Tables(0).Rows(i).Item("ChkVchNumber").ToString
                            i += 1

                            If (i > dsData.Tables(0).Rows.Count - 1) Then
                                Exit While
                            End If
                        End If
                    End While
                End If

                ' Refund statements end after the body, with no balance footer.
                If (Not IsRefund) Then
                    ' The footer prints today's date and row 0's Balance, which is
                    ' Limit-(Spent+Deposit) of the matched card in CustomerMaster. The spaces put
                    ' the amount flush with column icol: with icol 40, a 10-character date and a
                    ' 12-character amount column, that is 40-(11+10+12)=7 spaces. Space raises an
                    ' ArgumentException if the sum exceeds icol.
                    strPrint = strPrint & repstr & vbCrLf & AssignCmd(Printing.Command.Bold, True, False) & "Balance on " & Format(Date.Now, HashTable4Print(Key.FormatDate)) & Space(icol - ("Balance on ".Length + Format(Date.Now, HashTable4Print(Key.FormatDate)).Length + iAmountColumn)) & PadCharacter(Format(.Rows(0).Item("Balance"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf & AssignCmd(Printing.Command.Normal, False, False)

                    strPrint = strPrint & AssignCmd(Printing.Command.None, True, False) & repstr & vbCrLf
                End If
            End With
        End If

        ' Empty when the query returned no rows; otherwise the assembled text with its embedded
        ' printer commands.
        CreateCustStatement = strPrint
    End Function

End Class
