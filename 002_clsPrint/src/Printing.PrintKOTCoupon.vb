' Builds printer-ready coupon text for one sale, found by its serial number, and returns it
' appended to strPosPrint. It first loads settings into shared class fields through SetVariables,
' UpdateHashTable and UpdatePrinterVariables, because every later check reads those fields. It
' then queries the sale's uncancelled lines, sorted by a grouping column chosen from
' iCounterDetail. It writes one ticket per run of equal "Group" values: a group title, a shared
' header, the item lines, an order block, the footer and an optional paper cut. Fields such as
' iCol, repstr, strQuery, ds and strTemp are class state that this method overwrites.
Partial Public Class Printing

    Public Function PrintKOTCoupon(ByVal dblSerial As Double, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal SalesOperationType As Integer, ByVal MainDateBillFormat As String, ByVal MainTimeDisplayFormat As String, Optional ByVal bIsReprint As Boolean = False, Optional ByVal strPosPrint As String = "")
        Dim strHeader As String = ""
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim l As Integer = 1
        Dim PrinterName As String = ""
        Dim PrinterStation As String = ""
        Dim bCondensedPrint As Boolean = False
        Dim ConsolidateQty As Integer
        Dim dblSeOp As String
        Dim iSalesPerson As Integer = 0
        Dim strROrder As String = ""
        Dim ProductItem As String = ""
        Dim strQtyFormat As String
        Dim c5 As String = ""
        Dim strInventoryNo As String = ""

        ' Without a server location nothing can be read, so the caller's text is returned
        ' unchanged after the message.
        If ServerLocation Is Nothing Then
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.InvalidPath, MessageBoxType.fusExitOnly, "", True, 0, MessageFocusButton.fus1stButton)
            Return strPosPrint
        End If

        'Set variables
        SetVariables(strConString, StationName, POSPrintOption, VoucherOption, False, "Sale")
        ' The option fields tested below are only valid after these two calls have run.
        UpdateHashTable()

        'Check if Coupon Option is Normal
        If iPrintCouponOption = 58 Or iPrintCouponOption = 0 Then Return strPosPrint

        ' Fills PrinterStation, PrinterName and bCondensedPrint by reference; the redirect test in
        ' the row loop compares against them.
        UpdatePrinterVariables(PrinterStation, PrinterName, bCondensedPrint, strConString, StationName, True)

        If iPrintCouponOption = 58 Or iPrintCouponOption = 0 Then Return strPosPrint

        'Check for blank printer name
        If PrinterName.ToLower = "[none]" Then Return strPosPrint


        ' Width is clamped to at least 17 columns, so a configured 12 becomes 17; the separator
        ' line below is built at that width.
        If iCol < 17 Then iCol = 17

        repstr = New String(ChrW(61), iCol)
        Dim iPrice, iQty As Integer
        If bCondensedPrint Then
            iPrice = 0.2 * iCol
            iQty = 0.09 * iCol
        Else
            iPrice = 0.275 * iCol
            iQty = 0.125 * iCol
        End If
        Dim iEmptyLine = iPrice + iQty + 11 - iCol

        ' This value is cleared again for each group in the row loop.
        ProductItem = "Memo #  "

        'Modify the Group based on iCounterDetail
        Select Case iCounterDetail
            Case Is = 78
                c5 = ", PM1.DepartmentName"
            Case Is = 79
                c5 = ", PM1.ProductGroupName"
            Case Is = 80
                c5 = ", PM1.SubGroupName"
            Case Is = 81
                c5 = ", PM1.BrandName"
            Case Is = 262
                c5 = ", CM1.CounterName"
            Case Else
                c5 = ""
        End Select

        dblSeOp = GetOptionData(POSPrintOption, OptionID.ConsolidateQty, False)
        ' A missing option falls back to 1; otherwise the option text is converted with Val.
        ConsolidateQty = IIf(dblSeOp = "", 1, Val(dblSeOp))

        ' With c5 = ", PM1.BrandName", Mid drops the leading ", " and the query ends "ORDER BY
        ' PM1.BrandName, D.ModifierProductID ,D.SrlNo"; with c5 empty, PrintingQuery gets ", ''"
        ' as the field and ordering is by ModifierProductID and SrlNo only.
        strQuery = PrintingQuery(IIf(c5 = "", ", ''", c5), "Sale", False, dblSerial, False, True, ConsolidateQty).ToString & " WHERE ISNULL(CM1.CounterID, 1) <> 1 AND D.CancellationReasonID=0 AND D.SerialNumber=" & dblSerial & " ORDER BY " & Mid(c5, 3) & IIf(c5 = "", "", ",") & " D.ModifierProductID ,D.SrlNo"

        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

        ' A sale with no matching lines produces no coupon text.
        If ds.Tables(0).Rows.Count = 0 Then
            Return strPosPrint
        End If

        strTemp = ""

        ' On a first print, a positive ReprintOpt on the first row stops output entirely; reprints
        ' skip this check.
        If Not bIsReprint Then
            'If it is reprint then Don't check for the number of prints
            If CType(ds.Tables(0).Rows(0).Item("ReprintOpt"), Integer) > 0 Then
                Return strPosPrint
            End If
        End If

        Try
            With ds.Tables(0)
                ' Width now comes from the printer's column count on the first row and is replaced
                ' by iCondensedCol when that is positive; without condensed mode the condensed
                ' command strings are emptied.
                iCol = .Rows(i).Item("PNoOfCols")

                If iCondensedCol > 0 Then
                    bCondensedPrint = True
                    iCol = iCondensedCol
                Else
                    Condensed_Cmd = ""
                    Condensed_Bold = ""
                End If

                If iCol < 17 Then iCol = 17
                repstr = New String(ChrW(61), iCol)

                Dim strHeaderCouponField As String = ""
                Dim sTemp() As String
                ' The header text is converted to printer codes, split on '*', and each piece is
                ' centred and wrapped to iCol; the field is then replaced by this formatted form.
                If strHeaderCoupon <> "" Then
                    strHeaderCouponField = ConvertToPrinterCode(strHeaderCoupon)
                    strHeaderCoupon = ""
                    sTemp = strHeaderCouponField.Split("*"c)
                    For Each str As String In sTemp
                        strHeaderCoupon &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, True, False) & RTrim(BreakString(str, iCol, 0, "", vbNewLine, "", ""))
                        strHeaderCoupon &= vbNewLine
                    Next
                End If

                ' The footer gets the same treatment, reusing strHeaderCouponField as scratch.
                If strFooterCoupon <> "" Then
                    strHeaderCouponField = ConvertToPrinterCode(strFooterCoupon)
                    strFooterCoupon = ""
                    sTemp = strHeaderCouponField.Split("*"c)
                    For Each str As String In sTemp
                        strFooterCoupon &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, True, False) & RTrim(BreakString(str, iCol, 0, "", vbNewLine, "", ""))
                        strFooterCoupon &= vbNewLine
                    Next
                End If

                ' Leading blank lines come first, then the header block, so the header built here
                ' is repeated on every group ticket.
                For k = 0 To iNoOfLinesBeforePrint - 1
                    strHeader &= vbNewLine
                Next
                k = 0
                strHeader &= strHeaderCoupon
                strHeader &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & repstr & vbNewLine & .Rows(i).Item("UserPrintName").ToString
                ' UserPrintName is left-aligned and Comp_Name right-aligned on one line. With iCol
                ' 32, "Cashier" (7) and "Cafe" (4) get 21 spaces between them; if the two exceed
                ' 32, Comp_Name is cut to 32 minus the user name length minus 1 characters.
                If .Rows(i).Item("UserPrintName").ToString.Length + .Rows(i).Item("Comp_Name").ToString.Length > iCol Then
                    strHeader &= Space(1) & Left(.Rows(i).Item("Comp_Name").ToString, iCol - (.Rows(i).Item("UserPrintName").ToString.Length + 1)) & vbNewLine
                Else
                    strHeader &= Space(iCol - (.Rows(i).Item("UserPrintName").ToString.Length + .Rows(i).Item("Comp_Name").ToString.Length)) & .Rows(i).Item("Comp_Name").ToString & vbNewLine
                End If
                ' Builds the quantity format from iDecimalCouponQty minus 113: a value of 115
                ' gives "#.00", and 113 gives "#".
                strQtyFormat = "#" & IIf((iDecimalCouponQty - 113 = 0), "", "." & New String("0"c, iDecimalCouponQty - 113)).ToString

                ' Date goes left and time right; with iCol 32, a 10-character date and an
                ' 8-character time get 14 spaces, and Math.Max keeps the padding from going
                ' negative.
                If iPrintCouponDate = 57 Or iPrintCouponDate = 1 Then
                    strHeader &= (AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False)) & CultureDate(.Rows(0).Item("VoucherDate")).ToString(MainDateBillFormat) & Space(Math.Max(0, iCol - (CultureDate(.Rows(0).Item("VoucherDate")).ToString(MainDateBillFormat).Length + CultureDate(.Rows(0).Item("VoucherDate")).ToString(MainTimeDisplayFormat).Length))) & CultureDate(.Rows(0).Item("VoucherDate")).ToString(MainTimeDisplayFormat) & vbNewLine
                End If
                ' The service mode line is printed bold and centred, with the tag order appended
                ' when TagOfTable is set; without a service mode, only the tag order line appears.
                If .Rows(0).Item("ServiceModeName") <> "" Then
                    strHeader &= ((((AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True)) & .Rows(0).Item("ServiceModeName") & IIf(.Rows(0).Item("TagOfTable") <> "", " | Tag Order# " & .Rows(0).Item("TagOfTable"), "")) & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)) & vbNewLine)
                    strHeader &= AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False)
                Else
                    strHeader &= (((AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True)) & IIf(.Rows(0).Item("TagOfTable") <> "", ("Tag Order# " & .Rows(0).Item("TagOfTable") & vbNewLine), ""))) & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
                End If

                If .Rows(0).Item("RoomName") <> "" Then
                    strHeader &= AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Room# " & .Rows(0).Item("RoomName") & vbNewLine & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
                End If

                If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintStation, False))) = 1 Then
                    strHeader &= AssignCmd(Command.None, True, False) & "Station# " & ds.Tables(0).Rows(0).Item("VchStationName4Coupon") & vbNewLine
                End If

                strHeader &= (AssignCmd(Command.Normal, False, False) & AssignCmd(Command.None, True, False)) & repstr & vbNewLine

                ' strROrder is printed after the items of each ticket, not in the header.
                strROrder = (AssignCmd(Command.Normal, False, False) & AssignCmd(Command.None, True, False)) & repstr & vbNewLine

                If iPrintMemoIDOnCoupon = 57 Or iPrintMemoIDOnCoupon = 1 Then
                    strROrder &= (AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True)) & "Bill# " & AssignCmd(Command.Bold, False, False) & .Rows(i).Item("VchNumber") & AssignCmd(Command.None, True, False) & vbNewLine
                End If
                ' The label defaults to the table name. Delivery and pickup orders use HDSerial
                ' when the table name is blank or "Home Delivery". Quick or prepaid orders use
                ' HDSerial when it is non-blank.
                If iPrintCouponTable = 57 Or iPrintCouponTable = 1 Then
                    Dim TableName As String = " Table# " & .Rows(i).Item("TableName").ToString
                    If .Rows(i).Item("DeliveryType") = OptionResult.HomeDeliveryMode4Cust Then
                        TableName = " Delivery# " & IIf(.Rows(i).Item("TableName").ToString.Trim.Length = 0 Or .Rows(i).Item("TableName").ToString.Trim = "Home Delivery", .Rows(i).Item("HDSerial").ToString, .Rows(i).Item("TableName").ToString)
                    ElseIf .Rows(i).Item("DeliveryType") = OptionResult.Pickup Then
                        TableName = " Pickup# " & IIf(.Rows(i).Item("TableName").ToString.Trim.Length = 0 Or .Rows(i).Item("TableName").ToString.Trim = "Home Delivery", .Rows(i).Item("HDSerial").ToString, .Rows(i).Item("TableName").ToString)
                    ElseIf .Rows(i).Item("TableName") = "Quick Mode" Or .Rows(i).Item("TableName") = "Quick Order" Or .Rows(i).Item("TableName") = "Prepaid" Then
                        TableName = " Order# " & IIf(.Rows(i).Item("HDSerial").ToString.Trim.Length <> 0, .Rows(i).Item("HDSerial").ToString, .Rows(i).Item("TableName").ToString)
                    End If

                    strROrder &= (((AssignCmd(Command.Normal, False, False) & AssignCmd(Command.DoubleWidth, False, False) & AssignCmd(Command.Center, True, False)))) & TableName & vbNewLine
                End If

                ' The closing separator is added only when a bill number or table line was written
                ' above it.
                If iPrintMemoIDOnCoupon = 57 Or iPrintMemoIDOnCoupon = 1 Or iPrintCouponTable = 57 Or iPrintCouponTable = 1 Then
                    strROrder &= (AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False)) & repstr & vbNewLine
                End If

                ' The index i is shared by both loops: the inner loop consumes all rows of the
                ' current group, and the outer loop then starts the next ticket at the first row
                ' of a new group.
                Do While i <= .Rows.Count - 1
                    ProductItem = ""
                    c5 = .Rows(i).Item("Group").ToString
                    bCutPaper = .Rows(i).Item("PCutPaperAfterPrint")

                    ' A redirect note is written when the row's source printer or station differs
                    ' from the configured one and a target station is given.
                    If (PrinterName <> .Rows(i).Item("FromPrinter").ToString Or PrinterStation <> .Rows(i).Item("FromStation").ToString) And ds.Tables(0).Rows(i).Item("ToStation").ToString <> "" Then
                        strTemp = strTemp & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, True, False) & "From: " & .Rows(i).Item("FromPrinter").ToString & " on " & .Rows(i).Item("FromStation").ToString & vbNewLine & "To: " & .Rows(i).Item("ToPrinter").ToString & " on " & .Rows(i).Item("ToStation").ToString & vbNewLine & vbNewLine
                    End If

                    strTemp = strTemp & " " & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & AssignCmd(Command.DoubleWidth, False, False) & .Rows(i).Item("Group").ToString & vbNewLine & strHeader

                    If bIsReprint Then
                        strTemp = strTemp & AssignCmd(Command.Center, False, False) & AssignCmd(Command.DoubleWidth, False, False) & AssignCmd(Command.Bold, False, True) & "===>>Re-Print<<===" & vbNewLine
                    End If
                    strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False)
                    Do While i <= .Rows.Count - 1
                        ' Rows are taken while their Group equals c5; the first differing row ends
                        ' this ticket.
                        If Not c5 <> .Rows(i).Item("Group").ToString Then

                            ' Rows whose ProductID differs from ModifierProductID get a quantity
                            ' only for forced-question items with the option set; other rows
                            ' always start with their bold quantity.
                            If .Rows(i).Item("ProductID").ToString <> .Rows(i).Item("ModifierProductID").ToString Then
                                If (iPrintFQQtyCoupon = 1 Or iPrintFQQtyCoupon = 57) And .Rows(i).Item("SaleType") = TypeOfInput.ForcedQuestionItem Then
                                    ProductItem &= Space(2) & AssignCmd(Command.Bold, False, True) & Format(.Rows(i).Item("Quantity"), strQtyFormat) & Space(1)
                                Else
                                    ProductItem &= ""
                                End If
                            Else
                                ProductItem &= AssignCmd(Command.Bold, False, True) & Format(.Rows(i).Item("Quantity"), strQtyFormat) & Space(1)
                            End If

                            ' The unit name follows the quantity for rows where ProductID equals
                            ' ModifierProductID, and for forced-question rows when both options
                            ' are set.
                            If ((iCouponUnit = 1 Or iCouponUnit = 57) AndAlso (.Rows(i).Item("ProductID").ToString = .Rows(i).Item("ModifierProductID").ToString)) Then
                                ProductItem = ProductItem & AssignCmd(Command.Bold, False, False) & .Rows(i).Item("UnitName").ToString & Space(1)
                            End If
                            If ((iCouponUnit = 1 Or iCouponUnit = 57) AndAlso (iPrintFQQtyCoupon = 57 Or iPrintFQQtyCoupon = 1) AndAlso (.Rows(i).Item("SaleType") = TypeOfInput.ForcedQuestionItem)) Then
                                ProductItem = ProductItem & AssignCmd(Command.Bold, False, False) & .Rows(i).Item("UnitName").ToString & Space(1)
                            End If
                            If iPrintItemCodeCoupon = 57 Then
                                strInventoryNo = .Rows(i).Item("ProductID").ToString
                            ElseIf iPrintItemCodeCoupon = 108 Then
                                strInventoryNo = .Rows(i).Item("UserDefinedCode").ToString
                            End If

                            ' Rows whose ProductID differs from ModifierProductID get an extra
                            ' leading space. The name column is ItemPrintName when
                            ' iPrintProductNameOtherCoupon is 1, otherwise ProductName.
                            ProductItem = ProductItem & AssignCmd(Command.Bold, False, False) & IIf(.Rows(i).Item("ProductID").ToString <> .Rows(i).Item("ModifierProductID").ToString, Space(1), "") & strInventoryNo & Space(1) & .Rows(i)(IIf(iPrintProductNameOtherCoupon = 1, "ItemPrintName", "ProductName")).ToString

                            If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintRateOnCoupon, False))) = 1 Then
                                ProductItem = ProductItem & Space(1) & Format(.Rows(i).Item("SaleRate"), HashTable4Print(Key.FormatAmount)).ToString
                            End If
                            iSalesPerson = iPrintWaitStaffCoupon
                            ' The wait-staff name is added after five spaces when enabled and not
                            ' "[none]"; each item line ends here.
                            ProductItem &= Space(1) & IIf(iSalesPerson = 1 Or iSalesPerson = 57, IIf(.Rows(i).Item("SalesPersonName").ToString.ToLower <> "[none]", (Space(5) & .Rows(i).Item("SalesPersonName").ToString), ""), "").ToString & vbNewLine
                            If (iPrintProductNameCoupon = 57 Or iPrintProductNameCoupon = 1) And .Rows(i).Item("ItemProductName").ToString <> "" Then
                                ' Extra name lines are indented by iSrlNumberColumn +
                                ' iItemCodeColumn + 2 spaces, so with 3 and 5 they start at column
                                ' 10.
                                ProductItem = ProductItem & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & .Rows(i).Item("ItemProductName").ToString & vbNewLine
                            End If
                            If (iPrintProductNameOtherCoupon = 57 Or iPrintProductNameOtherCoupon = 1) And .Rows(i).Item("ItemPrintNameOther").ToString <> "" Then
                                ProductItem = ProductItem & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & .Rows(i).Item("ItemPrintNameOther").ToString & vbNewLine
                            End If
                            i = i + 1
                            ' Leaving at the last row keeps the outer loop from reading past the
                            ' table.
                            If (i > .Rows.Count - 1) Then Exit Do
                        Else
                            Exit Do
                        End If
                    Loop
                    ' Ticket order is items, then the bill and table block, then the footer, then
                    ' trailing blank lines and, when the printer row asks for it, a cut command.
                    strTemp = strTemp & AssignCmd(Command.None, True, False) & ProductItem & strROrder & strFooterCoupon
                    For k = 0 To iNoOfLinesAfterPrint - 1
                        strTemp &= vbNewLine
                    Next
                    If bCutPaper Then strTemp &= AssignCmd(Command.Cut, False, False)
                    l = l + 1
                    If (i > .Rows.Count - 1) Then Exit Do
                    If CInt(.Rows(i).Item("SaleType")) <> TypeOfInput.UnitBreakage And CInt(.Rows(i).Item("SaleType")) <> TypeOfInput.CourseBreakage Then c5 = .Rows(i).Item("Group").ToString
                Loop
                ' Text is appended to the caller's strPosPrint only on success; on an exception
                ' the error is logged and the caller's text is returned without this sale's
                ' tickets.
                strPosPrint = strPosPrint & strTemp
                Return (strPosPrint)
            End With
        Catch ex As Exception
            log4net1.logger.Log(My.Resources.clsPrint.ErrorPrinterConnection & " : " & ex.Message, LogType.Errors)
            Return (strPosPrint)
        End Try
    End Function
End Class
