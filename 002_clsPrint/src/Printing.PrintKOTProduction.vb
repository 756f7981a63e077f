' Builds and sends production kitchen order tickets (KOT) for one voucher, one slip per kitchen
' printer, from rows returned by a caller-supplied query. The query is sorted by printer and then
' by the chosen grouping column, and three nested loops share a single row index: one slip per
' printer, one block per group and one line per item. Each printer's settings come from
' StationMaster and OPOSMaster, and they set the column width, the control commands and the
' padding. Each finished slip goes to MakePrintingFile. Depending on a voucher option, a copy may
' also go to this station's own printer. Any exception stops the run and is shown as a message.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.PointOfService
Imports DevExpress.XtraReports.UI
Imports System.Web.HttpServerUtility
Imports System.Drawing.Text

Partial Public Class Printing
#Region " Variables "

#End Region
#Region " Print KOT for production purpose only "

    Public Sub PrintKOTProduction(ByVal dblSerial As Double, ByVal strQuery As String, ByVal strConString As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal SalesOperationType As Integer, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")
        Dim strPrinterCut As String = ""
        Dim strPrinterBuzzer As String = ""
        Dim ColCount As Integer = 0
        Dim PNoOfLinesAfterPrint As Integer = 0
        Dim PNoOfLinesBeforePrint As Integer = 0
        Dim AssignCmdCounter As Integer = 0
        Dim loop1 As Integer = 0
        Dim CutPaper As Integer = 0
        Dim DriverType As Integer = 0
        Dim DevicePort As Integer = 0
        Dim StritemCode As String = ""
        Dim strMemoFooter As String = ""
        Dim strTempHeader As String = ""
        Dim strCondense As String = ""
        Dim strCondenseNo As String = ""
        Dim strNormalNo As String = ""
        Dim strCenterAlign As String = ""
        Dim strLeftAlign As String = ""
        Dim strDBLWidth As String = ""
        Dim strBold As String = "0"
        Dim HASSET As Boolean = False
        ' Numbers the print jobs as "K1", "K2" and so on. It only advances after MakePrintingFile
        ' reports success.
        Dim PrinterCount As Integer = 1
        Dim iPrinterID As Integer = 0
        Dim strTempPrinter As String = ""
        Dim StrGroupingOn As String = ""
        Dim ds As DataSet = Nothing
        Dim ds1 As DataSet = Nothing
        Dim strStationPrinter As String = ""
        Dim strFormatQty As String = ""

        strFormatQty = CStr(HashTable4Print(Printing.Key.FormatQty))

        ' The flags tested below, such as iPrintKOT, iGroupingOn and iPrintItemCodeKOT, are read
        ' only after these two calls.
        SetVariables(strConString, StationName, POSPrintOption, VoucherOption, True, "Sale")
        UpdateHashTable()
        ' strTemp collects the text of the current slip across the loops below, so it must start
        ' empty.
        strTemp = ""

        Select Case iPrintKOT
            Case YesNo.No, 0
                Exit Sub
        End Select

        Select Case iGroupingOn
            Case Grouping.SubGroup : StrGroupingOn = ",PD.SubGroupName"
            Case Grouping.Department : StrGroupingOn = ",PD.DepartmentName"
            Case Grouping.Brand : StrGroupingOn = ",PD.BrandName"
            Case Grouping.ProductGroup : StrGroupingOn = ",PD.ProductGroupName"
            Case Else : StrGroupingOn = ""
        End Select

        ' The caller's query must end without an ORDER BY and must use the aliases X and PD. For
        ' example, Department grouping appends " ORDER BY X.PrinterID,PD.DepartmentName". This
        ' sort keeps each printer's rows, and each group within them, next to each other, which
        ' the nested loops rely on.
        strQuery += " ORDER BY X.PrinterID" & StrGroupingOn

        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
        Try
            With ds.Tables(0)
                ' loop1 is only advanced inside the item loop or by the skip below. Every inner
                ' loop rechecks it against Rows.Count before it indexes a row.
                Do While loop1 <= .Rows.Count - 1

                    ' Rows whose PrinterID is 1 produce no slip and are stepped over one at a
                    ' time.
                    If Val(.Rows(loop1).Item("PrinterID")) = 1 Then
                        loop1 += 1
                        Continue Do
                    Else
                        iPrinterID = .Rows(loop1).Item("PrinterID")
                        strQuery = "Select StationName FROM StationMaster Where StationID=" & CInt(.Rows(loop1).Item("StationID")).ToString
                        ds1 = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
                        ' If the station or printer record is missing, Rows(0) throws. The Catch
                        ' then turns this into a message, and no later slips are printed.
                        strStationPrinter = ds1.Tables(0).Rows(0).Item("StationName")
                        strQuery = "Select * FROM OPOSMaster Where OPOSID=" & iPrinterID.ToString
                        ds1 = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
                        strTempPrinter = ds1.Tables(0).Rows(0).Item("OPOSName").ToString

                        ColCount = ds1.Tables(0).Rows(0).Item("PNoOfCols")
                        ' The floor of 17 applies only to the normal width. The condensed branch
                        ' below can replace it with any value, and a value of 0 falls back to 40.
                        If ColCount < 17 Then ColCount = 17
                        PNoOfLinesAfterPrint = ds1.Tables(0).Rows(0).Item("PNoOfLinesAfterPrint")
                        PNoOfLinesBeforePrint = ds1.Tables(0).Rows(0).Item("PNoOfLinesBeforePrint")
                        CutPaper = ds1.Tables(0).Rows(0).Item("PCutPaperAfterPrint")

                        DriverType = ds1.Tables(0).Rows(0).Item("DriverType")
                        strHTMLCSSStyle = ds1.Tables(0).Rows(0).Item("HTMLCSSStyle")
                        DevicePort = ds1.Tables(0).Rows(0).Item("DevicePort")
                        iNoOfCopies = ds1.Tables(0).Rows(0).Item("NumberOfCopy")

                        strCondenseNo = ds1.Tables(0).Rows(0).Item("CondenseNormal")
                        strCondense = ds1.Tables(0).Rows(0).Item("CondenseBold")
                        iCondensedCol = ds1.Tables(0).Rows(0).Item("NoofColsCondense")

                        strNormalNo = ds1.Tables(0).Rows(0).Item("StandardNormal")
                        strBold = ds1.Tables(0).Rows(0).Item("StandardBold")

                        strPrinterCut = ds1.Tables(0).Rows(0).Item("CutCommand")
                        strPrinterBuzzer = ds1.Tables(0).Rows(0).Item("BuzzerCommand")
                        strCenterAlign = ds1.Tables(0).Rows(0).Item("CenterAlign")
                        strLeftAlign = ds1.Tables(0).Rows(0).Item("LeftAlign")
                        strDBLWidth = ds1.Tables(0).Rows(0).Item("DblWidthBold")
                        ' A non-empty CondenseNormal command switches the slip to the condensed
                        ' column count taken from NoofColsCondense.
                        If strCondenseNo <> "" Then
                            HASSET = True
                            ColCount = iCondensedCol
                        Else
                            strCondense = ""
                        End If

                        If ColCount = 0 Then ColCount = 40

                        ' This separator line of "=" characters matches the chosen width and is
                        ' reused in the header, under the title and in the memo footer.
                        repstr = New String("="c, ColCount)
                        strTempHeader = ""
                        ' Adds PNoOfLinesBeforePrint blank lines. If the value is 0 or less, no
                        ' lines are added.
                        For AssignCmdCounter = 0 To PNoOfLinesBeforePrint - 1
                            strTempHeader += vbCrLf
                        Next
                        AssignCmdCounter = 0

                        ' The user name is padded so that "Production" ends at the right edge. For
                        ' example, with ColCount 40 and the user "Ann", 40 − (10 + 3 + 10) gives
                        ' 17 spaces. Math.Max stops long names from producing a negative Space
                        ' count.
                        strTempHeader = strTempHeader & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & "Order By: " & .Rows(loop1).Item("UserName").ToString & Space(Math.Max(0, ColCount - ("Order By: ".Length + .Rows(loop1).Item("UserName").ToString.Length + "Production".Length))) & "Production" & vbCrLf

                        If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintStation, False))) = 1 Then
                            ' The station name is always read from the first result row, whatever
                            ' loop1 is.
                            strTempHeader = strTempHeader & AssignCmd(Command.None, True, False) & "Station# " & CStr(.Rows(0)("VchStationName")) & vbCrLf
                        End If

                        If iPrintKOTDateTime = YesNo.Yes Or iPrintKOTDateTime = 1 Then
                            ' Puts the date at the left and the time at the right margin. For
                            ' example, a 10-character date and an 8-character time at width 40 are
                            ' separated by 22 spaces.
                            strTempHeader = strTempHeader & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & CultureDate(CStr(.Rows(loop1).Item("KOTDate"))).ToString(MainDateDisplayFormat).ToString & Space(Math.Max(0, ColCount - (CultureDate(CStr(.Rows(loop1).Item("KOTDate"))).ToString(MainDateDisplayFormat).Length + CultureDate(CStr(.Rows(loop1).Item("KOTTime"))).ToString(MainTimeDisplayFormat).Length))) & CultureDate(CStr(.Rows(loop1).Item("KOTTime"))).ToString(MainTimeDisplayFormat) & vbCrLf
                        End If

                        strTempHeader = strTempHeader & AssignCmd(Command.None, True, False) & repstr

                        If iPrintMemoIDOnKOT = YesNo.Yes Or iPrintMemoIDOnKOT = 1 Then
                            ' When the option is off, the footer stays empty, so the slip just
                            ' ends after the items.
                            strMemoFooter = repstr & vbCrLf
                        Else
                            strMemoFooter = ""
                        End If

                        ' Each pass builds and sends one slip for the current printer. The loop
                        ' continues while the next row still belongs to the same printer.
                        Do While loop1 <= .Rows.Count - 1 AndAlso iPrinterID = CInt(.Rows(loop1).Item("PrinterID"))
                            ' This appends to Me.strTemp, which is emptied at the start and
                            ' after each slip is sent.
                            strTemp = Me.strTemp & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Production# " & CStr(.Rows(loop1)("VchNumber")) & vbCrLf & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & repstr & vbCrLf
                            strTemp = strTemp & AssignCmd(Command.None, True, False) & strTempHeader & vbCrLf
                            ' StrGroupingOn is reused here to hold the current group's value
                            ' rather than the ORDER BY suffix.
                            StrGroupingOn = .Rows(loop1).Item("Group").ToString
                            ' Walks through the groups of this printer. The header is printed once
                            ' per slip, but a group banner is added at each group change.
                            Do While loop1 <= .Rows.Count - 1 AndAlso StrGroupingOn = .Rows(loop1).Item("Group").ToString AndAlso (iPrinterID) = CInt(.Rows(loop1).Item("PrinterID"))
                                strTemp = Me.strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
                                If Me.iGroupingOn <> 0 And Me.iGroupingOn <> 58 Then
                                    If iPrintSeparatorOnGrouping = YesNo.Yes Or iPrintSeparatorOnGrouping = 1 Then
                                        strTemp = Me.strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, True, False) & "=====" & .Rows(loop1).Item("Group").ToString & "=====" & vbCrLf
                                    End If
                                End If

                                strTemp = Me.strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
                                ' Emits one line per row until the group or the printer changes.
                                Do While loop1 <= .Rows.Count - 1 AndAlso StrGroupingOn = .Rows(loop1).Item("Group").ToString AndAlso (iPrinterID) = CInt(.Rows(loop1).Item("PrinterID"))
                                    Select Case iPrintItemCodeKOT
                                        Case YesNo.Yes
                                            StritemCode = .Rows(loop1).Item("ProductID").ToString
                                        ' Only these three option values set StritemCode. Any
                                        ' other value keeps the code from the previous row.
                                        Case ItemCode.UserDefined
                                            StritemCode = .Rows(loop1).Item("UserDefinedCode").ToString
                                        Case YesNo.No
                                            StritemCode = ""
                                    End Select

                                    ' A zero quantity skips both the number and the unit, but the
                                    ' bold command is still emitted. For example, a Quantity of 2
                                    ' with the format "0.00" gives "2.00 ".
                                    If CDbl(.Rows(loop1).Item("Quantity")) <> 0 Then
                                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & Format(CDbl(.Rows(loop1).Item("Quantity")), CStr(HashTable4Print(Printing.Key.FormatQty))) & Space(1)
                                    Else
                                        strTemp = strTemp & AssignCmd(Command.Bold, False, True)
                                    End If
                                    If iKOTUnit = YesNo.Yes Or iKOTUnit = 1 Then
                                        If CDbl(.Rows(loop1).Item("Quantity")) <> 0 Then
                                            strTemp = strTemp & (.Rows(loop1).Item("UnitName").ToString) & Space(1)
                                        Else
                                            strTemp = strTemp & ""
                                        End If
                                        strTemp = strTemp & ""
                                    End If
                                    strTemp = strTemp & StritemCode & Space(1) & .Rows(loop1).Item("ProductName").ToString

                                    Select Case iPrintWaitStaffKOT
                                        Case YesNo.Yes, 1
                                            ' ToLower makes the "[none]" placeholder check
                                            ' case-insensitive, so staff entries named like that
                                            ' are left off.
                                            If .Rows(loop1).Item("SalesPersonName").ToString.ToLower <> "[none]" Then
                                                strTemp = strTemp & Space(5) & .Rows(loop1).Item("SalesPersonName").ToString
                                            End If
                                    End Select

                                    strTemp = strTemp & vbCrLf
                                    loop1 += 1
                                    ' Stops at the last row, so the group and printer conditions
                                    ' never index past the table.
                                    If loop1 > .Rows.Count - 1 Then Exit Do
                                Loop
                                If loop1 > .Rows.Count - 1 Then Exit Do
                                ' The group is advanced only when the next row is not a modifier.
                                ' If a modifier row's group differs, the group loop ends, and that
                                ' row starts a new slip for the same printer.
                                If Val(.Rows(loop1)("IsModifier")) <> 1 Then
                                    StrGroupingOn = .Rows(loop1).Item("Group").ToString
                                End If
                            Loop

                            strTemp = strTemp & strMemoFooter

                            For AssignCmdCounter = 0 To PNoOfLinesAfterPrint - 1
                                strTemp += vbCrLf
                            Next

                            ' Cut and buzzer commands are added only when cutting is enabled and
                            ' the driver type is 212.
                            If CutPaper <> 0 AndAlso DriverType = 212 Then
                                strTemp = strTemp + AssignCmd(Command.Cut, False, False) + AssignCmd(Command.Buzzer, False, False)
                            End If

                            ' dblSerial is converted with CInt, which rounds. strReturnString is
                            ' passed ByRef and can be updated by each call.
                            If Not MakePrintingFile(strStationPrinter, strTemp, strTempPrinter, CInt(dblSerial), "K" & PrinterCount, 0, "", "", Nothing, iReturnType, strReturnString) Then
                                ' If the kitchen print fails, the slip still goes to this
                                ' station's own printer when the local-KOT option is on and the
                                ' target differs. The PrinterCount suffix is then reused for the
                                ' next slip.
                                If Val(GetOptionData(VoucherOption, OptionID.PrintKOTLocal, False)) = 1 Or Val(GetOptionData(VoucherOption, OptionID.PrintKOTLocal, False)) = YesNo.Yes Then
                                    If strTempPrinterName <> strTempPrinter Or StationName <> strStationPrinter Then
                                        MakePrintingFile(StationName, strTemp, strTempPrinterName, CInt(dblSerial), "K" & PrinterCount, 0, "", "", Nothing, iReturnType, strReturnString)
                                    End If
                                End If
                                strTemp = ""
                            Else
                                If Val(GetOptionData(VoucherOption, OptionID.PrintKOTLocal, False)) = 1 Or Val(GetOptionData(VoucherOption, OptionID.PrintKOTLocal, False)) = YesNo.Yes Then
                                    ' Unlike the failure branch, this branch also skips the local
                                    ' copy when the station's printer name is "[none]".
                                    If (strTempPrinterName <> strTempPrinter Or StationName <> strStationPrinter) AndAlso strTempPrinterName.ToLower <> "[none]" Then
                                        MakePrintingFile(StationName, strTemp, strTempPrinterName, CInt(dblSerial), "K" & PrinterCount, 0, "", "", Nothing, iReturnType, strReturnString)
                                    End If
                                End If
                                PrinterCount = PrinterCount + 1
                                ' Once the table is used up, the loop leaves here without clearing
                                ' strTemp.
                                If loop1 > .Rows.Count - 1 Then
                                    Exit Do
                                End If
                                strTemp = ""
                            End If
                        Loop
                        If loop1 > .Rows.Count - 1 Then
                            Exit Do
                        End If
                        ' Reached when the next row belongs to another printer. The outer loop
                        ' then reloads that printer's settings from this row.
                        iPrinterID = .Rows(loop1).Item("PrinterID")
                    End If
                Loop
            End With
        Catch ex As Exception
            ' Any failure, whether a missing record, a conversion error or a print error, is only
            ' displayed. The method then returns normally, and slips not yet sent are dropped.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try
    End Sub


#End Region
End Class
