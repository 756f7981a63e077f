' Turns device and precision settings into printer command strings and number formats, prints a
' FlexGrid with an optional company heading, and drives kitchen order ticket (KOT) printing.
' UpdateHashTable stores quantity, amount, tax, date and time formats through
' HashTableAddOrUpdate4Print. AssignCmd returns either comma-list commands converted by
' ChangeToAsciiCharacter for the CustomerDisplay device type or OPOS sequences for other device
' types. SetDeviceVariable copies one OPOSMaster row into shared class fields such as iCol and
' bCutPaper, which later printing reads. PrintKOT calls SetVariables before building its query,
' because the query reads fields that SetVariables fills. PrintKOT then hands the stored-procedure
' result to PrintKOTItems and PrintFoodTag, and marks the printed lines.
Imports System
Imports C1.Win.C1FlexGrid
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.EventArgs
Imports System.Windows
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI
Imports log4net

Partial Public Class Printing


#Region "Variable"

    #Region "Variable Declaration"

    #End Region


    Private Sub UpdateHashTable()

        ' A negative per-call digit count (iDecimalQty or iDecimalAmt) means "use the main
        ' setting". For example, iDecimalQty = -1 with MainDigitAfterDecimalQty = "2" gives
        ' iQtyData = 2, which maps to "#0.00".
        Dim iQtyData, iAmtData As Integer
        iQtyData = IIf(iDecimalQty < 0, Val(MainDigitAfterDecimalQty), iDecimalQty)
        iAmtData = IIf(iDecimalAmt < 0, Val(MainDigitAfterDecimalRateANDAmount), iDecimalAmt)


        ' A tax precision of zero falls back to the amount precision. This writes the shared
        ' field, so later calls keep the new value. For example, MainDigitAfterDecimalTax = 0 and
        ' iAmtData = 3 gives a tax precision of 3 from then on.
        If MainDigitAfterDecimalTax = 0 Then
            MainDigitAfterDecimalTax = iAmtData
        End If

        HashTableAddOrUpdate4Print(Key.FormatTax, GetDataFormat(MainDigitAfterDecimalTax).ToString)
        HashTableAddOrUpdate4Print(Key.FormatTime, MainTimeDisplayFormat)
        HashTableAddOrUpdate4Print(Key.FormatDate, MainDateDisplayFormat)
        ' Each case matches either the DecimalDigit member or the plain number. Any count outside
        ' 0–3, including negative values, falls through to "#0", with no decimals.
        Select Case iQtyData
            Case DecimalDigit.Digit0, 0
                strTemp = "#0"
            Case DecimalDigit.Digit1, 1
                strTemp = "#0.0"
            Case DecimalDigit.Digit2, 2
                strTemp = "#0.00"
            Case DecimalDigit.Digit3, 3
                strTemp = "#0.000"
            Case Else
                strTemp = "#0"
        End Select
        HashTableAddOrUpdate4Print(Key.FormatQty, strTemp)
        ' Uses the same mapping as for quantity, so the amount format follows iAmtData. For
        ' example, 1 gives "#0.0".
        Select Case iAmtData
            Case DecimalDigit.Digit0, 0
                strTemp = "#0"
            Case DecimalDigit.Digit1, 1
                strTemp = "#0.0"
            Case DecimalDigit.Digit2, 2
                strTemp = "#0.00"
            Case DecimalDigit.Digit3, 3
                strTemp = "#0.000"
            Case Else
                strTemp = "#0"
        End Select
        HashTableAddOrUpdate4Print(Key.FormatAmount, strTemp)
    End Sub

    ''' <summary>
    ''' Returns the command for the current iDeviceType. The result starts empty, so a command that
    ''' has no branch for the device type yields "". Examples are Right, Buzzer and OpenDrawer on
    ''' non-display devices.
    ''' </summary>
    Private Function AssignCmd(ByVal iType As Command, Optional ByVal bAddCondenseCommand As Boolean = False, Optional ByVal bCheckCondense As Boolean = False) As String
        AssignCmd = ""
        Select Case iType
            Case Command.Bold
                If iDeviceType = DeviceType.CustomerDisplay Then
                    ' When bCheckCondense is set and a condensed bold command exists, it replaces
                    ' the normal bold command.
                    AssignCmd = ChangeToAsciiCharacter(IIf(bCheckCondense And Condensed_Bold <> "", Condensed_Bold, Bold_Cmd), ",", True)
                Else
                    AssignCmd = OPOS_FontBold
                End If

            Case Command.Center
                If iDeviceType = DeviceType.CustomerDisplay Then
                    AssignCmd = ChangeToAsciiCharacter(CenterAllign_Cmd, ",", True)
                Else
                    AssignCmd = OPOS_CenterAlign
                End If
            Case Command.Left
                If iDeviceType = DeviceType.CustomerDisplay Then
                    AssignCmd = ChangeToAsciiCharacter(LeftAllignNormal_Cmd, ",", True)
                Else
                    AssignCmd = OPOS_LeftAlign
                End If
            Case Command.Right
                ' Right alignment has no CustomerDisplay command, so that device type gets "".
                If iDeviceType <> DeviceType.CustomerDisplay Then
                    AssignCmd = OPOS_RightAlign
                End If
            Case Command.Normal
                If iDeviceType = DeviceType.CustomerDisplay Then
                    AssignCmd = ChangeToAsciiCharacter(Normal_Cmd, ",", True)
                Else
                    AssignCmd = OPOS_RefreshCommand
                End If
            Case Command.Cut
                If iDeviceType = DeviceType.CustomerDisplay Then
                    AssignCmd = ChangeToAsciiCharacter(CutPaper_Cmd, ",", True)
                Else
                    AssignCmd = Chr(27) + "|fP" + Chr(13) + Chr(10)
                End If
            Case Command.Buzzer
                ' A blank Buzzer_Cmd produces "" rather than an empty converted sequence.
                If iDeviceType = DeviceType.CustomerDisplay AndAlso Buzzer_Cmd.Trim <> "" Then
                    AssignCmd = ChangeToAsciiCharacter(Buzzer_Cmd, ",", True)
                End If
            Case Command.DoubleWidth
                If iDeviceType = DeviceType.CustomerDisplay Then
                    ' When no big-font command is configured, double width falls back to bold, or
                    ' to condensed bold if bCheckCondense allows it.
                    AssignCmd = ChangeToAsciiCharacter(IIf(BigFont_Cmd = "", IIf(bCheckCondense And Condensed_Bold <> "", Condensed_Bold, Bold_Cmd), BigFont_Cmd), ",", True)
                Else
                    AssignCmd = OPOS_FontDblWidth
                End If
            Case Command.OpenDrawer
                If iDeviceType = DeviceType.CustomerDisplay Then
                    AssignCmd = ChangeToAsciiCharacter(OpenDrawer_Cmd, ",", True)
                End If
            ' Barcode returns nothing itself. It only sets the shared Main_Barcode_Cmd, which
            ' callers read afterwards.
            Case Command.Barcode
                If iDeviceType = DeviceType.CustomerDisplay Then
                    Main_Barcode_Cmd = Barcode_Cmd
                Else
                    Main_Barcode_Cmd = "29,107,73,"
                End If
        End Select
        ' The condensed command is appended for every device type, even when the selected command
        ' produced "".
        If bAddCondenseCommand Then
            AssignCmd = AssignCmd & ChangeToAsciiCharacter(Condensed_Cmd, ",", True)
        End If
    End Function
#End Region

#Region "Set Device Variable"
    ''' <summary>
    ''' Loads one device's settings into class fields. It tries the cached rsOPOS table first and
    ''' falls back to a database query on OPOSMaster.
    ''' </summary>
    Public Sub SetDeviceVariable(ByVal printer As String, ByVal strConString As String)

        Dim DeviceDataSet As DataSet
        Dim strDeviceQuery As String = ""
        Try


            ' Single quotes are doubled so the printer name stays a single literal inside the
            ' DataTable.Select filter.
            Dim _DeviceDetail() As DataRow = Printing.rsOPOS.Tables(0).Select("OPOSName = '" & Replace(ReplaceFixedCharacters(printer, False, 0, False), "'", "''") & "'")

            ' CopyToDataTable throws on an empty sequence, so the copy is made only when a row
            ' matched.
            If _DeviceDetail.Length > 0 Then
                DeviceDataSet = New DataSet()
                DeviceDataSet.Tables.Add(_DeviceDetail.CopyToDataTable())
            Else
                ' The same quote doubling is used in the SQL text. The N prefix keeps a Unicode
                ' printer name intact.
                strDeviceQuery = "SELECT * FROM OPOSMaster WHERE OPOSName = N'" & Replace(ReplaceFixedCharacters(printer, False, 0, False), "'", "''") & "'"
                DeviceDataSet = clsDataAccess.ExecuteDataSet(strConString, strDeviceQuery, 600, False, False)
            End If
            ' Only the first matching row is used. If no row matches, every device field keeps its
            ' previous value and only an error is logged.
            If DeviceDataSet.Tables(0).Rows.Count > 0 Then
                strTempPrinterName = DeviceDataSet.Tables(0).Rows(0)("OPOSName")
                iCol = DeviceDataSet.Tables(0).Rows(0)("PNoOfCols")
                bCutPaper = DeviceDataSet.Tables(0).Rows(0)("PCutPaperAfterPrint")
                iOpenDrawer = DeviceDataSet.Tables(0).Rows(0)("OpenDrawer")
                bPrintLogo = DeviceDataSet.Tables(0).Rows(0)("PrintLogo")
                iNoOfCopies = DeviceDataSet.Tables(0).Rows(0)("NumberOfCopy")
                iNoOfLinesAfterPrint = DeviceDataSet.Tables(0).Rows(0)("PNoOfLinesAfterPrint")
                iNoOfLinesBeforePrint = DeviceDataSet.Tables(0).Rows(0)("PNoOfLinesBeforePrint")
                iDisplayMode = DeviceDataSet.Tables(0).Rows(0)("LDDisplayMode")
                iBlinkRate = DeviceDataSet.Tables(0).Rows(0)("LDBlinkRate")
                iTotalNoOfLines = DeviceDataSet.Tables(0).Rows(0)("LDNoOfLine")
                iTotalNoOfCharacter = DeviceDataSet.Tables(0).Rows(0)("LDNoOfCharacter")
            Else
                log4net1.logger.Log(My.Resources.clsPrint.NoDevicefound & " '" & printer & "'" & vbNewLine & My.Resources.clsPrint.PleaseCheckDeviceName, LogType.Errors)
            End If
        Catch ex As Exception
            ' Any failure, such as a failed conversion of a column value, is logged with the same
            ' "no device" message and leaves the remaining fields unchanged.
            log4net1.logger.Log(My.Resources.clsPrint.NoDevicefound & " '" & printer & "'" & vbNewLine & My.Resources.clsPrint.PleaseCheckDeviceName, LogType.Errors)
        End Try
    End Sub

#End Region

#Region "Grid Printing"
    ''' <summary>
    ''' Toggles grid lines on the normal and fixed styles together, so calling it twice restores the
    ''' original look.
    ''' </summary>
    Sub GridLineSelection(ByVal FgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        If FgGrid.Styles.Normal.Border.Style = BorderStyleEnum.None Then
            FgGrid.Styles.Normal.Border.Style = BorderStyleEnum.Flat
            FgGrid.Styles.Fixed.Border.Style = BorderStyleEnum.Flat

        Else
            FgGrid.Styles.Normal.Border.Style = BorderStyleEnum.None
            FgGrid.Styles.Fixed.Border.Style = BorderStyleEnum.None
        End If
    End Sub
    ''' <summary>
    ''' Asks for a column index and toggles merging on that column. An empty answer exits.
    ''' Non-numeric text becomes 0 through Val. An index above the last column exits.
    ''' </summary>
    Sub MergeColSelection(ByVal FgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim Str As String = ""
        Dim a As Integer = 0
        Str = InputBox("Enter Column No", "Merge Column", 0)

        If Str = "" Then
            Exit Sub
        End If
        a = Val(Str)
        If a > FgGrid.Cols.Count - 1 Then
            Exit Sub
        End If
        ' Grid-level merging must be Free for the per-column AllowMerging flag to take effect.
        FgGrid.AllowMerging = AllowMergingEnum.Free
        If FgGrid.Cols(a).AllowMerging Then
            FgGrid.Cols(a).AllowMerging = False
        Else
            FgGrid.Cols(a).AllowMerging = True
        End If

    End Sub

    Public Sub PrintSelection(ByVal FgGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                          ByVal CompanyName As String, _
                          Optional ByVal flgShowDialog As Boolean = True, _
                          Optional ByVal flgChkCompanyNametoPrint As Boolean = True, _
                          Optional ByVal flgHalfPagePrint As Boolean = False)

        Dim x As Double = 0.0
        Dim j As Integer = 0

        Dim lngRow As Long = 0
        Dim lngCol As Long = 0

        Dim BreakPos As Integer = 0


        'set break position for margin

        If flgHalfPagePrint Then
            BreakPos = 250
        Else
            BreakPos = 500
        End If

        ' The grid is saved exactly as displayed before the heading row is inserted. The LoadGrid
        ' call at the end reads this file back, so the grid's data returns to its pre-print state.
        FgGrid.SaveGrid(My.Application.Info.DirectoryPath + "\TempList\axbycz", FileFormatEnum.TextComma, FileFlags.AsDisplayed)
        If flgChkCompanyNametoPrint Then
            If flgChkCompanyNametoPrint = True Then

                ' Inserts an empty row at position 0 to hold the company name.
                FgGrid.AddItem("", 0)

                ' With Spill merging, writing to cell (0,1) is enough, because the text spills
                ' across empty neighbours. Otherwise the name fills columns 1 to last as a centred
                ' range and the row is allowed to merge.
                If FgGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill Then
                    FgGrid(0, 1) = Trim(CompanyName)
                Else
                    GLOBAL_rngCellRange = FgGrid.GetCellRange(0, 1, 0, FgGrid.Cols.Count - 1)
                    GLOBAL_rngCellRange.Data = Trim(CompanyName)
                    GLOBAL_rngCellRange.Style.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    FgGrid.Rows(0).AllowMerging = True
                End If


                ' Counts the new heading row as a fixed row, alongside the existing headers.
                FgGrid.Rows.Fixed += 1

            End If
        End If

        If lngCol = lngRow Then
            ' Totals the widths of hidden columns into x.
            For j = 0 To FgGrid.Cols.Count - 1
                If FgGrid.Cols(j).Visible = False Then

                    x = x + FgGrid.Cols(j).Width
                End If
            Next

            ' flgShowDialog chooses between a preview plus print dialog and printing straight
            ' away.
            If flgShowDialog = True Then
                If x > 10755 Then
                    FgGrid.PrintGrid(" ", PrintGridFlags.ShowPreviewDialog Or PrintGridFlags.ShowPrintDialog, String.Empty, String.Empty)
                Else
                    FgGrid.PrintGrid(" ", C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog, String.Empty, String.Empty)
                End If
            Else
                If x > 10755 Then
                    FgGrid.PrintGrid(" ", PrintGridFlags.None, String.Empty, String.Empty)
                Else
                    FgGrid.PrintGrid(" ", C1.Win.C1FlexGrid.PrintGridFlags.None, String.Empty, String.Empty)
                End If
            End If
        Else
            Dim OldHighLight As Integer
            Dim OldTopRow, OldLeftCol As Long
            Dim iRowNo As Integer

            ' Highlight mode and scroll position are saved here and restored after printing, so
            ' the user's view is unchanged.
            OldHighLight = FgGrid.HighLight
            OldTopRow = FgGrid.TopRow
            OldLeftCol = FgGrid.LeftCol
            FgGrid.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
            ' Rows outside the range bounded by lngRow and lngCol are made visible before
            ' printing.
            For iRowNo = FgGrid.Rows.Fixed To FgGrid.Rows.Count() - 1
                If iRowNo < (CLng(lngRow) + 1) Or iRowNo > (CLng(lngCol) + 1) Then
                    FgGrid.Rows(iRowNo).Visible = True

                End If
            Next

            FgGrid.TopRow = FgGrid.Rows.Fixed
            FgGrid.LeftCol = FgGrid.Cols.Fixed
            For j = 0 To FgGrid.Cols.Count - 1
                If FgGrid.Cols(j).Visible = False Then
                    x = x + FgGrid.Cols(j).Width
                End If
            Next

            If flgShowDialog = True Then
                If x > 10755 Then
                    FgGrid.PrintGrid(" ", PrintGridFlags.ShowPreviewDialog Or PrintGridFlags.ShowPrintDialog, String.Empty, String.Empty)
                Else
                    FgGrid.PrintGrid(" ", C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog, String.Empty, String.Empty)
                End If
            Else
                If x > 10755 Then
                    FgGrid.PrintGrid(" ", PrintGridFlags.None, String.Empty, String.Empty)
                Else
                    FgGrid.PrintGrid(" ", C1.Win.C1FlexGrid.PrintGridFlags.None, String.Empty, String.Empty)
                End If
            End If


            FgGrid.Rows(-1).Visible = False
            FgGrid.Cols(-1).Visible = False
            FgGrid.TopRow = OldTopRow
            FgGrid.LeftCol = OldLeftCol
            FgGrid.HighLight = OldHighLight

        End If
        ' Restores the grid content saved before printing, which removes the inserted company row.
        FgGrid.LoadGrid(My.Application.Info.DirectoryPath + "\TempList\axbycz", FileFormatEnum.TextComma, FileFlags.AsDisplayed)
    End Sub

#End Region

#Region "Kitchen Printing"

    ''' <summary>
    ''' Prints the KOT for sale serial dblOutput. It returns False on a query or print failure.
    ''' </summary>
    Public Function PrintKOT(ByVal dblOutput As Double, ByVal strConString As String, _
                            ByVal strStationName As String, ByVal POSPrintOption As String, _
                            ByVal VoucherOption As String, ByVal CreateLocation As Integer, _
                            ByVal ModifyLocation As Integer, ByVal ForLocation As Integer, _
                            ByVal MLDefaultLocation As Integer, ByVal SalesOperationType As Integer, _
                            Optional ByVal dblKOTNumber As Double = 0, Optional ByVal bIsRePrint As Boolean = False, Optional ByVal ChangeSetting As Boolean = False, Optional bPrintTag As Boolean = False, Optional bMoveTableKOT As Boolean = False, Optional ByVal strOldTable As String = "", Optional ByVal bDirectAccess As Boolean = False, Optional ByRef KOTData As DataTable = Nothing, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "") As Boolean

        Dim strPrintCase As String = ""
        Dim lngTempSerialNo As Long = 0
        Dim bReturn As Boolean
        Dim strLocationName As String = ""
        ' Moving a table is treated as a reprint and never prints food tags.
        If bMoveTableKOT = True Then
            bIsRePrint = True
            bPrintTag = False
        End If
        ' Must run first: the query below reads iGroupingOn, iPrintOnGrouping and iPrintYMD, which
        ' this call sets.
        SetVariables(strConString, strStationName, POSPrintOption, VoucherOption, True, "Sale")
        ' Arguments in order are: grouping, print-on-grouping, reprint flag, serial, date flag, 0,
        ' and KOT number. The date flag is 1 for YMD or DMY. The KOT number is '' when it is zero.
        ' For example, reprinting KOT 5 of serial 120 passes "…, 1, 120, <date flag>, 0, 5".
        strQuery = "EXEC SP_KOTPrinting " & iGroupingOn & ", " & iPrintOnGrouping & ", " & IIf(bIsRePrint = True, 1, 0) & ", " & dblOutput & ", " & IIf(iPrintYMD = DateOptions.YMD Or iPrintYMD = DateOptions.DMY, 1, 0) & ", 0, " & IIf(dblKOTNumber = 0, "''", dblKOTNumber)
        Try
            bReturn = True
            ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            If ds.Tables(0).Rows.Count > 0 Then
                ' With direct access, a caller that passes no table gets a new one with the ten
                ' columns below. Because the parameter is ByRef, the caller receives that table.
                If bDirectAccess Then
                    If KOTData Is Nothing Then
                        KOTData = New DataTable()
                        KOTData.Columns.Add(New DataColumn("printData", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("StationName", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("PrinterName", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("KotNumber", GetType(Integer)))
                        KOTData.Columns.Add(New DataColumn("Kot1", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("PrintCase", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("Copies", GetType(Integer)))
                        KOTData.Columns.Add(New DataColumn("Transaction", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("DateTime", GetType(String)))
                        KOTData.Columns.Add(New DataColumn("NoOfCopies", GetType(Integer)))
                    End If
                End If

                ' A failure here only sets the result to False. Tags and the IsPrinted update
                ' below still run.
                If PrintKOTItems(dblOutput, ds, lngTempSerialNo, strConString, strStationName, POSPrintOption, VoucherOption, strLocationName, TimeOfDay.ToString("hh:mm tt"), SalesOperationType, MainDateDisplayFormat, False, IIf(bIsRePrint = True, True, False), ChangeSetting, False, bMoveTableKOT, strOldTable, KOTData, iReturnType, strReturnString) = False Then
                    bReturn = False
                End If
                ' Food tags are printed from the same dataset, after the KOT items.
                If bPrintTag Then
                    PrintFoodTag(dblOutput, ds, lngTempSerialNo, strConString, strStationName, POSPrintOption, VoucherOption, strLocationName, TimeOfDay.ToString("hh:mm tt"), SalesOperationType, MainDateDisplayFormat, False, IIf(bIsRePrint = True, True, False), ChangeSetting, False, iReturnType, strReturnString)
                End If
                ' The second result table lists the KOT numbers that were printed. Each one
                ' becomes an UPDATE in a single batch.
                If ds.Tables.Count > 1 AndAlso ds.Tables(1).Rows.Count > 0 Then
                    Dim strKOT_Number As String = ""


                    For i As Integer = 0 To ds.Tables(1).Rows.Count - 1
                        ' The "IsPrinted = 0" condition limits each update to lines not yet
                        ' marked, so lines already marked are left alone. For example, serial 120
                        ' with KOT numbers 3 and 4 produces two statements.
                        strKOT_Number = strKOT_Number & ("UPDATE SaleDetail SET IsPrinted = 1 where SerialNumber=" & dblOutput & " AND KOTNumber=" & ds.Tables(1).Rows(i)("KOTNumber") & " AND IsPrinted= 0;")
                    Next
                    clsDataAccess.ExecuteNonQuery(strConString, strKOT_Number, 600, False, False)
                End If
            End If
        Catch ex As Exception
            ' Any exception makes the method return False after showing the error text to the
            ' user.
            bReturn = False
            If SalesOperationType = SalesType.StandardSale Or SalesOperationType = SalesType.ExternalSale Then
                DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
            Else
                DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
            End If
        End Try
        Return bReturn
    End Function

#End Region

End Class
