' Builds printer-ready text for card and credit-sale slips by joining printer control codes from
' AssignCmd with fixed-width text lines. Each function returns a string and does not print it
' itself. Widths come from the shared iCol and iAmountColumn values: labels sit on the left,
' values are pushed to the right edge with Space, and amounts are right-aligned with PadCharacter.
' IntegratePlutus turns one comma-separated terminal response into a merchant copy followed by a
' customer copy. PrintCreditInfo adds a credit-sale acknowledgement onto whatever print text the
' caller passes in.
Imports log4net
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Imports System.Web.Script.Serialization
Imports System.Linq
Imports System.Xml
Imports clsStructureupdate

Partial Public Class Printing

    ''' <summary>
    ''' Treats each "^"-separated segment of the response as one printed line, resetting to
    ''' left-aligned normal text before each one. An empty input still yields one line, because
    ''' Split returns a single empty element.
    ''' </summary>
    Private Function PrintJioDebitCreditCard(ByVal strJioResponsePrintData As String)
        Dim strPrintJio As String = ""
        Dim strJioResponseTemp() As String = Split(strJioResponsePrintData, "^")
        For i As Integer = 0 To strJioResponseTemp.Length - 1
            strPrintJio = strPrintJio & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Normal, False, False) & strJioResponseTemp(i) & vbCrLf
        Next
        Return strPrintJio
    End Function
    ''' <summary>
    ''' Reads every card field by position from the Remarks column of the first dsPlutus row, so the
    ''' split must give at least 20 fields. Indices 3, 4, 12 and 13, for example, are the card
    ''' number, expiry, header line and MID.
    ''' </summary>
    Private Function IntegratePlutus(ByVal dsPlutus As DataSet, ByVal dsOrigin As DataSet, ByVal strStation As String, ByVal strPrinter As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal dblSerial As Double) As String
        Dim dblSale, dblTip As Double
        Dim strPlutus As String = ""
        Dim strSign As String
        Dim strMerchantSign As String = ""
        Dim strAggrement As String = ""
        Dim strExpDate As String = ""
        ' Makes the signature rule fill the rest of the line after the "SIGN : " label, so it ends
        ' at column iCol.
        strSign = New String("_"c, iCol - "SIGN : ".Length)
        ' Double quotes are removed before splitting on commas. A blank Remarks value returns an
        ' empty string and no slip is built.
        Dim strIPP As String = CStr(dsPlutus.Tables(0).Rows(0)("Remarks")).Replace("""", "")
        Dim strValue() As String = Nothing
        UpdateHashTable()

        If strIPP <> "" Then
            strValue = strIPP.Split(","c)
        Else
            Return strPlutus
        End If
        Dim doc As XElement = XElement.Load(Application.StartupPath & "\FR6.CreditCard.xml")
        Dim ab = From n In doc.Elements("Plutus") Select n
        For Each n As XElement In ab
            strPlutus = AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & strValue(12) & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & strValue(17) & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, False, False) & strValue(18) & "," & strValue(19) & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & vbCrLf
            ' Pushes the time to the right edge. With iCol 40, a 10-character date and an
            ' 8-character time, padding is 40 - (6+10+6+8) = 10 spaces. If the total is wider than
            ' iCol, the count goes negative and Space throws.
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "Date: " & AssignCmd(Command.Normal, False, False) & Format(CDate(dsOrigin.Tables(0).Rows(0)("VoucherDate")), MainDateDisplayFormat) & Space(iCol - ("Date: ".Length + (Format(CDate(dsOrigin.Tables(0).Rows(0)("VoucherDate")), MainDateDisplayFormat)).Length + ("Time: ").Length + (Format(CDate(dsOrigin.Tables(0).Rows(0)("VoucherDate")), MainTimeDisplayFormat)).Length)) & AssignCmd(Command.Bold, False, False) & "Time: " & AssignCmd(Command.Normal, False, False) & Format(CDate(dsOrigin.Tables(0).Rows(0)("VoucherDate")), MainTimeDisplayFormat) & vbCrLf

            'MID
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "MID: " & AssignCmd(Command.Normal, False, False) & strValue(13) & Space(iCol - ("MID: ".Length + strValue(13).Length + "TID: ".Length + strValue(9).Length)) & AssignCmd(Command.Bold, False, False) & "TID: " & AssignCmd(Command.Normal, False, False) & strValue(9) & vbCrLf
            'for Batch Number n inv num
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "BATCH NUM: " & AssignCmd(Command.Normal, False, False) & strValue(8) & Space(iCol - ("BATCH NUM: ".Length + strValue(8).Length + "INV.NUM: ".Length + strValue(7).Length)) & AssignCmd(Command.Bold, False, False) & "INV.NUM: " & AssignCmd(Command.Normal, False, False) & strValue(7) & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "Memo #: " & AssignCmd(Command.Normal, False, False) & CStr(dsOrigin.Tables(0).Rows(0)("VchNumber")) & vbCrLf & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, False) & "Sale" & vbCrLf
            Dim strtransmode As String
            strtransmode = strValue(15)
            ' The mode field is compared with the text of the ModeOfPayment enum values. A value
            ' that matches none of the three cases prints no card-number line at all.
            Select Case strtransmode
                Case CStr(ModeOfPayment.Manual)
                    strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, False, False) & "CARD NO: " & AssignCmd(Command.Normal, False, False) & strValue(3) & " MANUAL" & vbCrLf
                Case CStr(ModeOfPayment.Swipe)
                    strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, False, False) & "CARD NO: " & AssignCmd(Command.Normal, False, False) & strValue(3) & " SWIPE" & vbCrLf
                Case CStr(ModeOfPayment.Chip)
                    strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & AssignCmd(Command.Bold, False, False) & "CARD NO: " & AssignCmd(Command.Normal, False, False) & strValue(3) & " CHIP" & vbCrLf
            End Select

            ' Expects the expiry as at least four characters and reformats the first four, so
            ' "1225" prints as "12/25". strValue(4) is overwritten along the way.
            strExpDate = strValue(4).Substring(0, 2)
            strValue(4) = strValue(4).Substring(2, 2)
            strExpDate = strExpDate & "/" & strValue(4)
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "EXP DATE : " & AssignCmd(Command.Normal, False, False) & strExpDate & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "CARD TYPE : " & AssignCmd(Command.Normal, False, False) & strValue(6) & vbCrLf
            ''AUTH CODE & refrence
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "APPR CODE : " & AssignCmd(Command.Normal, False, False) & strValue(1) & Space(iCol - ("APPR CODE : ".Length + strValue(1).Length + "RRN : ".Length + strValue(14).Length)) & AssignCmd(Command.Bold, False, False) & "RRN : " & AssignCmd(Command.Normal, False, False) & strValue(14) & vbCrLf & vbCrLf
            'if dataset has tip values
            For intcount As Integer = 0 To dsPlutus.Tables(0).Rows.Count - 1
                ' Splits the dsPlutus rows into base sale and tip totals by the IsTip flag. The
                ' totals are declared outside the element loop and are not reset on each pass.
                If Not CBool(dsPlutus.Tables(0).Rows(intcount)("IsTip")) Then
                    dblSale += dsPlutus.Tables(0).Rows(intcount)("Amount")
                Else
                    dblTip += dsPlutus.Tables(0).Rows(intcount)("Amount")
                End If
            Next
            ' Pads the label so the amount, formatted with the shared amount format, lands
            ' right-aligned in the last iAmountColumn characters.
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "BASE AMT.:RS." & Space(iCol - "BASE AMT.:RS.".Length - iAmountColumn) & PadCharacter(Format(dblSale, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

            ' The tip line is printed only when there is a tip. The total line below always prints
            ' sale plus tip.
            If dblTip <> 0 Then
                strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "TIP AMT.:RS." & Space(iCol - "TIP AMT.:RS.".Length - iAmountColumn) & PadCharacter(Format(dblTip, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End If

            strPlutus = strPlutus & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & repstr & vbCrLf
            strPlutus = strPlutus & AssignCmd(Command.Bold, False, False) & "TOTAL AMT.:RS." & Space(iCol - "TOTAL AMT.:RS.".Length - iAmountColumn) & PadCharacter(Format(dblSale + dblTip, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf & vbCrLf & vbCrLf
        Next

        ' The merchant copy is the body plus a signature line, the agreement text and a paper cut.
        ' The customer copy reuses the same body and agreement but has no signature line and no
        ' cut.
        strMerchantSign = strPlutus & AssignCmd(Command.Bold, False, False) & "SIGN : " & strSign & vbCrLf
        strAggrement = AssignCmd(Command.Bold, False, False) & AssignCmd(Command.Center, False, False) & strValue(5) & vbCrLf
        strAggrement = strAggrement & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, False, False) & "I AGREE TO PAY ABOVE TOTAL AMOUNT AS PER" & vbCrLf & "CARD ISSUER AGREEMENT" & vbCrLf & vbCrLf
        strMerchantSign = strMerchantSign & strAggrement & AssignCmd(Command.Center, False, False) & "****MERCHANT COPY****" & vbCrLf
        strMerchantSign = strMerchantSign & AssignCmd(Command.Center, False, False) & "THANK YOU!" & vbCrLf
        strMerchantSign = strMerchantSign & AssignCmd(Command.Cut, False, False)

        strPlutus = strPlutus & strAggrement & AssignCmd(Command.Center, False, False) & "****CUSTOMER COPY****" & vbCrLf
        strPlutus = strPlutus & AssignCmd(Command.Center, False, False) & "THANK YOU!" & vbCrLf & vbCrLf
        ' The merchant copy comes first, so the cut separates it from the customer copy that
        ' follows.
        strPlutus = strMerchantSign & strPlutus
        Return strPlutus
    End Function

    ''' <summary>
    ''' Appends a credit-sale slip to strPOSPrint and returns the combined text, so callers can
    ''' chain it after the bill. The customer and AccountID are read from the class-level ds, not
    ''' from dsCredit.
    ''' </summary>
    Private Function PrintCreditInfo(ByVal dsCredit As DataSet, ByVal dsCreditValue As DataSet, ByVal strCreditHeader As String, ByVal strCreditFooter As String, ByVal dblSerial As Double, ByVal strConString As String, ByVal stationname As String, Optional ByVal strSaleType As String = "Sale", Optional ByVal strPOSPrint As String = "", Optional ByVal CurrentLocation As Integer = 0) As String
        Dim strPOSPrinter As String = ""
        Dim bBillType As Boolean
        Dim iNoOfLines As Integer
        Dim dsQueueInfo As DataSet = Nothing
        Dim strFinalPrintOut As String = ""
        ' Get Printer Names

        UpdateHashTable()
        ' Runs before strPrinterName is tested and before the line and cut settings below are
        ' used.
        UpdatePrinterVariables(strPOSPrinter, strPrinterName, bBillType, strConString, stationname, True)

        ' With no printer set ("[none]" in any letter case), the incoming text is returned
        ' unchanged and no credit slip is added.
        If strPrinterName.ToLower() = "[none]" Then
            Return strPOSPrint
        End If

        For iNoOfLines = 0 To iNoOfLinesBeforePrint - 1
            strFinalPrintOut = strFinalPrintOut & vbCrLf
        Next
        strFinalPrintOut = strFinalPrintOut & strCreditHeader
        strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
        strFinalPrintOut = strFinalPrintOut & repstr & vbCrLf

        ' A sale type other than "Sale" gets a leading minus sign on the amount received.
        strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.None, True, False) & "GOODS RECEIVED WORTH RS." & Space(iCol - "GOODS RECEIVED WORTH RS.".Length - iAmountColumn) & PadCharacter(CStr(IIf(Not strSaleType = "Sale", "-", "") & Format(dsCreditValue.Tables(0).Rows(0)("Amount"), HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
        ' Balance lines are printed only for a named customer. The "[NONE]" placeholder skips the
        ' account lookup.
        If Not CStr(ds.Tables(0).Rows(0)("Cu_Name")).ToUpper = "[NONE]" Then
            ' The balance is debit minus credit from AccountMaster. The ID goes through CInt, so
            ' only an integer is placed into the query text.
            strQuery = "Select (DebitAmount-CreditAmount) As ClosingBalance, AccountName From AccountMaster Where AccountID=" & CInt(ds.Tables(0).Rows(0)("AccountID"))
            dsQueueInfo = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            If strSaleType = "Sale" Then
                ' Shows the balance as it stood before this slip: for a sale, the amount is taken
                ' off the current balance. For example, 1500 - 500 = 1000; for other sale types it
                ' is added back.
                strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.None, True, False) & "LAST BALANCE" & Space(iCol - "LAST BALANCE".Length - iAmountColumn) & PadCharacter(Format(dsQueueInfo.Tables(0).Rows(0)("ClosingBalance") - dsCreditValue.Tables(0).Rows(0)("Amount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            Else
                strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.None, True, False) & "LAST BALANCE" & Space(iCol - "LAST BALANCE".Length - iAmountColumn) & PadCharacter(Format(dsQueueInfo.Tables(0).Rows(0)("ClosingBalance") + dsCreditValue.Tables(0).Rows(0)("Amount"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            End If
            ' Prints the current closing balance under the last balance in the amount column, with
            ' no label.
            strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.None, True, False) & Space(iCol - iAmountColumn) & PadCharacter(Format(dsQueueInfo.Tables(0).Rows(0)("ClosingBalance"), HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
            ' Spells out the absolute balance in words, marks a negative balance with a prefix,
            ' and wraps the text at iCol so long phrases fit the paper width.
            strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.Normal, True, False) & BreakString(IIf(Val(dsQueueInfo.Tables(0).Rows(0)("ClosingBalance")) < 0, "(Negetive ", "(").ToString & AmtInWord(Math.Abs(Val(dsQueueInfo.Tables(0).Rows(0)("ClosingBalance"))), strConString, CurrentLocation).Trim & ")", iCol, 0, " ", vbCrLf, "", "") & vbCrLf
        End If

        strFinalPrintOut = strFinalPrintOut & strCreditFooter & vbCrLf & AssignCmd(Command.Bold, False, True) & "Goods Received By" & vbCrLf

        For iNoOfLines = 0 To iNoOfLinesAfterPrint - 1
            strFinalPrintOut = strFinalPrintOut & vbCrLf
        Next
        ' The cut command goes after the trailing blank lines so the paper is fed past the tear
        ' point before cutting.
        If bCutPaper = True Then strFinalPrintOut = strFinalPrintOut & AssignCmd(Command.Cut, False, False)

        strPOSPrint = strPOSPrint & strFinalPrintOut

        Return strPOSPrint

    End Function
End Class
