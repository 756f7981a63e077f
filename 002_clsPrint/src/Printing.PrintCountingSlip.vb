Imports System.Data.SqlClient
Imports SyveRio.SharedControls
Imports System.IO
Imports System.Drawing.Printing
Imports System.Data.Common
Imports System.Drawing.Imaging
Imports log4net

Partial Public Class Printing

   ''' <summary>
   ''' Builds an opening or closing counting slip for one cash-drawer batch at one location, then
   ''' hands the printer text to MakePrintingFile. ReportType "open" selects the Opening values. Any
   ''' other value gets the closing title and the Closing values, but the denomination section is
   ''' added only for exactly "close". Nothing is produced when the query returns no rows or the
   ''' station's printer is "[none]".
   ''' </summary>
   Public Sub PrintCountingSlip(ByVal strconstring As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalRateANDAmount As Integer, ByVal VoucherDate As String, ByVal iLocatioId As Integer, ByVal iStaionID As Integer, ByVal strBatch As String, ByVal iUserId As Integer, ByVal ReportType As String, Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")
      Dim ds As New DataSet
      Dim strHeader, strReceipt, strTopFooter As String
      Dim strCMDBold, strCMDNormal, strCMDCondensed As String

      strHeader = "" : strTopFooter = "" : strReceipt = ""
      Dim bPrintOpening, bPrintClosing As Boolean : Dim iGroupCol As Integer : Dim iColQty As Integer : Dim iColRate As Integer
      bPrintOpening = False : iGroupCol = 0 : iColQty = 0 : iColRate = 0
      Dim strDefaultDecimalFormat, TotalAmountString As String
      TotalAmountString = ""
      strDefaultDecimalFormat = mdlStandard.GetDataFormat(DigitAfterDecimalQty)
      Dim AmountDecimalFormatString As String
      ' Every money value on the slip uses this format string: denominations, line amounts and
      ' both totals.
      AmountDecimalFormatString = mdlStandard.GetDataFormat(DigitAfterDecimalRateANDAmount)
      strHeader = ""

      Dim strQuery As String
      ' Each CashDrawerBalancing row for the batch becomes one result row, joined to its mode of
      ' payment, station, user, location and batch. The printed BatchID is the batch ID and the
      ' location code joined by a dot. Replace doubles any single quote in strBatch so that the
      ' value stays inside its SQL literal.
      strQuery = "Select VoucherDate" & _
                 ",M.MOPName" & _
                 ",S.StationName" & _
                 ",U.UserName" & _
                 ",L.LocationName" & _
                 ",L.LocationID" & _
                 ",Opening" & _
                 ",DenominationOP " & _
                 ",Closing" & _
                 ",DenominationCL" & _
                 ", B.BatchID + '.' + L.locationcode as [BatchID]" & _
                    ",B.StartDateTime" & _
                    ",B.EndDateTime" & _
                 " From ModeOfPayment M " & _
                 "INNER JOIN CashDrawerBalancing CDB  ON M.MOPID=CDB.MOPID " & _
                 "INNER JOIN StationMaster S on CDB.StationID=S.StationID " & _
                  "INNER JOIN UserMaster U on CDB.UserID =U.userid  " & _
                 "INNER Join LocationMaster L on CDB.CreateLocationID=L.LocationID " & _
                 "Inner Join BatchMaster B on CDB.BatchID=B.BatchID AND CDB.LocationID = B.LocationID " & _
                 "where CDB.LocationID = " & iLocatioId & " AND CDB.BatchID='" & Replace(strBatch, "'", "''") & "'"

      ds = clsDataAccess.ExecuteDataSet(strconstring, strQuery, 600, False, False)

      ' When the batch has no rows, the method returns without calling SetVariables and without
      ' sending anything to the printer.
      If ds.Tables(0).Rows.Count > 0 Then
         ' This runs before the shared printer fields below are read, such as the printer name,
         ' column widths, command strings, line counts and cut flag. Those fields then hold this
         ' station's values.
         Call SetVariables(strconstring, StationName)
         ' The comparison ignores case because ToLower is applied first. A station set to "[None]"
         ' also exits here without output.
         If strTempPrinterName.ToLower() = "[none]" Then
            Exit Sub
         End If

         ' The minimum widths keep the column arithmetic below working from at least 17 standard
         ' and 16 condensed columns.
         If iCol < 17 Then iCol = 17
         If iCondensedCol < 16 Then iCondensedCol = 16

         ' Condensed mode is chosen whenever any condensed command string is set. The flag only
         ' changes the Normal command that AssignCmd emits.
         Dim blnIsCondensed As Boolean = False
         If Condensed_Cmd <> "" Then
            blnIsCondensed = True
         End If

         ' Rows use three columns: a label column of iCol - 24, a value column of 16 and an amount
         ' column of 8, so a full row spans iCol. Example: iCol 40 gives 16 + 16 + 8 = 40.
         iGroupCol = iCol - 24 : iColQty = 16 : iColRate = 8
         strTopFooter = ""
         ' iNoOfLinesBeforePrint blank lines are added to feed paper before the title. A count of
         ' zero adds none.
         For intCounter As Integer = 0 To iNoOfLinesBeforePrint - 1
            strTopFooter = strTopFooter & vbCrLf
         Next
         'bold
         strTopFooter = strTopFooter & AssignCmd(Command.Bold, False, False) & AssignCmd(Command.Left, False, False)
         ' The title's wording follows ReportType; the same test later picks the Opening or
         ' Closing column.
         If ReportType = "open" Then
            strTopFooter = strTopFooter & " Opening Counting Slip"
         Else
            strTopFooter = strTopFooter & " Closing Counting Slip"
         End If

         'normal
         strTopFooter = strTopFooter & vbCrLf & AssignCmd(Command.Normal, blnIsCondensed, False) & PadCharacter("- - - - - - - - - - - - - - - - - - -  - - - - ", 2, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)

         'Store Header Information
         '-----------------------
         strHeader = strHeader & AssignCmd(Command.Normal, blnIsCondensed, True) & PadCharacter("Report Date", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         ' CDate parses VoucherDate under the current culture. A string it cannot read throws, and
         ' with no Try in this method the error reaches the caller.
         strHeader = strHeader & PadCharacter(Format(CDate(VoucherDate), MainDateDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Report Time", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         ' Report Time is the current clock time when the slip is built, not a stored value.
         strHeader = strHeader & PadCharacter(Format(Now, MainTimeDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf & vbCrLf
         strHeader = strHeader & PadCharacter("Register # ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         ' Station, location, user, batch and start and end times are all read from the first
         ' result row only.
         strHeader = strHeader & PadCharacter(ds.Tables(0).Rows(0).Item("StationName"), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Location # ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(ds.Tables(0).Rows(0).Item("LocationName"), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Operator # ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(CStr(ds.Tables(0).Rows(0).Item("Username")), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Batch # ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(CStr(ds.Tables(0).Rows(0).Item("BatchID")), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Start Date", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(Format(CDate(ds.Tables(0).Rows(0).Item("StartDateTime")), MainDateDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Start Time", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(Format(CDate(ds.Tables(0).Rows(0).Item("StartDateTime")), MainTimeDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("End Date", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         ' When the text form of EndDateTime equals "1/1/1900", the End Date and End Time labels
         ' still print with a blank value.
         If CStr(ds.Tables(0).Rows(0).Item("EndDateTime")) = "1/1/1900" Then
            strHeader = strHeader & PadCharacter("", iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         Else
            strHeader = strHeader & PadCharacter(Format(CDate(ds.Tables(0).Rows(0).Item("EndDateTime")), MainDateDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         End If
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("End Time", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         If CStr(ds.Tables(0).Rows(0).Item("EndDateTime")) = "1/1/1900" Then
            strHeader = strHeader & PadCharacter("", iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         Else
            strHeader = strHeader & PadCharacter(Format(CDate(ds.Tables(0).Rows(0).Item("EndDateTime")), MainTimeDisplayFormat), iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         End If
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf & vbCrLf
         ' The denomination column holds SQL text, which is run as its own query. The section
         ' appears only when that text is not empty for the chosen report type.
         If (ReportType = "open" And ds.Tables(0).Rows(0).Item("DenominationOP") <> "") Or (ReportType = "close" And ds.Tables(0).Rows(0).Item("DenominationCL") <> "") Then
            Dim dsDeno As New DataSet
            If ReportType = "open" Then
               ' The stored query must return "Denomonation" and "number" columns, because the
               ' loop below reads both by those names.
               dsDeno = clsDataAccess.ExecuteDataSet(strconstring, CStr(ds.Tables(0).Rows(0).Item("DenominationOP")), 600, False, False)
            Else : dsDeno = clsDataAccess.ExecuteDataSet(strconstring, CStr(ds.Tables(0).Rows(0).Item("DenominationCL")), 600, False, False)
            End If
            ' An empty denomination result leaves out the whole Cash Details block, and the MOP
            ' section follows directly.
            If dsDeno.Tables(0).Rows.Count <> 0 Then
               strHeader = strHeader & PadCharacter("Cash Details : ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & vbCrLf
               strHeader = strHeader & PadCharacter("Denomination    ", iGroupCol, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               ' From here, the rows use a middle width of iColQty - 8, so each spans iCol - 8.
               ' Example: iCol 40 gives 16 + 8 + 8 = 32.
               strHeader = strHeader & PadCharacter("Number", iColQty - 8, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("Amount", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & vbCrLf
               strHeader = strHeader & PadCharacter("", iGroupCol - 8, "-", FillDirection.FillAtRight, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColQty, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColRate, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & vbCrLf
               Dim iTotalDeno As Double = 0
               For intCounter As Integer = 0 To dsDeno.Tables(0).Rows.Count - 1
                  ' Each line shows "denomination X" in the label column, the count in the middle
                  ' and denomination times count as the amount. Example: 50 with a count of 3
                  ' prints 150.
                  strHeader = strHeader & PadCharacter(Format(CDbl(dsDeno.Tables(0).Rows(intCounter).Item("Denomonation")), AmountDecimalFormatString) & " X   ", iGroupCol, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(dsDeno.Tables(0).Rows(intCounter).Item("number") & "  : ", iColQty - 8, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(Format(CDbl(dsDeno.Tables(0).Rows(intCounter).Item("Denomonation") * dsDeno.Tables(0).Rows(intCounter).Item("number")), AmountDecimalFormatString), iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                  strHeader = strHeader & vbCrLf
                  ' The same product is added to iTotalDeno, which is printed under the dashed
                  ' rule after the loop.
                  iTotalDeno = iTotalDeno + CDbl(dsDeno.Tables(0).Rows(intCounter).Item("Denomonation") * dsDeno.Tables(0).Rows(intCounter).Item("number"))
               Next
               strHeader = strHeader & PadCharacter("", iGroupCol, "-", FillDirection.FillAtRight, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColQty - 8, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("", iColRate, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & vbCrLf
               strHeader = strHeader & PadCharacter("", iGroupCol, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter("Total: ", iColQty - 8, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
               strHeader = strHeader & PadCharacter(Format(CDbl(iTotalDeno), AmountDecimalFormatString), iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
               strHeader = strHeader & vbCrLf
               strHeader = strHeader & vbCrLf
               strHeader = strHeader & vbCrLf
            End If

         End If

         ' The MOP section always prints, whether or not a denomination section came before it.
         strHeader = strHeader & PadCharacter("MOP Details : ", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColQty, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("MOP Name", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColQty - 8, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("Amount", iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("", iGroupCol, "-", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColQty - 8, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf

         Dim iTotalMOP As Double = 0
         ' Every result row is visited. Rows whose Opening (or Closing) value is zero print
         ' nothing and add nothing to iTotalMOP.
         For intCounter As Integer = 0 To ds.Tables(0).Rows.Count - 1
            If ReportType = "open" Then
               If ds.Tables(0).Rows(intCounter).Item("Opening") <> 0 Then
                  strHeader = strHeader & PadCharacter(ds.Tables(0).Rows(intCounter).Item("MOPName"), iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(": ", iColQty - 8, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(Format(CDbl(ds.Tables(0).Rows(intCounter).Item("Opening")), AmountDecimalFormatString), iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                  strHeader = strHeader & vbCrLf
                  iTotalMOP = iTotalMOP + CDbl(ds.Tables(0).Rows(intCounter).Item("Opening"))
               End If
            Else
               If ds.Tables(0).Rows(intCounter).Item("Closing") <> 0 Then
                  ' For closing slips, the MOP name is cut to iGroupCol - 1 characters so at least
                  ' one space separates it from the colon column. Opening names are padded but not
                  ' cut.
                  strHeader = strHeader & PadCharacter(Mid(ds.Tables(0).Rows(intCounter).Item("MOPName"), 1, iGroupCol - 1), iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(": ", iColQty - 8, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)
                  strHeader = strHeader & PadCharacter(Format(CDbl(ds.Tables(0).Rows(intCounter).Item("Closing")), AmountDecimalFormatString), iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                  strHeader = strHeader & vbCrLf
                  iTotalMOP = iTotalMOP + CDbl(ds.Tables(0).Rows(intCounter).Item("Closing"))
               End If
            End If

         Next
         strHeader = strHeader & PadCharacter("", iGroupCol, "-", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColQty - 8, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter("", iColRate, "-", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & PadCharacter("Total", iGroupCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
         strHeader = strHeader & PadCharacter(": ", iColQty - 8, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight)
         ' The total is the sum of the non-zero amounts printed above. It is not checked against
         ' the denomination total.
         strHeader = strHeader & PadCharacter(Format(CDbl(iTotalMOP), AmountDecimalFormatString), iColRate, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & vbCrLf
         strHeader = strHeader & vbCrLf


         'Make Receipt String
         '--------------------
         strTemp = strTopFooter & vbCrLf & vbCrLf & strHeader
         For intCounter As Integer = 0 To iNoOfLinesAfterPrint - 1
            strTemp = strTemp & vbCrLf
         Next
         'Cut the paper
         '-------------
         If bCutPaper = True AndAlso iDeviceType = DeviceType.Printer Then
            strTemp = strTemp & AssignCmd(Command.Cut, False, False)
         End If

         'Sending print command to printing file
         '--------------------------------------
         Call MakePrintingFile(StationName, strTemp, strTempPrinterName, iUserId, "CDCS", 0, "", "", Nothing, iReturnType, strReturnString)

      End If


   End Sub

End Class
