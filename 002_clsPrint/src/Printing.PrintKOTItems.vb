' Builds KOT text from the rows of a dataset and hands each ticket to MakePrintingFile for the
' printer and station named in its rows. PrintKOTItems walks the first table with one shared
' cursor. A run of rows with the same KOTNumber becomes one ticket, and inside it each run with
' the same Group and CancellationReasonID becomes an item block drawn by KOTItem. Printer width
' and control codes live in class-level fields shared with AssignCmd and the other Printing
' members, so they are reloaded from each row before that row's header is built. Each loop stops
' at the first row that differs, so rows must arrive grouped by KOT number, group and cancellation
' reason. When the first row asks for a local KOT, the method calls itself once more in local mode
' to send copies to the local bill printer.
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Text.RegularExpressions
Imports clsGeneral.clsGeneral
Imports System.Runtime.InteropServices


Partial Public Class Printing
    ''' <summary>
    ''' Returns True only when the row walk ends without an exception, and False on every early exit
    ''' or error. With iReturnType 2, each ticket's output is gathered from MakePrintingFile and
    ''' appended to strReturnString behind a "~!@#Printer_On_Station:" marker that names the printer
    ''' and station. Other values pass strReturnString straight through to MakePrintingFile.
    ''' </summary>
    Public Function PrintKOTItems(ByVal dblOutput As Double, ByVal dataset As DataSet, ByVal lngKOTNumber As Long, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal strKOTDate As String, ByVal strKOTime As String, ByVal SaleOperationType As Integer, ByVal MainDateDisplayFormat As String, Optional ByVal bolVoidITems As Boolean = False, Optional ByVal bIsRePrint As Boolean = False, Optional ByVal ChangeSetting As Boolean = False, Optional ByVal bLocalKOT As Boolean = False, Optional ByVal bMoveTableKOT As Boolean = False, Optional ByVal strOldTable As String = "", Optional ByRef KOTData As DataTable = Nothing, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "") As Boolean

        ' An empty first table returns quietly, with no message, unlike the missing server
        ' location below.
        If dataset.Tables(0).Rows.Count = 0 Then Return False
        ' With no server location, a message is shown and False is returned, as nothing
        ' is printed.
        If ServerLocation Is Nothing = True Then
            PrintKOTItems = False
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.InvalidPath, MessageBoxType.fusExitOnly, "", True, 0, MessageFocusButton.fus1stButton)
            Exit Function
        End If
        ' In local mode every ticket belongs to the voucher's own station, so the name comes from
        ' VchStationName. Otherwise the kitchen station of the first row is used to load the
        ' settings.
        If bLocalKOT = True Then
            StationName = dataset.Tables(0).Rows(0)("VchStationName")
        Else
            StationName = dataset.Tables(0).Rows(0)("StationName")
        End If
        ' With no station name there is nothing to load settings for, so the method stops before
        ' SetVariables runs.
        If StationName = "" Then Return False
        '' print the KOT''
        Call SetVariables(strConString, StationName, POSPrintOption, VoucherOption, ChangeSetting, "Sale")
        ' Both setup calls run before any of the option fields, starting with iPrintKOT, are
        ' tested below. HashTable4Print is read later for the KOTQty format.
        Call UpdateHashTable()

        '' print the KOT only if the KOT print option is not set to none''
        If iPrintKOT = 58 Or iPrintKOT = 0 Then Return False

        ' help in totalling quantity
        Dim dblTotalQty As Double = 0
        Dim strBillNumber As String = ""
        Dim strString As String = "", strPrnDetails As String = "", strGroup As String = ""
        Dim intCancellationReasonID As Integer = 0, n As Integer = 0, i As Integer = 0
        ' r is the one row cursor for every nested loop. It only moves forward, so each row
        ' reaches the item loop at most once. The pending-order scans use i instead and leave r
        ' untouched.
        Dim r As Integer = 0, lngPrinterID As Integer = 0
        ' strPrinterCopy holds the totals block of the last finished ticket and stays empty until
        ' the first one is built. The group break inside the item loops appends it before starting
        ' a new slip.
        Dim strGroupName As String = "", strPrinterCopy As String = "", dblKOTNumber As Double = 0, strKOT1 As String = ""
        Dim strDeliveryDateTime As String = "", strStation As String = "", strPrinter As String = ""
        Dim strPendingOrder As String = "", bOnlineprint As Boolean = False, bCondensedPrint As Boolean = False
        Dim strCancelledOrder As String
        Try
            With dataset.Tables(0)

                ' In local mode these fields keep whatever the last kitchen-printer row left in
                ' them, because the recursive call skips every reload.
                If bLocalKOT = False Then
                    iCol = .Rows(r)("PNoOfCols")
                    iNoOfCopies = .Rows(r)("NumberOfCopy")
                    ' The preload enforces at least 20 columns, but the per-row reload below
                    ' allows 17. Condensed mode then replaces the width whenever NoOfColsCondense
                    ' is positive.
                    If iCol < 20 Then iCol = 20
                    Condensed_Cmd = .Rows(0)("CondenseNormal")
                    Condensed_Bold = .Rows(0)("CondenseBold")
                    iCondensedCol = .Rows(r)("NoOfColsCondense")
                    Normal_Cmd = .Rows(0)("StandardNormal")
                    Bold_Cmd = .Rows(0)("StandardBold")
                    CutPaper_Cmd = .Rows(0)("CutCommand")
                    Buzzer_Cmd = .Rows(0)("BuzzerCommand")
                    CenterAllign_Cmd = .Rows(0)("CenterAlign")
                    LeftAllignNormal_Cmd = .Rows(0)("LeftAlign")
                    BigFont_Cmd = .Rows(0)("DblWidthBold")
                    If iCondensedCol > 0 Then
                        bCondensedPrint = True
                        iCol = iCondensedCol
                    Else
                        ' Clearing the condensed codes when no condensed width is set stops
                        ' ChangeToAsciiCharacter(Condensed_Cmd, ...) from emitting a stray mode
                        ' switch later.
                        Condensed_Cmd = ""
                        Condensed_Bold = ""
                    End If
                End If

                ' The bill number comes from row 0 only and is printed on the totals line of every
                ' ticket this call builds.
                strBillNumber = .Rows(r)("VchNumber")
                ' The decimal count is iDecimalKOTQty minus 113. For example, 115 gives "#.00" and
                ' 113 gives "#".
                Dim FormatQty As String = "#" & IIf(iDecimalKOTQty - 113 = 0, "", "." & New String("0", iDecimalKOTQty - 113)).ToString
                While r <= .Rows.Count - 1

                    ' Rows for printer ID 1 are skipped in the kitchen pass. The local pass still
                    ' takes them.
                    If CInt(.Rows(r)("PrinterID")) = 1 And bLocalKOT = False Then
                        r = r + 1
                        Continue While
                    End If

                    lngPrinterID = .Rows(r)("PrinterID")
                    strStation = .Rows(r)("StationName")
                    strPrinter = .Rows(r)("PrinterName")
                    ' Every kitchen row reloads width, copy count, feed lines, cut flag, device
                    ' type and control codes, so a ticket uses the settings of the printer its own
                    ' rows name.
                    If bLocalKOT = False Then
                        iCol = .Rows(r)("PNoOfCols")
                        iNoOfCopies = .Rows(r)("NumberOfCopy")
                        If iCol < 17 Then iCol = 17
                        iNoOfLinesAfterPrint = .Rows(r)("PNoOfLinesAfterPrint")
                        iNoOfLinesBeforePrint = .Rows(r)("PNoOfLinesBeforePrint")
                        bCutPaper = .Rows(r)("PCutPaperAfterPrint")
                        iDeviceType = .Rows(r)("DriverType")
                        strHTMLCSSStyle = .Rows(0)("HTMLCSSStyle")
                        iDevicePort = .Rows(r)("DevicePort")
                        Condensed_Cmd = .Rows(r)("CondenseNormal")
                        Condensed_Bold = .Rows(r)("CondenseBold")
                        iCondensedCol = .Rows(r)("NoofColsCondense")
                        Normal_Cmd = .Rows(r)("StandardNormal")
                        Bold_Cmd = .Rows(r)("StandardBold")
                        CutPaper_Cmd = .Rows(r)("CutCommand")
                        Buzzer_Cmd = .Rows(r)("BuzzerCommand")
                        CenterAllign_Cmd = .Rows(r)("CenterAlign")
                        LeftAllignNormal_Cmd = .Rows(r)("LeftAlign")
                        BigFont_Cmd = .Rows(r)("DblWidthBold")
                        If iCondensedCol > 0 Then
                            bCondensedPrint = True
                            iCol = iCondensedCol
                        Else
                            Condensed_Cmd = ""
                            Condensed_Bold = ""
                        End If
                        ' dblKOTNumber picks the ticket that the inner loop consumes. In local
                        ' mode it is only set at the bottom of the outer loop, from the row that
                        ' ends the previous ticket.
                        dblKOTNumber = .Rows(r)("KOTNumber")
                        strKOT1 = .Rows(r)("KOT1")
                    End If
                    ' A delivery time is passed on only when it is later than the KOT time. An
                    ' equal or earlier value becomes an empty string.
                    If .Rows(r)("DeliveryDateTime") > .Rows(r)("KOTDateTime") Then
                        strDeliveryDateTime = .Rows(r)("DeliveryDateTime")
                    Else
                        strDeliveryDateTime = ""
                    End If

                    ' For an Integer, Nothing means 0. The kitchen pass already holds at least 17
                    ' columns, so this 40-column fallback can only apply in local mode.
                    If iCol = Nothing Then iCol = 40
                    ' repstr is the full-width rule used under the header, around the totals and
                    ' after the pax line.
                    repstr = New String("=", iCol)

                    Dim dMaxNCol As Integer
                    ' This is the gap that pushes strCouponHeader to the right edge. For example,
                    ' width 40, a 4-character user name and a 6-character coupon header give 40 -
                    ' (10 + 4 + 6) = 20 spaces. A negative result becomes 1, but an exact 0 stays
                    ' 0.
                    dMaxNCol = iCol - (("Order By: ").Length + .Rows(r)("DetailUserPrintName").ToString.Length() + strCouponHeader.Length)
                    If dMaxNCol < 0 Then dMaxNCol = 1
                    strGroupName = AssignCmd(Printing.Command.Normal, False, False)
                    strGroupName = strGroupName & AssignCmd(Printing.Command.Left, True, False) & "Order By: " & .Rows(r)("DetailUserPrintName").ToString.ToString() & Space(dMaxNCol) & strCouponHeader & vbNewLine

                    If iPrintKOTDateTime = 57 Or iPrintKOTDateTime = 1 Then
                        strGroupName = strGroupName & AssignCmd(Printing.Command.Normal, False, False)
                        ' The date is printed at the left and the time at the right. Math.Max
                        ' keeps Space from getting a negative count when the two formatted strings
                        ' are wider than the line.
                        strGroupName = strGroupName & AssignCmd(Printing.Command.Left, True, False) & Format(ds.Tables(0).Rows(r)("KOTDateTime"), MainDateDisplayFormat) & Space(Math.Max(0, iCol - (Format(ds.Tables(0).Rows(r)("KOTDateTime"), MainDateDisplayFormat).Length + Format(ds.Tables(0).Rows(r)("KOTDateTime"), MainTimeDisplayFormat).Length))) & Format(ds.Tables(0).Rows(r)("KOTDateTime"), MainTimeDisplayFormat) & vbNewLine
                    End If

                    '' split the order by into lines''''
                    If .Rows(0)("ServiceModeName") <> "" Then
                        ' When a tag follows, " | " replaces the line break so the service mode
                        ' and the tag order share one bold centred line.
                        strGroupName = strGroupName & (AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & .Rows(0)("ServiceModeName")) & IIf((.Rows(0)("TagOfTable")) <> "", " | ", vbNewLine)
                    End If
                    If .Rows(0)("TagOfTable") <> "" Then
                        strGroupName = strGroupName & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "Tag Order# " & .Rows(0)("TagOfTable") & vbNewLine & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, False, False)
                    End If
                    If .Rows(0)("RoomName") <> "" Then
                        strGroupName = strGroupName & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "Room# " & .Rows(0)("RoomName") & vbNewLine & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, False, False)
                    End If
                    Dim strAddress As String
                    ' Named customers are printed except customer "00001" and rows whose card ID
                    ' equals the name.
                    If Val(GetOptionData(POSPrintOption, OptionID.PrintKOTCustInfo, False)) = 57 Or Val(GetOptionData(POSPrintOption, OptionID.PrintKOTCustInfo, False)) = 1 Then
                        If dataset.Tables(0).Rows(0)("Cu_CustomerID").ToString <> "00001" AndAlso dataset.Tables(0).Rows(0)("Cu_CardID").ToString <> dataset.Tables(0).Rows(0)("Cu_Name").ToString Then
                            strGroupName = strGroupName & AssignCmd(Printing.Command.None, True, False) & dataset.Tables(0).Rows(0)("Cu_Salutation").ToString & " " & dataset.Tables(0).Rows(0)("Cu_Name").ToString & " " & dataset.Tables(0).Rows(0)("Cu_Mobile").ToString & vbNewLine
                        End If
                        strAddress = ""
                        ' The address is built from non-empty parts, skipping "[None]". For
                        ' example, number "12", street "Main Rd" and locality "North" give "12/
                        ' Main Rd", a line break, "North" and another line break. Without a
                        ' number, the "/ " prefix is dropped.
                        If (dataset.Tables(0).Rows(0)("Cu_StreetNumber").ToString <> "") Then strAddress = dataset.Tables(0).Rows(0)("Cu_StreetNumber").ToString
                        If (dataset.Tables(0).Rows(0)("Cu_StreetName").ToString <> "" AndAlso dataset.Tables(0).Rows(0)("Cu_StreetName") <> "[None]") Then strAddress = strAddress & (IIf(strAddress.Length > 0, "/ ", "") & dataset.Tables(0).Rows(0)("Cu_StreetName").ToString & vbNewLine)
                        If (dataset.Tables(0).Rows(0)("Cu_LocalityName").ToString <> "" AndAlso dataset.Tables(0).Rows(0)("Cu_LocalityName") <> "[None]") Then strAddress = strAddress & dataset.Tables(0).Rows(0)("Cu_LocalityName").ToString & vbNewLine
                        If strAddress <> "" Then
                            strGroupName = strGroupName & strAddress
                        End If
                    End If
                    If Val(GetOptionData(POSPrintOption, OptionID.PrintKOTCustAdd, False)) = 57 Or Val(GetOptionData(POSPrintOption, OptionID.PrintKOTCustAdd, False)) = 1 Then
                        strGroupName = strGroupName & AddCustomerAddress(dataset, False, False)
                    End If

                    ' strGroupName now holds the complete lower header ending in the rule. It is
                    ' kept so the group break and the reprint path can repeat it on each new slip.
                    strGroupName = strGroupName & AssignCmd(Printing.Command.Normal, True, False) & repstr
                    strString = ""
                    strPrnDetails = ""
                    ' strString is rebuilt for each kitchen row that starts a ticket. It begins
                    ' with the printer's configured blank lines, then the COPY banner in local
                    ' mode.
                    For n = 0 To iNoOfLinesBeforePrint - 1
                        strString = strString & vbNewLine
                    Next
                    If bLocalKOT = True Then
                        strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & "===>> COPY <<===" & vbNewLine
                    End If
                    n = 0
                    ' The From/To block appears only when this row's printer or station differs
                    ' from the one it came from. It shows where the items were routed.
                    If strPrinter <> .Rows(r)("FromPrinter").ToString Or strStation <> .Rows(r)("FromStation").ToString Then
                        strPrnDetails = AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "From: " & .Rows(r)("FromPrinter").ToString & " on " & .Rows(r)("FromStation").ToString & vbNewLine & "To: " & .Rows(r)("ToPrinter").ToString & " on " & .Rows(r)("ToStation").ToString & vbNewLine & vbNewLine
                    End If
                    Dim strtable As String = " Table# " & .Rows(r)("TableName").ToString
                    ' The label defaults to "Table#". Delivery and pickup fall back to HDSerial
                    ' when the table name is blank or "Home Delivery". For example, a delivery
                    ' with a blank table name and HDSerial 17 prints " Delivery# 17".
                    If .Rows(r)("DeliveryType") = OptionResult.HomeDeliveryMode4Cust Then
                        strtable = " Delivery# " & IIf(.Rows(r)("TableName").ToString.Trim.Length = 0 Or .Rows(r)("TableName").ToString.Trim = "Home Delivery", .Rows(r)("HDSerial").ToString, .Rows(r)("TableName").ToString)
                    ElseIf .Rows(r)("DeliveryType") = OptionResult.Pickup Then
                        strtable = " Pickup# " & IIf(.Rows(r)("TableName").ToString.Trim.Length = 0 Or .Rows(r)("TableName").ToString.Trim = "Home Delivery", .Rows(r)("HDSerial").ToString, .Rows(r)("TableName").ToString)
                    ' Quick, quick-order and prepaid sales show HDSerial when it has a value, and
                    ' otherwise the mode name itself.
                    ElseIf .Rows(r)("TableName") = "Quick Mode" Or .Rows(r)("TableName") = "Quick Order" Or .Rows(r)("TableName") = "Prepaid" Then
                        strtable = " Order# " & IIf(.Rows(r)("HDSerial").ToString.Trim.Length <> 0, .Rows(r)("HDSerial").ToString, .Rows(r)("TableName").ToString)
                    End If
                    ' For a moved table, the old table name replaces the label. The new table is
                    ' printed later inside the item loop as "Moved to Table#".
                    If bMoveTableKOT Then
                        strtable = "Table# " & strOldTable
                        ' Without a double-width code, the label and the MOVED mark share one
                        ' centred line. With one, they are printed on two separate lines.
                        If BigFont_Cmd.Length = 0 Then
                            ' After large text, device type 212 gets the raw Normal and LeftAlign
                            ' codes back through ChangeToAsciiCharacter. Other devices get
                            ' OPOS_RefreshCommand. In both cases the condensed code follows, so
                            ' the body returns to body width.
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & strtable & " >>>> MOVED <<<< " & vbNewLine & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                        Else
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & strtable & vbNewLine & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " >>>> MOVED <<<< " & vbNewLine & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                        End If
                        ' Options 57 and 1 print the numeric KOTNumber as an integer. Option 707
                        ' prints the KOT1 text. Any other value prints no KOT number.
                        If iPrintKOTNumberOnKOT = 57 Or iPrintKOTNumberOnKOT = 1 Then
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " KOT# " & CInt(.Rows(r)("KOTNumber")) & vbNewLine
                        ElseIf iPrintKOTNumberOnKOT = 707 Then
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " KOT# " & .Rows(r)("KOT1") & vbNewLine
                        End If
                        strPrnDetails = strPrnDetails & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                    Else
                        ' Here the KOT number shares the table line, joined by " | ". If neither
                        ' number option matches, the table label itself is left out of this
                        ' branch.
                        If BigFont_Cmd.Length = 0 Then
                            If iPrintKOTNumberOnKOT = 57 Or iPrintKOTNumberOnKOT = 1 Then
                                strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & strtable & " | KOT# " & CInt(.Rows(r)("KOTNumber")) & vbNewLine
                            ElseIf iPrintKOTNumberOnKOT = 707 Then
                                strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & strtable & " | KOT# " & .Rows(r)("KOT1") & vbNewLine
                            End If
                            strPrnDetails = strPrnDetails & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                        Else
                            strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & strtable & vbNewLine & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True) & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString).ToString
                            If iPrintKOTNumberOnKOT = 57 Or iPrintKOTNumberOnKOT = 1 Then
                                strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " KOT# " & CInt(.Rows(r)("KOTNumber")) & vbNewLine
                            ElseIf iPrintKOTNumberOnKOT = 707 Then
                                strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " KOT# " & .Rows(r)("KOT1") & vbNewLine
                            End If
                            strPrnDetails = strPrnDetails & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString
                        End If
                    End If
                    ' The pax line is added only when the option is on and NoOfPax is not zero. It
                    ' and the plain branch both close the upper header with the rule. For a moved
                    ' table without pax, no rule is added at this point.
                    If (Val(GetOptionData(POSPrintOption, OptionID.KOTNoOfPax, False)) = 57 Or Val(GetOptionData(POSPrintOption, OptionID.KOTNoOfPax, False)) = 1) AndAlso CInt(.Rows(r)("NoOfPax")) <> 0 Then
                        strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Bold, False, True) & AssignCmd(Printing.Command.DoubleWidth, False, False) & " Pax # " & CInt(.Rows(r)("NoOfPax")) & vbNewLine & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & AssignCmd(Printing.Command.Normal, False, False) & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString & repstr & vbNewLine
                    ElseIf bMoveTableKOT = False Then
                        strPrnDetails = strPrnDetails & IIf(iDeviceType <> 212, OPOS_RefreshCommand, ChangeToAsciiCharacter(Normal_Cmd, ",", True) & ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)).ToString & AssignCmd(Printing.Command.Normal, False, False) & ChangeToAsciiCharacter(Condensed_Cmd, ",", True).ToString & repstr & vbNewLine
                    End If

                    ' The lower-case comparison skips "[None]" in any casing.
                    If iPrintWaitStaffKOT = 420 AndAlso .Rows(r)("SalesPersonName").ToString.ToLower <> "[none]" Then
                        strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "WS# " & .Rows(r)("SalesPersonName").ToString & vbNewLine
                    End If
                    ' Unlike the other options here, which accept 57 or 1, the station line is
                    ' printed only for the value 1.
                    If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintStation, False))) = 1 Then
                        strPrnDetails = strPrnDetails & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "Station# " & ds.Tables(0).Rows(0)("VchStationName") & vbNewLine
                    End If
                    ' The ticket order is feed lines, COPY banner, routing, table and KOT lines,
                    ' then the lower header with the user, date, service mode and customer.
                    strString = strString & strPrnDetails & strGroupName & vbNewLine
                    If Val(GetOptionData(POSPrintOption, OptionID.PrintRunningTable, False)) = 57 Or Val(GetOptionData(POSPrintOption, OptionID.PrintRunningTable, False)) = 1 Then
                        If bIsRePrint = False Then
                            ' The running-table text comes from the first cell of the third table
                            ' and is skipped on reprints.
                            If ds.Tables(2).Rows(0).Item(0).ToString <> "" Then
                                strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & ds.Tables(2).Rows(0).Item(0).ToString & vbNewLine
                            End If
                        End If
                    End If

                    ' Each pass of this loop handles one group run of the current ticket. It keeps
                    ' going while the cursor's KOTNumber still matches, so one ticket can send
                    ' several slips.
                    While r <= .Rows.Count - 1 AndAlso dblKOTNumber = CDbl(.Rows(r)("KOTNumber"))

                        If bIsRePrint = True And bMoveTableKOT = False Then
                            strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & "===>> Re-Print <<===" & vbNewLine
                        End If

                        strGroup = .Rows(r)("Group").ToString
                        strCancelledOrder = ""
                        ' The header plus the moved line is saved here. After the items are
                        ' walked, it replaces strString, so a move ticket prints no item lines,
                        ' only the header, totals and feed.
                        If bMoveTableKOT = True Then
                            strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & "Moved to Table# " & .Rows(r)("TableName").ToString & vbNewLine
                            strCancelledOrder = strString
                        End If

                        ' A new cancellation block starts whenever CancellationReasonID changes
                        ' within the same group and ticket. Each block with a reason above zero
                        ' gets its own "Cancelled" banner.
                        While r <= .Rows.Count - 1 AndAlso strGroup = .Rows(r)("Group").ToString AndAlso dblKOTNumber = CDbl(.Rows(r)("KOTNumber"))
                            intCancellationReasonID = .Rows(r)("CancellationReasonID")
                            If CInt(.Rows(r)("CancellationReasonID")) > 0 Then
                                strString = strString & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Center, True, False) & "===== Cancelled =====" & vbNewLine
                            End If
                            strString = strString & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, False, False)
                            ' The group separator is printed only when grouping is not 58 and the
                            ' separator option is 57 or 1.
                            If iGroupingOn <> 58 AndAlso (iPrintSeparatorOnGrouping = 57 Or iPrintSeparatorOnGrouping = 1) Then
                                strString = strString & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Center, True, False) & "===== " & .Rows(r)("Group").ToString & " =====" & vbNewLine
                            End If
                            strString = strString & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, False, False)
                            ' KOTItem draws each row, including modifier rows, that matches the
                            ' current reason, group and ticket.
                            While r <= .Rows.Count - 1 AndAlso intCancellationReasonID = CInt(.Rows(r)("CancellationReasonID")) AndAlso strGroup = .Rows(r)("Group").ToString AndAlso dblKOTNumber = CDbl(.Rows(r)("KOTNumber"))
                                strString = strString & KOTItem(.Rows(r), POSPrintOption, False)
                                ' Only main rows, where ProductID equals ModifierProductID, count
                                ' toward the total. For example, two burgers with a modifier row
                                ' of quantity 2 add 2, not 4.
                                If .Rows(r)("ProductID").ToString = .Rows(r)("ModifierProductID").ToString Then dblTotalQty = dblTotalQty + CDbl(.Rows(r)("Quantity"))
                                r = r + 1
                                ' Leaving as soon as the cursor passes the last row keeps the
                                ' outer conditions from reading a row that does not exist.
                                If r > .Rows.Count - 1 Then
                                    Exit While
                                End If
                            End While
                            ' The pending list scans every row of the table, not just this ticket,
                            ' for groups other than the current one. Modifier rows are left out
                            ' when the modifier option is 58 or 0.
                            If iPrintPendingOrder = 57 Or iPrintPendingOrder = 1 Then
                                If iPrintOnGrouping = 57 Or iPrintOnGrouping = 1 Then
                                    i = 0
                                    For i = 0 To .Rows.Count - 1
                                        If i = 0 Then strPendingOrder = ""
                                        If strGroup <> .Rows(i)("Group").ToString Then
                                            If iPrintModifierOnPendingOrder = 58 Or iPrintModifierOnPendingOrder = 0 Then
                                                If .Rows(i)("ProductID").ToString <> .Rows(i)("ModifierProductID").ToString Then Continue For
                                            End If
                                            strPendingOrder = strPendingOrder & KOTItem(.Rows(i), POSPrintOption, True)
                                        End If
                                    Next
                                End If
                            End If
                            If r > .Rows.Count - 1 Then Exit While
                            ' The group name follows the next row only when that row is a main
                            ' item. A modifier row keeps the current name, which ends this loop if
                            ' its own Group differs.
                            If .Rows(r)("ProductID").ToString = .Rows(r)("ModifierProductID").ToString Then
                                strGroup = .Rows(r)("Group").ToString
                            End If
                            ' Printing on grouping breaks the ticket into one slip per group. It
                            ' closes the current slip with the last totals block, the pending
                            ' list, feed lines, and a cut with buzzer for any device type. Then it
                            ' repeats the header so the next group starts fresh.
                            If dblKOTNumber = CDbl(.Rows(r)("KOTNumber")) AndAlso (iPrintOnGrouping = 1 Or iPrintOnGrouping = 57) Then
                                strString = strString & strPrinterCopy
                                If strPendingOrder <> "" Then
                                    strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & "Pending Order" & vbNewLine & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False)
                                End If
                                strString = strString & strPendingOrder
                                strPendingOrder = ""
                                For n = 0 To iNoOfLinesAfterPrint - 1
                                    strString = strString & vbNewLine
                                Next
                                If bCutPaper = True Then
                                    strString = strString & AssignCmd(Printing.Command.Cut, False, False) & AssignCmd(Printing.Command.Buzzer, False, False) & vbNewLine
                                End If
                                If bIsRePrint = True Then
                                    strString = strString & strPrnDetails & strGroupName & vbNewLine & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & "===>>Re-Print<<===" & vbNewLine
                                ElseIf dblKOTNumber = CDbl(.Rows(r)("KOTNumber")) Then
                                    strString = strString & strPrnDetails & strGroupName & vbNewLine
                                    bOnlineprint = True
                                End If
                            End If
                        End While

                        ' Here the pending list is every row belonging to other KOT numbers in the
                        ' table, filtered the same way for modifiers. It is rebuilt from empty at
                        ' i = 0.
                        If iPrintPendingOrder = 57 Or iPrintPendingOrder = 1 Then
                            i = 0
                            For i = 0 To .Rows.Count - 1
                                If i = 0 Then strPendingOrder = ""

                                If dblKOTNumber <> CDbl(.Rows(i)("KOTNumber")) Then
                                    If iPrintModifierOnPendingOrder = 58 Or iPrintModifierOnPendingOrder = 0 Then
                                        If .Rows(i)("ProductID").ToString <> .Rows(i)("ModifierProductID").ToString Then Continue For

                                    End If
                                    strPendingOrder = strPendingOrder & KOTItem(.Rows(i), POSPrintOption, True)
                                End If
                            Next
                        End If

                        ' Finally our billing qty is
                        If iPrintMemoIDOnKOT = 57 Or iPrintMemoIDOnKOT = 1 Then
                            ' Both branches build the same framed totals line. The memo option
                            ' adds "Bill#" centred in the width left after the quantity and one
                            ' space. For example, width 40 and total "3" give a field of 38
                            ' characters. Otherwise the field is blanks of the same width.
                            strPrinterCopy = AssignCmd(Printing.Command.Normal, False, False) & repstr & vbNewLine
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Bold, False, True) & Format(dblTotalQty, HashTable4Print.Item(Key.FormatKOTQty)).ToString & Space(1)
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, False) & PadCharacter("Bill# " & strBillNumber, iCol - Format(dblTotalQty, HashTable4Print.Item(Key.FormatKOTQty)).ToString.Length - 1, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight) & vbNewLine
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & repstr & vbNewLine
                            ' Resetting the total here makes the next ticket count its own main
                            ' items only.
                            dblTotalQty = 0
                        Else
                            strPrinterCopy = AssignCmd(Printing.Command.Normal, False, False) & repstr & vbNewLine
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Bold, False, True) & Format(dblTotalQty, HashTable4Print.Item(Key.FormatKOTQty)).ToString & Space(1)
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, False) & PadCharacter("", iCol - Format(dblTotalQty, HashTable4Print.Item(Key.FormatKOTQty)).ToString.Length - 1, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight) & vbNewLine
                            strPrinterCopy = strPrinterCopy & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & repstr & vbNewLine
                            dblTotalQty = 0
                        End If
                        ' The saved move header replaces everything built since, which removes the
                        ' item lines from a move ticket.
                        If bMoveTableKOT = True Then
                            strString = strCancelledOrder
                        End If
                        strString = strString & strPrinterCopy
                        ' Move tickets never carry the pending list.
                        If bMoveTableKOT <> True Then
                            If strPendingOrder <> "" Then
                                strString = strString & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, True, False) & "Pending Order" & vbNewLine & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False)
                            End If
                            strString = strString & strPendingOrder
                            strPendingOrder = ""
                        End If
                        For n = 0 To iNoOfLinesAfterPrint - 1
                            strString = strString & vbNewLine
                        Next
                        ' At the end of a ticket, cut and buzzer are added only for device type
                        ' 212. The mid-ticket group break adds them for any device.
                        If bCutPaper = True AndAlso iDeviceType = 212 Then
                            strString = strString & AssignCmd(Printing.Command.Cut, False, False) & AssignCmd(Printing.Command.Buzzer, False, False)
                        End If
                        If bLocalKOT = True Then
                            ' r - 1 is the last row consumed, so the local copy is sent only when
                            ' its kitchen printer and station differ from the local bill printer.
                            ' This avoids printing the same ticket twice on one printer.
                            If .Rows(0)("VchStationName") <> .Rows(r - 1)("StationName") Or .Rows(0)("LocalBillPrinter") <> .Rows(r - 1)("PrinterName") Then
                                If iReturnType = 2 Then
                                    Dim strPrintModule As String = ""
                                    MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strPrintModule)
                                    strReturnString = strReturnString & "~!@#Printer_On_Station:" & .Rows(0)("LocalBillPrinter") & " on " & .Rows(0)("VchStationName") & "~!@#" & strPrintModule
                                Else
                                    ' A failed send skips the reset of strString below. If the
                                    ' same ticket has another group, that group's text is appended
                                    ' to the unsent text.
                                    If Not MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strReturnString) Then Continue While
                                End If
                            End If
                        Else
                            If iReturnType = 2 Then
                                Dim strPrintModule As String = ""
                                MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strPrintModule)
                                ' The gathered module text is labelled with the kitchen printer
                                ' and station.
                                strReturnString = strReturnString & "~!@#Printer_On_Station:" & strPrinter & " on " & strStation & "~!@#" & strPrintModule
                            Else
                                ' Move tickets are sent with file type "MK" and all others with
                                ' "K".
                                If Not MakePrintingFile(strStation, strString, strPrinter, dblKOTNumber, IIf(bMoveTableKOT = True, "M", "") & "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strReturnString) Then
                                    Dim bLocalPrint As Boolean
                                    ' If the kitchen send fails and the local-print option is on
                                    ' for a non-move ticket, a COPY goes to the local bill printer
                                    ' instead, provided that printer is a different one.
                                    If bMoveTableKOT = False AndAlso (iPrintKOTLocal = 1 Or iPrintKOTLocal = 57) Then
                                        bLocalPrint = True
                                    Else
                                        bLocalPrint = False
                                    End If
                                    If bLocalPrint = True AndAlso (.Rows(0)("LocalBillPrinter") <> strPrinter Or .Rows(0)("VchStationName") <> strStation) Then
                                        strString = AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & "===>> COPY <<===" & vbNewLine & strString
                                        MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", "", KOTData, iReturnType, strReturnString)
                                    End If
                                    ' Skipping ahead here also skips the normal local copy below,
                                    ' so a failed send produces at most one COPY.
                                    Continue While
                                End If
                            End If
                            ' After a successful kitchen send, a COPY goes to the local bill
                            ' printer when the option is on, the printer or station differs, and
                            ' the local printer is not "[None]".
                            If (iPrintKOTLocal = 1 Or iPrintKOTLocal = 57) AndAlso (.Rows(0)("LocalBillPrinter") <> strPrinter Or .Rows(0)("VchStationName") <> strStation) AndAlso .Rows(0)("LocalBillPrinter").ToLower <> "[none]" Then
                                strString = AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.DoubleWidth, True, False) & AssignCmd(Printing.Command.Bold, False, True) & "===>> COPY <<===" & vbNewLine & strString
                                If iReturnType = 2 Then
                                    Dim strPrint As String = ""
                                    MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strPrint)
                                    strReturnString = strReturnString & "~!@#Printer_On_Station:" & .Rows(0)("LocalBillPrinter") & " on " & .Rows(0)("VchStationName") & "~!@#" & strPrint
                                Else
                                    MakePrintingFile(.Rows(0)("VchStationName"), strString, .Rows(0)("LocalBillPrinter"), dblKOTNumber, "K", 0, "", strDeliveryDateTime, KOTData, iReturnType, strReturnString)
                                End If
                            End If
                        End If
                        If r > .Rows.Count - 1 Then Exit While
                        ' The text is cleared only after a ticket or group slip has been handed
                        ' on, so the next pass starts from the feed lines of a new header.
                        strString = ""
                    End While

                    If r > .Rows.Count - 1 Then Exit While
                    ' The cursor now sits on the first row of the next ticket. In local mode this
                    ' sets the number the inner loop will match. In kitchen mode, the reload at
                    ' the top of the loop overwrites it.
                    dblKOTNumber = .Rows(r)("KOTNumber")
                End While
                If bLocalKOT = False Then
                    If .Rows(0)("LocalKOT") = True Then
                        ' The recursive call walks the same rows again with bLocalKOT True. It
                        ' uses VchStationName, keeps the printer fields left by the last kitchen
                        ' row, and is not run again from inside the local pass.
                        PrintKOTItems(dblOutput, dataset, lngKOTNumber, strConString, .Rows(0)("VchStationName"), POSPrintOption, VoucherOption, strKOTDate, strKOTime, SaleOperationType, MainDateDisplayFormat, bolVoidITems, bIsRePrint, ChangeSetting, True, bMoveTableKOT, strOldTable, KOTData, iReturnType, strReturnString)
                    End If
                End If
            End With
            PrintKOTItems = True
        Catch e As Exception
            PrintKOTItems = False ''Return False Value If Any Exception Occurs
            ' The exception text is shown, and False is returned even when earlier tickets in this
            ' call already went through MakePrintingFile.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", e.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try

    End Function

End Class
