' Builds and sends food tags for the items of one or more KOTs, from a DataSet whose first table
' has one row per item, modifier or FQ line. Store-wide options, fetched after SetVariables and
' UpdateHashTable, decide whether tags print at all. Rows are walked in order, and each contiguous
' run of rows with the same KOTNumber is one group that takes its printer settings from its first
' row. For each group a header is built once, a counting pass fixes the "n of total" total, and
' every main item with its modifier and FQ lines then adds one or more tags to a buffer. The
' buffer goes to MakePrintingFile as "FT" when the group ends.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports log4net
Partial Public Class Printing


#Region "Printing"

    ''' <summary>
    ''' Prints food tags for the items of a KOT.
    ''' </summary>
    Public Sub PrintFoodTag(ByVal dblOutput As Double, ByVal dataset As DataSet, ByVal lngKOTNumber As Long, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal strKOTDate As String, ByVal strKOTime As String, ByVal SaleOperationType As Integer, ByVal MainDateDisplayFormat As String, Optional ByVal bolVoidITems As Boolean = False, Optional ByVal bIsRePrint As Boolean = False, Optional ByVal ChangeSetting As Boolean = False, Optional ByVal bLocalKOT As Boolean = False, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")

        ' An empty first table prints nothing and shows no message.
        If dataset.Tables(0).Rows.Count = 0 Then Exit Sub

        ' Without a ServerLocation nothing is printed, and the InvalidPath message is shown
        ' instead.
        If ServerLocation Is Nothing Then
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.InvalidPath, mdlStandard.MessageBoxType.fusExitOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
            Exit Sub
        End If

        ' The StationName argument is replaced by the station on the first row, so SetVariables
        ' always gets the station stored with the data.
        StationName = dataset.Tables(0).Rows(0).Item("StationName")

        ' These two calls run before any of the option fields below (iPrintFoodTag,
        ' iPrintFoodTagOn and the other tag options) are read, so their order matters.
        SetVariables(strConString, StationName, POSPrintOption, VoucherOption, ChangeSetting, "Sale")
        UpdateHashTable()

        ' No or 0 turns food tags off. The home-delivery modes print only for some orders, judged
        ' by the first row's DeliveryType. Any other value falls through and prints for every
        ' order.
        Select Case iPrintFoodTag
            Case mdlStandard.OptionResult.No
                Exit Sub
            Case 0
                Exit Sub
            Case mdlStandard.OptionResult.HomeDeliveryMode
                ' Prints only when the first row is a customer home delivery or a pickup.
                If dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.HomeDeliveryMode4Cust AndAlso dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.Pickup Then Exit Sub
            Case mdlStandard.OptionResult.HomeDeliveryMode2
                ' And and AndAlso share one precedence level and group from the left, so tags also
                ' print for any delivery type when SaleOperationType is Mode2.
                If dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.HomeDeliveryMode4Cust AndAlso dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.Pickup And SaleOperationType <> mdlStandard.OptionResult.Mode2 Then Exit Sub
            Case mdlStandard.OptionResult.HomeDeliveryMode3
                ' Same test as above, except that the SaleOperationType which still lets tags
                ' print is Mode55.
                If dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.HomeDeliveryMode4Cust AndAlso dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.Pickup And SaleOperationType <> mdlStandard.OptionResult.Mode55 Then Exit Sub
            Case mdlStandard.OptionResult.HomeDeliveryMode4
                ' Here either Mode2 or Mode55 in SaleOperationType lets tags print for any
                ' delivery type.
                If dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.HomeDeliveryMode4Cust AndAlso dataset.Tables(0).Rows(0).Item("DeliveryType") <> mdlStandard.OptionResult.Pickup And SaleOperationType <> mdlStandard.OptionResult.Mode2 And SaleOperationType <> mdlStandard.OptionResult.Mode55 Then Exit Sub
        End Select

        ' This thermal printer model uses the separate barcode routine, and none of the text
        ' building below runs.
        If iPrintFoodTagOn = mdlStandard.OptionResult.ThermalPrinter_CRW3600 Then

            PrintFoodTagBarcodeInDOS(dblOutput, lngKOTNumber, strConString, StationName, POSPrintOption, VoucherOption)
            Exit Sub
        End If

        Dim ExistingPrinter As String = ""
        Dim PrintOnK1 As Double = 0, ProductSrl As Integer = 0
        Dim ItemSrl As Integer = 0, row As Integer = 0
        Dim CancellationRemarks As String = "", ModifierProductQuantity As Double = 0
        Dim iPrinterID As Integer = 0
        Dim ModifierProductID As String = ""
        Dim sqlQuery As String = ""
        Dim text As String = ""
        Dim AccountsText As String = "", PrintRow As Integer = 0, bAddBuzzerCut As Boolean = False
        Dim strKOT1 As String = "", strTableNumber As String = "", strBillNumber As String = "", strStationName As String = "", strTagHeading As String = ""
        Dim remarks As String = "", FromPrinter As String = "", FromStation As String = "", ToPrinter As String = "", ToStation As String = ""
        Dim strHeader As String = "", strItemText As String = "", strFromStation As String = ""
        Dim zz As Integer = 0, ModifierCounter As Double = 0, bCondensed As Boolean = False, bPrintFoodTag As Boolean = False
        Dim i As Integer = 0
        Dim strAdditions As String, strFQItems As String, iItemPrintTag As Integer

        Dim sTableNumber As String = ""
        Dim strPrinterName As String = ""
        Dim LoopVariable As Integer
        Dim dt As DataTable = Nothing

        Try

            ' For a non-local KOT the command strings and widths start from the first row. The
            ' loop below reads them again from each group's first row.
            dt = dataset.Tables(0)
            'Get the Printer Print settings
            If Not bLocalKOT Then

                iCol = dt.Rows(row).Item("PNoOfCols")
                ' The width floor is 20 here, while the per-group read below uses a floor of 17.
                If iCol < 20 Then iCol = 20

                Condensed_Cmd = dt.Rows(0).Item("CondenseNormal")
                Condensed_Bold = dt.Rows(0).Item("CondenseBold")
                iCondensedCol = dt.Rows(row).Item("NoOfColsCondense")

                Normal_Cmd = dt.Rows(0).Item("StandardNormal")
                Bold_Cmd = dt.Rows(0).Item("StandardBold")
                CutPaper_Cmd = dt.Rows(0).Item("CutCommand")
                Buzzer_Cmd = dt.Rows(0).Item("BuzzerCommand")
                CenterAllign_Cmd = dt.Rows(0).Item("CenterAlign")
                LeftAllignNormal_Cmd = dt.Rows(0).Item("LeftAlign")
                BigFont_Cmd = dt.Rows(0).Item("DblWidthBold")

                ' A positive condensed column count switches to condensed mode and makes it the
                ' line width. Otherwise the condensed commands are emptied so they add nothing to
                ' the output.
                If iCondensedCol > 0 Then
                    bCondensed = True
                    iCol = iCondensedCol
                Else
                    Condensed_Cmd = ""
                    Condensed_Bold = ""
                End If
            End If

            ' Order By: 
            ' Order No:
            '               KOT  : 1234                 -----------  
            '               Table: C001                 -----------  
            Dim sBillNumber As String = dt.Rows(row).Item("VchNumber")
            ' The quantity decimals option is turned into a format mask. Example: iDecimalQtyTag 4
            ' with OptionResult.Two giving 2 yields "#.00", while a difference of 0 yields "#".
            Dim sNoOfColsStandardNormaFormat As String = "#"
            If iDecimalQtyTag <> 0 Then
                sNoOfColsStandardNormaFormat = "#" & IIf(iDecimalQtyTag - mdlStandard.OptionResult.Two = 0, "", "." & New String("0", iDecimalQtyTag - mdlStandard.OptionResult.Two)).ToString
            End If
            ExistingPrinter = ""
            ' Outer loop, one pass per KOT group. row moves forward only inside the body, through
            ' the virtual-printer skip, the counting pass or the item loop.
            Do While row <= dt.Rows.Count - 1

                'Get the Printer Print settings
                If CInt(dt.Rows(row).Item("PrinterID")) = mdlStandard.OptionResult.VirtualPrinter Then
                    ' Virtual-printer rows are passed over one at a time with nothing printed, and
                    ' control jumps to the end of the outer loop.
                    row = row + 1
                    GoTo NextRecord
                End If

                iPrinterID = dt.Rows(row).Item("PrinterID")
                FromStation = dt.Rows(row).Item("StationName")
                strPrinterName = dt.Rows(row).Item("PrinterName")


                ' Every setting from here to the condensed check comes from the group's first row,
                ' so all rows of one KOT are assumed to share a printer.
                iCol = dt.Rows(row).Item("PNoOfCols")
                If iCol < 17 Then iCol = 17

                iNoOfLinesAfterPrint = dt.Rows(row).Item("PNoOfLinesAfterPrint")
                iNoOfLinesBeforePrint = dt.Rows(row).Item("PNoOfLinesBeforePrint")
                bCutPaper = dt.Rows(row).Item("PCutPaperAfterPrint")
                iDeviceType = dt.Rows(row).Item("DriverType")
                strHTMLCSSStyle = dt.Rows(row).Item("HTMLCSSStyle")
                iDevicePort = dt.Rows(row).Item("DevicePort")
                Condensed_Cmd = dt.Rows(row).Item("CondenseNormal")
                Condensed_Bold = dt.Rows(row).Item("CondenseBold")
                iCondensedCol = dt.Rows(row).Item("NoofColsCondense")

                Normal_Cmd = dt.Rows(row).Item("StandardNormal")
                Bold_Cmd = dt.Rows(row).Item("StandardBold")
                CutPaper_Cmd = dt.Rows(row).Item("CutCommand")
                Buzzer_Cmd = dt.Rows(row).Item("BuzzerCommand")
                CenterAllign_Cmd = dt.Rows(row).Item("CenterAlign")
                LeftAllignNormal_Cmd = dt.Rows(row).Item("LeftAlign")
                BigFont_Cmd = dt.Rows(row).Item("DblWidthBold")

                If iCondensedCol > 0 Then
                    bCondensed = True
                    iCol = iCondensedCol
                Else
                    Condensed_Cmd = ""
                    Condensed_Bold = ""
                End If

                ' PrintOnK1 holds this group's KOT number. The counting pass and the item loop
                ' both stop at the first row whose KOTNumber differs, so a KOT's rows must be
                ' contiguous.
                PrintOnK1 = dt.Rows(row).Item("KOTNumber")

                If iCol = 0 Then iCol = 40
                ' repstr is the separator line: a string of "=" exactly iCol characters wide.
                repstr = New String("=", iCol)


                ' ItemSrl is borrowed here as the padding that right-aligns the tag heading.
                ' Example: iCol 40 with a 5-character user name and an 8-character heading gives
                ' 40 - (10 + 5 + 8) = 17 spaces. A negative result becomes 1.
                ItemSrl = iCol - ("Order By: ".Length + dt.Rows(row).Item("DetailUserPrintName").ToString.Length + strFoodTagHeading.Length)
                If ItemSrl < 0 Then ItemSrl = 1

                ' With the user option on, the line reads "Order By: <user>", then the padding,
                ' then the heading. Otherwise the heading stands alone.
                If iPrintUserTag = mdlStandard.OptionResult.Yes Or iPrintUserTag = mdlStandard.OptionResult.Tag Then
                    strTagHeading = AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & "Order By: " & dt.Rows(row).Item("DetailUserPrintName").ToString & Space(ItemSrl) & strFoodTagHeading & vbCrLf
                Else
                    strTagHeading = AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & strFoodTagHeading & vbCrLf
                End If

                If iPrintDateTimeTag = mdlStandard.OptionResult.Yes Or iPrintDateTimeTag = mdlStandard.OptionResult.Tag Then
                    ' The date sits at the left and the time at the right of iCol. If the formatted
                    ' date and time together are longer than iCol, no gap is left between them.
                    strTagHeading = strTagHeading & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & _
                                                                Format(ds.Tables(0).Rows(row).Item("KOTDateTime"), MainDateDisplayFormat) & _
                                                                Space(Math.Max(0, iCol - (Format(ds.Tables(0).Rows(row).Item("KOTDateTime"), MainDateDisplayFormat).Length + _
                                                                              Format(ds.Tables(0).Rows(row).Item("KOTDateTime"), MainTimeDisplayFormat).Length))) & _
                                                                Format(ds.Tables(0).Rows(row).Item("KOTDateTime"), MainTimeDisplayFormat) & vbCrLf
                End If

                ' The header starts with iNoOfLinesBeforePrint blank lines. A count of 0 or less
                ' adds none.
                strHeader = ""
                strItemText = ""
                For i = 0 To iNoOfLinesBeforePrint - 1
                    strHeader = strHeader & vbCrLf
                Next
                i = 0

                ' When the printer or station differs from the FromPrinter/FromStation columns, a
                ' centered bold banner names both the source and the target printer and station.
                If strPrinterName <> dt.Rows(row).Item("FromPrinter").ToString Or FromStation <> dt.Rows(row).Item("FromStation").ToString Then
                    strItemText = strItemText & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "From: " & dt.Rows(row).Item("FromPrinter").ToString & " on " & dt.Rows(row).Item("FromStation").ToString & _
                                                                                    vbCrLf & "To: " & dt.Rows(row).Item("ToPrinter").ToString & " on " & dt.Rows(row).Item("ToStation").ToString & vbCrLf & vbCrLf

                End If

                ' The label defaults to the table name. Delivery and pickup rows use HDSerial
                ' instead when TableName is blank or "Home Delivery". Example: a pickup with
                ' TableName "" and HDSerial 17 prints " Pickup# 17".
                sTableNumber = " Table# " & dt.Rows(row).Item("TableName").ToString

                If dt.Rows(row).Item("DeliveryType") = mdlStandard.OptionResult.HomeDeliveryMode4Cust Then
                    sTableNumber = " Delivery# " & IIf(dt.Rows(row).Item("TableName").ToString.Trim.Length = 0 Or dt.Rows(row).Item("TableName").ToString.Trim = "Home Delivery", dt.Rows(row).Item("HDSerial").ToString, dt.Rows(row).Item("TableName").ToString)
                ElseIf dt.Rows(row).Item("DeliveryType") = mdlStandard.OptionResult.Pickup Then
                    sTableNumber = " Pickup# " & IIf(dt.Rows(row).Item("TableName").ToString.Trim.Length = 0 Or dt.Rows(row).Item("TableName").ToString.Trim = "Home Delivery", dt.Rows(row).Item("HDSerial").ToString, dt.Rows(row).Item("TableName").ToString)
                ElseIf dt.Rows(row).Item("TableName") = "Quick Mode" Or dt.Rows(row).Item("TableName") = "Quick Order" Or dt.Rows(row).Item("TableName") = "Prepaid" Then
                    sTableNumber = " Order# " & IIf(dt.Rows(row).Item("HDSerial").ToString.Trim.Length <> 0, dt.Rows(row).Item("HDSerial").ToString, dt.Rows(row).Item("TableName").ToString)
                End If

                ' Without a double-width command, the table label and KOT number share one
                ' centered line, such as " Table# C001 | KOT# 1234", and appear only when a
                ' KOT-number option is set. Otherwise the table label always gets its own line and
                ' the KOT number follows on a second line.
                If BigFont_Cmd.Length = 0 Then

                    If iPrintKOTNumberOnKOT = mdlStandard.OptionResult.Yes Or iPrintKOTNumberOnKOT = mdlStandard.OptionResult.Tag Then
                        ' Yes or Tag prints the numeric KOTNumber. FromKOT2 prints the KOT1 column
                        ' as text.
                        strItemText = strItemText & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.DoubleWidth, False, False) & sTableNumber & " | KOT# " & CInt(dt.Rows(row).Item("KOTNumber")) & vbCrLf
                    ElseIf iPrintKOTNumberOnKOT = mdlStandard.OptionResult.FromKOT2 Then
                        strItemText = strItemText & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.DoubleWidth, False, False) & sTableNumber & " | KOT# " & CStr(dt.Rows(row).Item("KOT1")) & vbCrLf
                    End If

                    ' IIf evaluates both branches. Non-OPOS devices get OPOS_RefreshCommand, while
                    ' Impact_OPOS devices get the normal and left-align commands converted by
                    ' ChangeToAsciiCharacter. The condensed command is converted and added in both
                    ' cases.
                    strItemText = strItemText & IIf(iDeviceType <> mdlStandard.OptionResult.Impact_OPOS, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) &
                                                 ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString &
                                                 ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString &
                                                 vbCrLf
                Else

                    strItemText = strItemText & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.DoubleWidth, False, False) & sTableNumber & vbCrLf & _
                                                    IIf(iDeviceType <> mdlStandard.OptionResult.Impact_OPOS, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) &
                                                    ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString() & _
                                                 ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString()

                    If iPrintKOTNumberOnKOT = mdlStandard.OptionResult.Yes Or iPrintKOTNumberOnKOT = mdlStandard.OptionResult.Tag Then
                        strItemText = strItemText & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.DoubleWidth, False, False) & " KOT# " & CInt(dt.Rows(row).Item("KOTNumber")) & vbCrLf
                    ElseIf iPrintKOTNumberOnKOT = mdlStandard.OptionResult.FromKOT2 Then
                        strItemText = strItemText & AssignCmd(Command.Bold, False, True) & AssignCmd(Command.DoubleWidth, False, False) & " KOT# " & CStr(dt.Rows(row).Item("KOT1")) & vbCrLf
                    End If

                    strItemText = strItemText & IIf(iDeviceType <> mdlStandard.OptionResult.Impact_OPOS, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) &
                                                 ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString &
                                                 ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString &
                                                 vbCrLf

                End If

                If iPrintMemoIDTag = mdlStandard.OptionResult.Yes Or iPrintMemoIDTag = mdlStandard.OptionResult.Tag Then
                    ' The bill number comes from the first row of the whole table, so every group
                    ' shows the same Bill# line, centered to iCol.
                    strTagHeading = strTagHeading & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & mdlStandard.PadCharacter("Bill# " & sBillNumber, iCol, " ", mdlStandard.FillDirection.FillAtCenter, mdlStandard.FillDirection.FillAtRight) & vbCrLf
                End If
                ' The heading block always ends with the separator. The extra vbCrLf is added when
                ' the header is assembled.
                strTagHeading = strTagHeading & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.None, True, False) & repstr

                ' Order on paper: blank lines, banner and table/KOT first, then Order By,
                ' date/time, Bill# and the separator.
                strHeader = strHeader & strItemText & strTagHeading & vbCrLf

                ' text keeps the finished header, which is repeated at the top of every tag in
                ' this group.
                text = strHeader
                LoopVariable = row
                ' ModifierCounter is the total in "n of total". It is reset per group and filled
                ' by the counting pass below.
                ModifierCounter = 0

                ' Counting pass that sets the total in "n of total" for this KOT. Only main item
                ' rows count, meaning ProductID equals ModifierProductID, the row is not
                ' cancelled, and PrintTag is neither No nor False. OnItem and OnModifier add 1 and OnQty adds
                ' the quantity. Example: an OnQty item with quantity 3 and an OnItem item with
                ' quantity 2 give a total of 4. Other PrintTag values add nothing.
                i = row
                Do While i <= dt.Rows.Count - 1 AndAlso PrintOnK1 = CDbl(dt.Rows(i).Item("KOTNumber"))

                    If dt.Rows(i).Item("PrintTag") = mdlStandard.OptionResult.No Or dt.Rows(i).Item("PrintTag") = mdlStandard.OptionResult.False Then
                        i = i + 1
                    ElseIf dt.Rows(i).Item("ProductID").ToString <> dt.Rows(i).Item("ModifierProductID").ToString Then
                        i = i + 1
                    ElseIf dt.Rows(i).Item("CancellationReasonID") > 0 Then
                        i = i + 1
                    Else
                        If dt.Rows(i).Item("PrintTag") = mdlStandard.OptionResult.OnItem OrElse dt.Rows(i).Item("PrintTag") = mdlStandard.OptionResult.OnModifier Then
                            ModifierCounter = ModifierCounter + 1
                        ElseIf dt.Rows(i).Item("PrintTag") = mdlStandard.OptionResult.OnQty Then
                            ModifierCounter = ModifierCounter + dt.Rows(i).Item("Quantity")
                        End If
                        i = i + 1
                    End If

                Loop

                ' A group with no countable item produces no tags and no print call. row jumps
                ' past the group to where the counting pass stopped.
                If ModifierCounter <= 0 Then
                    row = i
                    Continue Do
                End If

                ' From here ItemSrl is the running tag number, starting at 1 for each group.
                ItemSrl = 1

                Do While row <= dt.Rows.Count - 1 AndAlso PrintOnK1 = CDbl(dt.Rows(row).Item("KOTNumber"))

                    ' Cancelled rows and rows whose PrintTag is No or False are skipped one by one
                    ' at the start of an item.
                    If dt.Rows(row).Item("CancellationReasonID") > 0 Then
                        row = row + 1
                        Continue Do
                    ElseIf dt.Rows(row).Item("PrintTag") = mdlStandard.OptionResult.No Or dt.Rows(row).Item("PrintTag") = mdlStandard.OptionResult.False Then
                        row = row + 1
                        Continue Do
                    End If

                    ' Per-item state. The quantity read here is replaced once the main row of the
                    ' item is reached.
                    ModifierProductID = dt.Rows(row).Item("ModifierProductID")
                    strItemText = ""
                    iItemPrintTag = dt.Rows(row).Item("PrintTag")
                    ModifierProductQuantity = dt.Rows(row).Item("Quantity")
                    strAdditions = ""
                    strFQItems = ""

                    ' Consumes the contiguous rows that share this ModifierProductID in the same
                    ' KOT: the main item plus its modifier (SaleType 5) and FQ (SaleType 6) rows.
                    Do While row <= dt.Rows.Count - 1
                        If PrintOnK1 <> CDbl(dt.Rows(row).Item("KOTNumber")) OrElse ModifierProductID <> dt.Rows(row).Item("ModifierProductID") Then Exit Do

                        If dt.Rows(row).Item("ProductID").ToString <> dt.Rows(row).Item("ModifierProductID").ToString Then
                            ' Non-main modifier rows are dropped when the modifier option is No or
                            ' 0, and FQ rows when the FQ option is No or 0.
                            If (iPrintModifierTag = mdlStandard.OptionResult.No Or iPrintModifierTag = 0) AndAlso dt.Rows(row).Item("SaleType") = 5 Then
                                row = row + 1
                                Continue Do
                            ElseIf (iPrintFQTag = mdlStandard.OptionResult.No Or iPrintFQTag = 0) AndAlso dt.Rows(row).Item("SaleType") = 6 Then
                                row = row + 1
                                Continue Do
                            End If
                        End If
                        If (dt.Rows(row).Item("ProductID").ToString = dt.Rows(row).Item("ModifierProductID").ToString) Then
                            ' An OnItem or OnModifier item prints its real quantity on a single tag. Any
                            ' other item prints "1" and gets one tag per unit. Example: quantity 3
                            ' gives three tags, each showing 1.
                            If iItemPrintTag = mdlStandard.OptionResult.OnModifier OrElse iItemPrintTag = mdlStandard.OptionResult.OnItem Then
                                strItemText = strItemText & AssignCmd(Command.Bold, False, True) & Format(dt.Rows(row).Item("Quantity"), HashTable4Print(clsPrint.Printing.Key.FormatKOTQty)).ToString & Space(1)
                                ' A quantity of 1 makes the tag loop below run exactly once for
                                ' this item.
                                ModifierProductQuantity = 1
                            Else
                                strItemText = strItemText & AssignCmd(Command.Bold, False, True) & Format(1, HashTable4Print(clsPrint.Printing.Key.FormatKOTQty)).ToString & Space(1)
                                ' The row's quantity becomes the number of tags for this item.
                                ModifierProductQuantity = dt.Rows(row).Item("Quantity")
                            End If

                            If iPrintUnitTag = mdlStandard.OptionResult.Yes Or iPrintUnitTag = mdlStandard.OptionResult.Tag Then
                                strItemText = strItemText & dt.Rows(row).Item("UnitName").ToString & Space(1)
                            End If
                            ' Yes adds the ProductID, ItemCodeOther adds the UserDefinedCode, and
                            ' any other value adds no code.
                            If iPrintCodeTag = mdlStandard.OptionResult.Yes Then
                                strItemText = strItemText & dt.Rows(row).Item("ProductID").ToString & Space(1)
                            ElseIf iPrintCodeTag = mdlStandard.OptionResult.ItemCodeOther Then
                                strItemText = strItemText & dt.Rows(row).Item("UserDefinedCode").ToString & Space(1)
                            End If
                        End If
                        If CInt(dt.Rows(row).Item("SaleType")) = 5 AndAlso dt.Rows(row).Item("ProductID").ToString <> dt.Rows(row).Item("ModifierProductID").ToString Then
                            ' ShowAllModifiersOnSingleLine puts each modifier name on its own
                            ' line, with remarks indented 2 spaces below it.
                            ' ShowAllModifiersDifferentLines joins names with "/", remarks in
                            ' parentheses. Example: "Cheese (extra)/Onion/", with a trailing "/".
                            ' Other values add nothing.
                            If iPrintModifierTag = ModifierDetailsPrintOption.ShowAllModifiersOnSingleLine Then
                                strAdditions = strAdditions & IIf(strAdditions <> "", vbCrLf, "") & dt.Rows(row).Item("ProductName").ToString
                                If CStr(dt.Rows(row).Item("Remarks")) <> "" Then strAdditions = strAdditions & vbCrLf & Space(2) & CStr(dt.Rows(row).Item("Remarks"))
                            ElseIf iPrintModifierTag = ModifierDetailsPrintOption.ShowAllModifiersDifferentLines Then
                                strAdditions = strAdditions & dt.Rows(row).Item("ProductName").ToString
                                If CStr(dt.Rows(row).Item("Remarks")) <> "" Then strAdditions = strAdditions & " (" & CStr(dt.Rows(row).Item("Remarks")) & ")"
                                strAdditions = strAdditions & "/"
                            End If
                        ElseIf CInt(dt.Rows(row).Item("SaleType")) = 6 AndAlso dt.Rows(row).Item("ProductID").ToString <> dt.Rows(row).Item("ModifierProductID").ToString Then
                            ' FQ rows follow the same two layouts as modifiers, driven by
                            ' iPrintFQTag and collected in strFQItems.
                            If iPrintFQTag = FQDetailsPrintOption.ShowAllFQsOnSingleLine Then
                                strFQItems = strFQItems & IIf(strFQItems <> "", vbCrLf, "") & dt.Rows(row).Item("ProductName").ToString
                                If CStr(dt.Rows(row).Item("Remarks")) <> "" Then strFQItems = strFQItems & vbCrLf & Space(2) & CStr(dt.Rows(row).Item("Remarks"))
                            ElseIf iPrintFQTag = FQDetailsPrintOption.ShowAllFQsDifferentLines Then
                                strFQItems = strFQItems & dt.Rows(row).Item("ProductName").ToString
                                If CStr(dt.Rows(row).Item("Remarks")) <> "" Then strFQItems = strFQItems & " (" & CStr(dt.Rows(row).Item("Remarks")) & ")"
                                strFQItems = strFQItems & "/"
                            End If
                        Else
                            ' Main rows, and any non-main rows that are neither type 5 nor 6,
                            ' print their name. ItemPrintName is used when the other-language
                            ' option is ModiferOtherItemPrintName, else ProductName. Remarks
                            ' follow on a line indented 2 spaces.
                            strItemText = strItemText & dt.Rows(row).Item(IIf(iPrintProductNameOtherFoodTag = OtherLanguagePrintIndicator.ModiferOtherItemPrintName, "ItemPrintName", "ProductName")).ToString & vbCrLf
                            If CStr(dt.Rows(row).Item("Remarks")) <> "" Then strItemText = strItemText & Space(2) & CStr(dt.Rows(row).Item("Remarks")) & vbCrLf
                        End If

                        If (dt.Rows(row).Item("ProductID").ToString = dt.Rows(row).Item("ModifierProductID").ToString) Then

                            ' Extra name lines are indented past the serial and code columns.
                            ' Example: widths 3 and 5 give (3 + 1) + (5 + 1) = 10 spaces.
                            If ((iPrintProductNameFoodTag = mdlStandard.OptionResult.Yes Or iPrintProductNameFoodTag = mdlStandard.OptionResult.Tag) And (dt.Rows(row).Item("ItemProductName").ToString <> "")) Then strItemText = strItemText & Space((iSrlNumberColumn + 1) + (iItemCodeColumn + 1)) & dt.Rows(row).Item("ItemProductName").ToString & vbCrLf
                            If ((iPrintProductNameOtherFoodTag = mdlStandard.OptionResult.Yes Or iPrintProductNameOtherFoodTag = mdlStandard.OptionResult.Tag) And (dt.Rows(row).Item("ItemPrintNameOther").ToString <> "")) Then strItemText = strItemText & Space((iSrlNumberColumn + 1) + (iItemCodeColumn + 1)) & dt.Rows(row).Item("ItemPrintNameOther").ToString & vbCrLf
                            ' With Yes the product remark line is always added, even when empty.
                            ' With Tag it is added only when not empty.
                            If (iPrintPOSRemarkTag = mdlStandard.OptionResult.Yes Or (iPrintPOSRemarkTag = mdlStandard.OptionResult.Tag AndAlso dt.Rows(row).Item("ProductRemarks").ToString <> "")) Then strItemText = strItemText & dt.Rows(row).Item("ProductRemarks").ToString & vbCrLf

                        End If

                        row = row + 1
                    Loop

                    ' Modifier lines, then FQ lines, follow the item text on every tag of this
                    ' item.
                    If strAdditions.Length > 0 Then strItemText = strItemText & strAdditions & vbCrLf

                    If strFQItems.Length > 0 Then strItemText = strItemText & strFQItems & vbCrLf

                    ' One tag per whole unit left in ModifierProductQuantity. Example: 2.5 gives
                    ' two tags, and 0.5 gives none. Each tag is header, item text, separator, then
                    ' "TP# <total>", 10 spaces and "<n> of <total>". Example: with a total of 4,
                    ' an OnQty item of quantity 3 yields "1 of 4", "2 of 4" and "3 of 4".
                    If ModifierProductQuantity >= 1 Then
                        Do While ModifierProductQuantity >= 1
                            ExistingPrinter = ExistingPrinter & text & strItemText & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.None, True, False) & repstr & vbCrLf
                            ExistingPrinter = ExistingPrinter & "TP# " & ModifierCounter & Space(10) & ItemSrl & " of " & ModifierCounter & vbCrLf
                            ' The cut and buzzer commands are added after each tag only when paper
                            ' cutting is on and the device is Impact_OPOS.
                            If bCutPaper AndAlso iDeviceType = mdlStandard.OptionResult.Impact_OPOS Then
                                ExistingPrinter = ExistingPrinter & AssignCmd(Command.Cut, False, False) & AssignCmd(Command.Buzzer, False, False)
                            End If
                            ModifierProductQuantity = ModifierProductQuantity - 1
                            ItemSrl = ItemSrl + 1
                        Loop
                    End If

                    ' Leaving here when rows run out means the group's buffer is still sent below.
                    ' Otherwise the item loop tests the next row against PrintOnK1.
                    If row > dt.Rows.Count - 1 Then
                        Exit Do
                    Else
                        strHeader = ""
                    End If

                Loop




                ' The buffered tags for this KOT and printer are sent as "FT". The buffer is
                ' always cleared, and PrintOnK1 moves to the next row's KOT only when
                ' MakePrintingFile returns True.
                If MakePrintingFile(FromStation, ExistingPrinter, strPrinterName, PrintOnK1, "FT", 0, "", strBillNumber, Nothing, iReturnType, strReturnString) Then
                    ExistingPrinter = ""
                    If row > dt.Rows.Count - 1 Then
                        Exit Do
                    End If
                    ' The outer loop reads KOTNumber again from this row at the top of its next
                    ' pass, so PrintOnK1 is set there in either branch.
                    PrintOnK1 = dt.Rows(row).Item("KOTNumber")
                Else
                    ExistingPrinter = ""
                End If

' Target of the virtual-printer skip, which goes straight to the next pass of the outer loop.
NextRecord:
            Loop

            dt = Nothing

        Catch ex As Exception
            ' Any exception stops all remaining tags, discards the tags still buffered and shows
            ' the exception message with an OK button.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
        End Try
    End Sub

#End Region



End Class
