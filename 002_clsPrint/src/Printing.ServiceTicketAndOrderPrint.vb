' Builds plain-text printer output for a station and passes it to MakePrintingFile in two forms.
' The first is a service ticket listing the items of a customer's three latest sales that have a
' table name. The second is a slip for one or more sale orders showing their lines with totals,
' advance and balance. Both entry points refresh the printer variables, stop when the device
' location is [none], raise iCol to at least 17 and query the database. The caption helpers run
' before the item rows because they set the shared column-width fields that the rows are padded
' to. Device type 212 skips the OPOS refresh command and is the only type that can get a paper
' cut.
Partial Public Class Printing

#Region "Variable Declaration(S)"

    ' Declare the query string to retrieve data from the database

#End Region

    ''' <summary>
    ''' Builds the bold Sl / Item Name / Qty heading for the service ticket and, as a side effect,
    ''' sets iSrlNumberColumn, iQtyColumn and iProductNameColumn from iCol, which ServiceTicket then
    ''' uses for its item rows.
    ''' </summary>
    Private Function ServiceTicketCaption(ByVal iDriverType As Integer, ByVal bIsCondensed As Boolean) As String
        Dim strSTicketCaption As String = ""
        If bIsCondensed = True Then
            iSrlNumberColumn = 0.036 * iCol
            iQtyColumn = 0.18 * iCol
        Else
            iSrlNumberColumn = 0.04 * iCol
            iQtyColumn = 0.25 * iCol
        End If
        ' The name column takes what is left after the other two columns and the two separating
        ' spaces; with iCol 100 and normal width, 4 + 25 + 2 leaves 69.
        iProductNameColumn = iCol - (iSrlNumberColumn + iQtyColumn + 2)

        ' Device type 212 gets no OPOS refresh prefix; every other type starts the caption with
        ' it.
        strSTicketCaption = IIf(iDriverType <> 212, OPOS_RefreshCommand, "")
        strSTicketCaption = strSTicketCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Sl", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strSTicketCaption = strSTicketCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Item Name", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strSTicketCaption = strSTicketCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' Returns to normal, non-bold text so the item rows that follow are not printed bold.
        strSTicketCaption = strSTicketCaption & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Bold, False, False)

        Return strSTicketCaption
    End Function

    ''' <summary>
    ''' strCode is the customer ID matched against SaleHeader, and MLDefaultLocation selects the
    ''' LocationDetail row printed as the heading; iReturnType and strReturnString are handed on
    ''' unchanged to MakePrintingFile.
    ''' </summary>
    Public Sub ServiceTicket(ByVal strCode As String, ByVal strConString As String, ByVal StationName As String, _
                             ByVal MLDefaultLocation As Integer, _
                             Optional ByVal iReturnType As Integer = 0, _
                             Optional ByRef strReturnString As String = "")
        Dim dataset4Print As DataSet = Nothing
        Dim dsChildMale_Footwear As DataSet = Nothing

        Dim strTempChildMale As String = ""
        Dim strTempFootWear As String = ""
        Dim QueryFootWear As String = ""
        Dim k As Int32 = 0
        Dim j As Int32 = 0
        Dim i As Int32 = 0

        Dim dVoucherNo As Double = 0

        Dim strPrinterName As String = ""
        Dim strDeviceLocation As String = ""
        Dim strHeadLine As String = ""

        Dim iChildCode As String = ""
        Dim bIsCondensed As Boolean = False

        Call UpdateHashTable()
        'Determine Printer Name for the Station
        Call UpdatePrinterVariables(strPrinterName, strDeviceLocation, bIsCondensed, strConString, StationName, False)
        strHeadLine = New String("-"c, iCol)
        ' The comparison ignores case, so a location of [NONE] or [None] also ends the call before
        ' any query or output.
        If strDeviceLocation.ToLower = "[none]" Then
            Exit Sub
        End If

        Dim tblSTHeader As DataTable

        strTempFootWear = ""
        ' Below 17 columns the layout is not built; the dashed rule is rebuilt afterwards so it
        ' matches the raised width.
        If iCol < 17 Then iCol = 17
        strHeadLine = New String("-"c, iCol)
        Try
            ' Y keeps only the customer's three latest sale headers with a non-empty TableName,
            ' and X supplies their detail lines. B is the single company row for
            ' MLDefaultLocation, cross-joined so every line also carries the address columns that
            ' AddCompanyANDAddress reads. Quotes in strCode are doubled before the ID is inserted.
            strTempChildMale = "SELECT A.*, B.* FROM (SELECT X.ProductName, X.Quantity, Y.VoucherDate, " &
                                "Y.CustomerName, Y.CardID, Y.SerialNumber FROM (SELECT PD.PrintName AS ProductName, " &
                                "D.Quantity, D.SerialNumber AS SerialNumber FROM SaleDetail AS D " &
                                "INNER JOIN ProductDetail AS PD ON D.ProductID = PD.ProductID) AS X " &
                                "INNER JOIN (SELECT TOP 3 H.VoucherDate, H.SerialNumber, Cu.CustomerName, Cu.CardID FROM " &
                                "SaleHeader AS H INNER JOIN CustomerDetail AS Cu ON H.CustomerID = Cu.CustomerID " &
                                "WHERE H.CustomerID='" & Replace(strCode, "'", "''") & "' AND H.TableName<>'' " &
                                "ORDER BY H.VoucherDate DESC) AS Y ON Y.SerialNumber=X.SerialNumber) AS A, " &
                                "(SELECT CompanyName, StreetName AS Comp_Street, StreetNumber AS Comp_Street_No, " &
                                "LocalityName As Comp_Locality, Address1 AS Comp_Add1, Address2 AS Comp_Add2, " &
                                "Address3 AS Comp_Add3, (CASE WHEN CityName<>'[NONE]' THEN CityName ELSE '' END) AS Comp_City, " &
                                "(CASE WHEN StateName <> '[NONE]' THEN StateName ELSE '' END) AS Comp_State, " &
                                "(CASE WHEN CountryName <> '[NONE]' THEN CountryName ELSE '' END) AS Comp_Country, " &
                                "Pincode AS Comp_Pincode, Phone AS Comp_Phone, Email AS Comp_Email, " &
                                "Website AS Comp_Website, PanNo AS Comp_PANNo, CSTNo AS Comp_CSTNo, VatNo AS Comp_VatNo, " &
                                "ServiceTaxNo AS Comp_ServiceTaxNo FROM LocationDetail " &
                                "WHERE LocationID=" & MLDefaultLocation & ") AS B ORDER BY A.VoucherDate DESC"
            QueryFootWear = strTempChildMale
            dataset4Print = clsDataAccess.ExecuteDataSet(strConString, QueryFootWear, 600, False, False)
            tblSTHeader = dataset4Print.Tables(0)
            ' With no matching sale nothing is printed; otherwise the first row, being the latest
            ' by date, provides the voucher number passed to MakePrintingFile.
            If tblSTHeader.Rows.Count = 0 Then Exit Sub
            dVoucherNo = tblSTHeader.Rows(0).Item("SerialNumber")

            ' Blank lines fed before the heading, as many as iNoOfLinesBeforePrint.
            For k = 0 To iNoOfLinesBeforePrint - 1
                strTempFootWear = strTempFootWear & vbCrLf
            Next
            k = 0

            'Should print Branch Name, address and Voucher indicator
            strTempFootWear = strTempFootWear & AddCompanyANDAddress(dataset4Print, "CompanyName", "", True, Command.Center, 0)

            ' Centred bold title under the company block; the next line switches back to normal
            ' left-aligned text before the dashed rule.
            strTempFootWear = strTempFootWear & vbCrLf & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Service Ticket" & vbCrLf & vbCrLf
            strTempFootWear = strTempFootWear & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strHeadLine & vbCrLf
            ' Date goes at the left and time at the right edge. With iCol 40, a 10-character date
            ' and an 8-character time, 22 spaces go between. If both are longer than iCol, no gap
            ' is left between them.
            strTempFootWear = strTempFootWear & AssignCmd(Command.Normal, True, False) & Format(Date.Now, HashTable4Print(Key.FormatDate)) & Space(Math.Max(0, iCol - (Format(Date.Now, HashTable4Print(Key.FormatDate)).Length + Format(Date.Now, HashTable4Print(Key.FormatTime)).Length))) & Format(Date.Now, HashTable4Print(Key.FormatTime)) & vbCrLf
            strTempFootWear = strTempFootWear & strHeadLine & vbCrLf

            ' Customer name in bold followed by the card ID in parentheses, then the refresh
            ' command again for non-212 devices.
            strTempFootWear = strTempFootWear & AssignCmd(Command.Bold, True, False) & tblSTHeader.Rows(0).Item("CustomerName").ToString & AssignCmd(Command.None, True, False) & "(" & tblSTHeader.Rows(0).Item("CardID").ToString & ")" & vbCrLf & IIf(iDeviceType <> 212, OPOS_RefreshCommand, "").ToString
            ' The caption is built here, before the row loop, because that call sets the column
            ' widths the rows are padded to.
            strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf & ServiceTicketCaption(iDeviceType, bIsCondensed) & vbCrLf & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf

            ' Rows arrive sorted by VoucherDate descending, so each run of equal dates forms one
            ' group under its own Date- line. Grouping compares the date's text, so rows from
            ' different vouchers with the same date value land in one group.
            Do While k <= tblSTHeader.Rows.Count - 1
                iChildCode = tblSTHeader.Rows(k).Item("VoucherDate").ToString
                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & "Date-" & Format(tblSTHeader.Rows(k).Item("VoucherDate"), HashTable4Print(Key.FormatDate)) & vbCrLf
                j = 0
                ' Walks the rows of the current date group, stopping at the first row whose date
                ' text differs or at the end of the table.
                Do While k <= tblSTHeader.Rows.Count - 1 AndAlso iChildCode = tblSTHeader.Rows(k).Item("VoucherDate").ToString
                    j = j + 1
                    ' j restarts at 1 for each date group, so serial numbers count items within a
                    ' date, not across the whole ticket.
                    strTempFootWear = strTempFootWear & PadCharacter(j, iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtLeft) & " "
                    ' Names longer than the name column are cut with Left before padding, so a row
                    ' never spills past its column.
                    strTempFootWear = strTempFootWear & PadCharacter(Left(tblSTHeader.Rows(k).Item("ProductName").ToString, iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strTempFootWear = strTempFootWear & PadCharacter(Format(tblSTHeader.Rows(k).Item("Quantity"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                    k = k + 1
                    ' Leaves the inner loop once the last row is printed; the outer check below
                    ' then ends the whole loop.
                    If k > tblSTHeader.Rows.Count - 1 Then Exit Do
                Loop
                strTempFootWear = strTempFootWear & vbCrLf
                If k > tblSTHeader.Rows.Count - 1 Then Exit Do
            Loop
            tblSTHeader = Nothing

            ' Blank lines fed after the body, as many as iNoOfLinesAfterPrint.
            For k = 0 To iNoOfLinesAfterPrint - 1
                strTempFootWear = strTempFootWear & vbCrLf
            Next
            ' A cut command is appended only when paper cutting is enabled and the device type is
            ' 212.
            If bCutPaper = True AndAlso iDeviceType = 212 Then strTempFootWear = strTempFootWear & AssignCmd(Command.Cut, False, False)

            'send to peripherals
            Call MakePrintingFile(StationName, strTempFootWear, strTempPrinterName, dVoucherNo, "STicket", 0, "", "", Nothing, iReturnType, strReturnString)

        Catch ex As Exception
            ' Any failure, including a failed query, is shown as a message and nothing is sent to
            ' the printer.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.Information & " : " & ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' strSerialNumber is a comma-separated list of sale order serial numbers. All matching orders
    ''' are written one after another into a single text that is sent once.
    ''' </summary>
    Public Sub OrderPrintPOSPrint(ByVal strConString As String, ByVal stationName As String, _
                                  ByVal strSerialNumber As String, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, _
                                  ByVal iReturnType As Integer, ByRef strReturnString As String)
        Dim dsOrderPrint As DataSet = Nothing
        Dim intPrint As Int32 = 0

        Dim intchild As Int32 = 0
        Dim intMale As Int32 = 0
        Dim intFootwear As Int32 = 0
        Dim strTempChildMale As String = ""
        Dim strTempFootWear As String = ""
        Dim QueryFootWear As String = ""
        Dim strPrinterName As String = ""
        Dim strDeviceLocation As String = ""
        Dim strHeadLine As String = ""
        Dim i As Int32 = 0
        Dim j As Int32 = 0
        Dim k As Int32 = 0
        Dim bIsCondensed As Boolean = False

        Call UpdateHashTable()
        'Determine Printer Name for the Station
        Call UpdatePrinterVariables(strPrinterName, strDeviceLocation, bIsCondensed, strConString, stationName, False)

        If strDeviceLocation.ToLower = "[none]" Then Exit Sub
        ' An empty or blank serial list ends the call before any query.
        If strSerialNumber.Trim = "" Then Exit Sub

        strTempFootWear = ""

        strWhere = ""
        If iCol < 17 Then iCol = 17
        strHeadLine = New String("-"c, iCol)
        Dim _VoucherNumber As Double

        Try

            ' SerialNumberList throws FormatException on any item that is not a number, which the
            ' Catch below shows as a message.
            Dim strSerialList As String = SerialNumberList(strSerialNumber)

            ' One row per order line. VchNumber joins prefix, YMD part and number with slashes
            ' only where a part is non-empty: prefix SO, YMD A1 and number 15 give SO/A1/15, and
            ' empty prefix and YMD give just 15. Advance is the sum of the order's payments, or 0
            ' with none, and Balance is BillAmount minus that. Every sort key belongs to the order
            ' header, so all lines of one order are adjacent.
            strQuery = "SELECT L.CompanyName, L.LocationID, L.StreetNumber AS Comp_Street_No, " + _
                   "Street.StreetName AS Comp_Street, Locality.LocalityName As Comp_Locality, " + _
                   "L.Address1 AS Comp_Add1,L.Address2 AS Comp_Add2,L.Address3 AS Comp_Add3, " + _
                   "(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " + _
                   "(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " + _
                   "(CASE WHEN L.CountryName<>'[NONE]' THEN L.CountryName ELSE '' END) AS Comp_Country, " + _
                   "L.Pincode AS Comp_Pincode, L.Phone AS Comp_Phone, L.Email AS Comp_EMail, " + _
                   "L.PanNo AS Comp_PanNo, L.CSTNo AS Comp_CSTNo, L.VATNO AS Comp_VatNo, " + _
                   "L.ServiceTaxNo AS Comp_ServiceTaxNo, " + _
                   "C.CustomerName, C.Mobile, " + _
                       "LTRIM(RTRIM(H.VchIDPrefix + (CASE WHEN LEN(H.VchIDPrefix) > 0 THEN '/' ELSE '' END) + " + _
                       "H.VchIDYMD + (CASE WHEN LEN(H.VchIDYMD) > 0 THEN '/' ELSE '' END) + " + _
                       "CONVERT(VarChar, H.VchNumber))) AS VchNumber, H.DeliveryDate, PM.ProductName, D.Quantity, " + _
                   "D.FinalSaleAmount, H.BillAmount, ISNULL(P.Amount, 0) AS Advance, H.BillAmount - ISNULL(P.Amount, 0) AS Balance, " + _
                   "H.SerialNumber " + _
               "FROM SaleOrderHeader AS H " + _
                   "INNER JOIN SaleOrderDetail AS D " + _
                   "ON H.SerialNumber = D.SerialNumber " + _
                   "INNER JOIN CustomerMaster AS C " + _
                   "ON C.CustomerID = H.CustomerID " + _
                   "INNER JOIN ProductMaster AS PM " + _
                   "ON D.ProductID = PM.ProductID " + _
                   "LEFT JOIN (SELECT SOH.SerialNumber, SUM(SOP.Amount) AS Amount " + _
                                "FROM SaleOrderHeader AS SOH " + _
                                "INNER JOIN SaleOrderPayment AS SOP " + _
                                "ON SOH.SerialNumber = SOP.SerialNumber WHERE SOH.SerialNumber IN (" & strSerialList & ") " + _
                                "GROUP BY SOH.SerialNumber) AS P " + _
                   "ON H.SerialNumber = P.SerialNumber " + _
                   "INNER JOIN LocationDetail AS L " + _
                   "ON L.LocationID = H.LocationID " + _
                   "INNER JOIN StreetMaster AS Street " + _
                   "ON L.StreetID = Street.StreetID " + _
                   "INNER JOIN LocalityMaster As Locality " + _
                   "ON Locality.LocalityID = L.LocalityID " + _
                "WHERE H.SerialNumber IN (" & strSerialList & ") " + _
                "ORDER BY H.DeliveryDate, C.CustomerName, H.SerialNumber "

            dsOrderPrint = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            Dim tblOrderHeads As DataTable = dsOrderPrint.Tables(0)

            ' No matching orders means nothing is printed.
            If tblOrderHeads.Rows.Count < 1 Then Exit Sub

            _VoucherNumber = 0
            ' Each pass prints one whole order: the inner loop advances intPrint through that
            ' order's lines before Next moves on.
            For intPrint = 0 To tblOrderHeads.Rows.Count - 1

                ' Lead-in blank lines are repeated before every order, not just once for the whole
                ' output.
                For k = 0 To iNoOfLinesBeforePrint - 1
                    strTempFootWear = strTempFootWear & vbCrLf
                Next

                _VoucherNumber = tblOrderHeads.Rows(intPrint).Item("SerialNumber")

                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & "Name: " & tblOrderHeads.Rows(intPrint).Item("CustomerName")

                ' The mobile number is added in parentheses only when it is not empty.
                If tblOrderHeads.Rows(intPrint).Item("Mobile").ToString <> "" Then
                    strTempFootWear = strTempFootWear & "(" & tblOrderHeads.Rows(intPrint).Item("Mobile") & ")"
                End If

                strTempFootWear = strTempFootWear & vbCrLf

                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & "Order: " & tblOrderHeads.Rows(intPrint).Item("VchNumber") & vbCrLf
                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & "Delivery: " & Format(tblOrderHeads.Rows(intPrint).Item("DeliveryDate"), "dd-MMM-yyyy hh:mm tt") & vbCrLf

                ' The caption is rebuilt for each order and must come before the lines because it
                ' sets iAmountColumn, iQtyColumn and iProductNameColumn.
                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf & OrderPrintPosCaption(iDeviceType, bIsCondensed) & vbCrLf
                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf

                ' Collects every line whose SerialNumber equals the current order's; AndAlso keeps
                ' Rows(intPrint) from being read once intPrint runs past the last row.
                Do While intPrint <= tblOrderHeads.Rows.Count - 1 AndAlso _VoucherNumber = tblOrderHeads.Rows(intPrint).Item("SerialNumber")
                    strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False)
                    strTempFootWear = strTempFootWear & PadCharacter(Left(tblOrderHeads.Rows(intPrint).Item("ProductName").ToString, iProductNameColumn), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                    strTempFootWear = strTempFootWear & PadCharacter(Format(tblOrderHeads.Rows(intPrint).Item("Quantity"), HashTable4Print(Key.FormatQty)), iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                    strTempFootWear = strTempFootWear & PadCharacter(Format(tblOrderHeads.Rows(intPrint).Item("FinalSaleAmount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                    intPrint = intPrint + 1
                Loop

                ' Steps back to the order's last line so that BillAmount, Advance and Balance
                ' below are read from a row of this order, and so the For loop's Next lands on the
                ' first line of the next order.
                intPrint = intPrint - 1

                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf
                strTempFootWear = strTempFootWear & AssignCmd(Command.Bold, False, True)
                ' The empty quantity cell keeps each total's amount in the same column as the line
                ' amounts above.
                strTempFootWear = strTempFootWear & PadCharacter("Total", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter("", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter(Format(tblOrderHeads.Rows(intPrint).Item("BillAmount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                strTempFootWear = strTempFootWear & AssignCmd(Command.Bold, False, True)
                strTempFootWear = strTempFootWear & PadCharacter("Advance", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter("", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter(Format(tblOrderHeads.Rows(intPrint).Item("Advance"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                strTempFootWear = strTempFootWear & AssignCmd(Command.Bold, False, True)
                strTempFootWear = strTempFootWear & PadCharacter("Balance", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter("", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
                strTempFootWear = strTempFootWear & PadCharacter(Format(tblOrderHeads.Rows(intPrint).Item("Balance"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                strTempFootWear = strTempFootWear & AssignCmd(Command.None, True, False) & strHeadLine & vbCrLf
                ' For device type 212 with cutting enabled, a cut follows every order, so each
                ' order comes out on its own slip.
                If bCutPaper = True AndAlso iDeviceType = 212 Then strTempFootWear = strTempFootWear & AssignCmd(Command.Cut, False, False)
            Next
            ' After the loop the text for all orders goes out in one MakePrintingFile call with 10
            ' and SOP as its voucher number and type arguments.
            tblOrderHeads = Nothing

            'send to peripherals
            Call MakePrintingFile(stationName, strTempFootWear, strTempPrinterName, 10, "SOP", 0, "", "", Nothing, iReturnType, strReturnString)

        Catch ex As Exception
            ' Errors, including a rejected serial list, end in this message with nothing sent to
            ' the printer.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Turns a comma-separated serial list into a numeric list for the two IN clauses. For example,
    ''' '12', 15 ,'7.50' becomes 12,15,7.50. Only text that parses as a number reaches the query.
    ''' </summary>
    Private Function SerialNumberList(ByVal strSerialNumbers As String) As String
        Dim lstNumbers As New System.Collections.Generic.List(Of String)
        For Each strItem As String In strSerialNumbers.Split(","c)
            Dim dValue As Decimal
            ' Spaces and single quotes are stripped from both ends, so quoted and unquoted items
            ' both parse. An empty item, as from a trailing comma, fails to parse and throws.
            If Not Decimal.TryParse(strItem.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, dValue) Then
                Throw New FormatException("Invalid serial number: " & strItem)
            End If
            ' Written back with the invariant culture, so the decimal point is always a dot
            ' whatever the machine's locale.
            lstNumbers.Add(dValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lstNumbers)
    End Function

    ''' <summary>
    ''' Builds the Item / Qty / Amt heading for order slips and sets the three column-width fields
    ''' from iCol; condensed output gives amount and quantity 18% each, and normal output gives 25%
    ''' and 20%.
    ''' </summary>
    Private Function OrderPrintPosCaption(ByVal iDriverType As Integer, ByVal bIsCondensed As Boolean) As String
        Dim strCaption As String = ""

        If bIsCondensed = True Then
            iAmountColumn = 0.18 * iCol
            iQtyColumn = 0.18 * iCol
        Else
            iAmountColumn = 0.25 * iCol
            iQtyColumn = 0.2 * iCol
        End If

        ' With iCol 40 and normal width, amount is 10 and quantity 8, so the item column gets 40 −
        ' (10 + 8 + 2) = 20.
        iProductNameColumn = iCol - (iAmountColumn + iQtyColumn + 2)
        strCaption = IIf(iDriverType <> 212, OPOS_RefreshCommand, "")
        strCaption = strCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Item", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
        strCaption = strCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        strCaption = strCaption & AssignCmd(Command.Bold, False, True) & PadCharacter("Amt", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & " "
        ' Non-212 devices get the refresh command both before and after the caption.
        strCaption = strCaption & IIf(iDriverType <> 212, OPOS_RefreshCommand, "").ToString

        Return strCaption
    End Function

End Class
