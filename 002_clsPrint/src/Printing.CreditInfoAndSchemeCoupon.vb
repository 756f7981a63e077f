' Builds printer-ready text for two sale documents: a credit slip and scheme coupons.
' PrintCreditInfo reads the first row of a sale dataset and runs two database lookups, one for the
' credit payment amount and one for the account balance. It interleaves AssignCmd printer codes
' with the text and passes the result to MakePrintingFile. SchemeCoupon fills a coupon template
' file with sale fields and repeats it once per coupon earned. Both methods depend on shared class
' state (iCol, iAmountColumn, iDeviceType, HashTable4Print), which the setup calls at the start of
' each method fill in.
Partial Public Class Printing

#Region "Credit Print"


    ''' <summary>
    ''' Builds the slip from top to bottom: leading blank lines, title, tax and phone line, header,
    ''' time, customer, bill number, date, credit amount, balances, footer, trailing lines and an
    ''' optional cut. iReturnType and strReturnString are passed unchanged to MakePrintingFile.
    ''' </summary>
    Private Sub PrintCreditInfo(ByVal dsCredit As DataSet, ByVal dblSerial As Double, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String,
                             Optional ByVal CurrentLocation As Integer = 0,
                             Optional ByVal iReturnType As Integer = 0,
                             Optional ByRef strReturnString As String = "")
        Dim dblBalance As Double
        Dim bQueuePrint As Boolean
        Dim dt3 As DataSet = Nothing
        Dim WebPopup As String = ""
        Dim strAddress As String = ""
        Dim s1 As String
        s1 = ""
        bQueuePrint = False
        dblBalance = 0.0
        ' These calls must run in this order. SetVariables fills s1 and the layout settings,
        ' UpdateHashTable loads the format strings, and UpdatePrinterVariables resolves
        ' strPrinterName. A printer name of "[none]", in any letter case, ends the method without
        ' output.
        SetVariables(strConString, s1, POSPrintOption, VoucherOption, False, "Sale")
        UpdateHashTable()
        UpdatePrinterVariables(s1, strPrinterName, bQueuePrint, strConString, StationName, True)
        If strPrinterName.ToLower = "[none]" Then
            Exit Sub
        End If
        ' Only row 0 of the first table is read, so the dataset must hold at least one row.
        Dim dtMain As DataTable = dsCredit.Tables(0)
        Dim s2 As String


        ' With iNoOfLinesBeforePrint at zero or below, the loop runs to -1 and adds no blank
        ' lines.
        For bCount As Integer = 0 To iNoOfLinesBeforePrint - 1
            WebPopup &= vbCrLf
        Next

        WebPopup &= AssignCmd(Command.Center, False, False) &
                    AssignCmd(Command.Bold, False, False) &
                    strDocumentTitle &
                    vbCrLf
        WebPopup &= AssignCmd(Command.Normal, False, False)
        WebPopup &= AssignCmd(Command.Left, False, False)
        ' "Phone No." is pushed to the right edge by the spaces left over. For example, with iCol
        ' 40 and an 11-character VAT number, that is 40 - (7 + 11 + 9) = 13 spaces. The phone
        ' number is then right-aligned on the next line. The combined text must fit within iCol.
        WebPopup &= AssignCmd(Command.None, True, False) & "TIN No." & CStr(dtMain.Rows(0)("Comp_VATNo")) & Space(iCol - ("TIN No.".Length + CStr(dtMain.Rows(0)("Comp_VATNo")).Length + "Phone No.".Length)) & "Phone No." & vbCrLf &
                    Space(iCol - CStr(dtMain.Rows(0)("Comp_Phone")).Length) & CStr(dtMain.Rows(0)("Comp_Phone")) & vbCrLf & vbCrLf

        ' The header comes either from the setup strings or from the company columns of the
        ' dataset.
        If iPrintHeaderFrom = Printing.PrintHeaderFrom.Setup Then
            Dim ale() As String
            ' The bold header is converted to printer codes and wrapped to iCol. RTrim drops the
            ' trailing break so the vbCrLf appended after it does not double the spacing.
            strHeaderBold = ConvertToPrinterCode(strHeaderBold)
            strHeaderBold = RTrim(BreakString(strHeaderBold, iCol, 0, "", vbCrLf, "", ""))

            strHeaderNormal = ConvertToPrinterCode(strHeaderNormal)

            WebPopup &= AssignCmd(Command.Center, False, False) &
                       AssignCmd(Command.Bold, False, False) &
                       strHeaderBold & vbCrLf
            WebPopup &= AssignCmd(Command.Normal, False, False)
            WebPopup &= AssignCmd(Command.Left, False, False)

            If strHeaderNormal <> "" Then
                ' Each '*' in the normal header starts a new centred line, and each piece is
                ' wrapped to iCol on its own.
                ale = strHeaderNormal.Split("*"c)
                For Each s2 In ale
                    WebPopup &= AssignCmd(Command.None, True, False) & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, False, False) & RTrim(BreakString(s2, iCol, 0, "", vbCrLf, "", ""))

                    WebPopup &= vbCrLf
                Next
            End If

        Else
            WebPopup &= AssignCmd(Command.Center, False, False) &
                        AssignCmd(Command.Bold, False, False) &
                        (dtMain.Rows(0).Item("Comp_Name").ToString) &
                        vbCrLf
            ' Each address line prints only when it is non-empty. City and pincode always print,
            ' joined by a hyphen.
            If dtMain.Rows(0).Item("Comp_Add1").ToString <> "" Then
                WebPopup &= AssignCmd(Command.Normal, False, False) &
                            AssignCmd(Command.Center, True, False) &
                            (dtMain.Rows(0).Item("Comp_Add1").ToString) &
                            vbCrLf
            End If
            If dtMain.Rows(0).Item("Comp_Add2").ToString <> "" Then
                WebPopup &= AssignCmd(Command.Normal, False, False) &
                            AssignCmd(Command.Center, True, False) &
                            (dtMain.Rows(0).Item("Comp_Add2").ToString) &
                            vbCrLf
            End If
            If dtMain.Rows(0).Item("Comp_Add3").ToString <> "" Then
                WebPopup &= AssignCmd(Command.Normal, False, False) &
                            AssignCmd(Command.Center, True, False) &
                            (dtMain.Rows(0).Item("Comp_Add3").ToString) &
                            vbCrLf
            End If
            WebPopup &= AssignCmd(Command.Center, True, False) &
                        (dtMain.Rows(0).Item("Comp_City").ToString) & "-" &
                        (dtMain.Rows(0).Item("Comp_Pincode").ToString) & vbCrLf
        End If
        ' The time comes from the same VoucherDate value as the date further down, formatted with
        ' the FormatTime pattern.
        WebPopup &= AssignCmd(Command.Center, True, False) & "Time :-" & Format(CDate(dtMain.Rows(0)("VoucherDate")), CStr(HashTable4Print(Key.FormatTime))) & vbCrLf & vbCrLf & AssignCmd(Command.Normal, False, False)
        WebPopup &= AssignCmd(Command.Left, False, False)

        ' Address parts are added only after something is already in strAddress. So when the name
        ' is "[NONE]", no address is printed at all. For example, name "A", Add1 "X" and Add2
        ' empty gives "A-X".
        If CStr(dtMain.Rows(0).Item("Cu_Name")).ToUpper() <> "[NONE]" Then
            strAddress = CStr(dtMain.Rows(0).Item("Cu_Name"))
        End If
        If CStr(dtMain.Rows(0).Item("Cu_Add1")) <> "" Then
            strAddress &= IIf(strAddress <> "", "-" & CStr(dtMain.Rows(0).Item("Cu_Add1")), "")
        End If
        If CStr(dtMain.Rows(0).Item("Cu_Add2")) <> "" Then
            strAddress &= IIf(strAddress <> "", "-" & CStr(dtMain.Rows(0).Item("Cu_Add2")), "")
        End If
        If CStr(dtMain.Rows(0).Item("Cu_Add3")) <> "" Then
            strAddress &= IIf(strAddress <> "", "-" & CStr(dtMain.Rows(0).Item("Cu_Add3")), "")
        End If
        If strAddress <> "" Then
            WebPopup &= AssignCmd(Command.None, True, False) &
            strAddress & vbCrLf
            strAddress = ""
        End If

        WebPopup &= AssignCmd(Command.Center, True, False) & "Bill No: " & CStr(dtMain.Rows(0)("VchNumber")) & vbCrLf
        WebPopup &= AssignCmd(Command.Normal, False, False)
        WebPopup &= AssignCmd(Command.Left, False, False)

        ' The phone number, prefixed "R-", is padded on the right to the full width iCol.
        If CStr(dtMain.Rows(0).Item("Cu_Phone")) <> "" Then
            WebPopup &= AssignCmd(Command.None, True, False) &
                        PadCharacter("R-" & CStr(dtMain.Rows(0).Item("Cu_Phone")), iCol, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) &
                        vbCrLf
        End If
        ' "Dated : " and the formatted date are right-aligned by filling the rest of iCol with
        ' spaces.
        WebPopup &= Space(iCol - ("Dated : ".Length + Format(CDate(dtMain.Rows(0)("VoucherDate")), CStr(HashTable4Print(Key.FormatDate))).Length)) & "Dated : " & Format(CDate(dtMain.Rows(0)("VoucherDate")), CStr(HashTable4Print(Key.FormatDate))) & vbCrLf

        ' Reads this sale's SalePayment rows that have MOPID 2. The first row's Amount becomes
        ' dblBalance, and no row gives 0.
        strQuery = "Select Amount From SalePayment Where SerialNumber=" & CStr(dblSerial) & " AND MOPID=2"

        dt3 = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
        If dt3.Tables(0).Rows.Count > 0 Then
            dblBalance = Val(dt3.Tables(0).Rows(0)("Amount"))
        Else
            dblBalance = 0
        End If

        ' The label sits at the left, and the amount is left-padded inside a field iAmountColumn
        ' wide at the right edge.
        WebPopup &= AssignCmd(Command.None, True, False) &
                    "GOODS RECEIVED WORTH RS." & Space(iCol - ("GOODS RECEIVED WORTH RS.".Length + iAmountColumn)) &
                    PadCharacter(Format(dblBalance, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) &
                    vbCrLf

        ' For a named customer, the closing balance (DebitAmount minus CreditAmount) of the sale's
        ' account is read. This lookup must return a row. LAST BALANCE prints the closing balance
        ' minus this slip's credit, with the closing balance on the line below. For example,
        ' closing 1500 and credit 500 print 1000, then 1500.
        If CStr(dtMain.Rows(0).Item("Cu_Name")).ToUpper() <> "[NONE]" Then
            strQuery = "Select (DebitAmount-CreditAmount) As ClosingBalance, AccountName From AccountMaster Where AccountID=" & CInt(dtMain.Rows(0).Item("AccountID"))

            dt3 = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

            WebPopup &= "LAST BALANCE" &
                        Space(iCol - ("LAST BALANCE".Length + iAmountColumn)) &
                        PadCharacter(Format(dt3.Tables(0).Rows(0)("ClosingBalance") - dblBalance, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) &
                        vbCrLf

            WebPopup &= Space(iCol - iAmountColumn) &
                        PadCharacter(Format(dt3.Tables(0).Rows(0)("ClosingBalance"), CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) &
                        vbCrLf

            ' The closing balance in words is computed from its absolute value. A "(Negetive "
            ' prefix marks a balance below zero, and the whole phrase is wrapped to iCol.
            WebPopup &= AssignCmd(Command.Normal, True, False) & BreakString(IIf(Val(dt3.Tables(0).Rows(0)("ClosingBalance")) < 0, "(Negetive ", "(").ToString &
                        AmtInWord(CDec(Math.Abs(Val(dt3.Tables(0).Rows(0)("ClosingBalance")))), strConString, CurrentLocation).Trim() & ")", iCol, 0, " ", vbCrLf, "", "") &
                        vbCrLf
        Else
            ' Without a named customer, LAST BALANCE prints as 0 and BillAmount prints as the
            ' second figure. Adding 0 makes BillAmount numeric before Format.
            WebPopup &= "LAST BALANCE" &
                        Space(iCol - ("LAST BALANCE".Length + iAmountColumn)) &
                        PadCharacter(Format(0, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) &
                        vbCrLf

            WebPopup &= Space(iCol - iAmountColumn) &
                        PadCharacter(Format(dtMain.Rows(0).Item("BillAmount") + 0, CStr(HashTable4Print(Key.FormatAmount))), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) &
                        vbCrLf
        End If
        WebPopup &= AssignCmd(Command.None, True, False) & repstr & vbCrLf

        ' The footer gets the same treatment as the header: codes converted, the bold part
        ' wrapped, and the normal part split on '*' into wrapped, left-aligned lines.
        strFooterBold = ConvertToPrinterCode(strFooterBold)
        strFooterBold = RTrim(BreakString(strFooterBold, iCol, 0, "", vbCrLf, "", ""))

        strFooterNormal = ConvertToPrinterCode(strFooterNormal)

        WebPopup &= AssignCmd(Command.Bold, False, False) & strFooterBold & vbCrLf & AssignCmd(Command.Normal, False, False)
        WebPopup &= AssignCmd(Command.Left, False, False)

        If strFooterNormal <> "" Then
            Dim a() As String = strFooterNormal.Split("*"c)
            Dim s3 As String
            For Each s3 In a
                WebPopup &= AssignCmd(Command.Normal, False, False) &
                            AssignCmd(Command.Left, False, False) &
                            RTrim(BreakString(s3, iCol, 0, "", vbCrLf, "", "")) &
                            vbCrLf
            Next
        End If

        dtMain = Nothing

        For bCount As Integer = 0 To iNoOfLinesAfterPrint - 1
            WebPopup &= vbCrLf
        Next

        ' A paper cut is added only when bCutPaper is set and the device type is 212.
        If bCutPaper AndAlso iDeviceType = 212 Then
            WebPopup &= AssignCmd(Command.Cut, False, False)
        End If

        ' The serial number is converted with CInt for MakePrintingFile and sent under the "PC"
        ' tag.
        MakePrintingFile(s1, WebPopup, strPrinterName, CInt(dblSerial), "PC", 0, "", "", Nothing, iReturnType, strReturnString)
    End Sub

    ''' <summary>
    ''' Returns strPOSPrint with the coupon text appended. If the template file does not exist, it
    ''' returns strPOSPrint unchanged. Because the parameter is ByVal, callers get the result only
    ''' through the return value.
    ''' </summary>
    Private Function SchemeCoupon(ByVal Dataset1 As DataSet, ByVal strPrinterName As String, ByVal strStationName As String,
                                  ByVal iDriverType As Integer, ByVal dblSerial As Double, Optional ByVal strPOSPrint As String = "") As String
        Dim s As String
        Dim strFiles As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 1
        Dim k As Integer = 0

        s = ""
        UpdateHashTable()

        Dim dtMain As DataTable = Dataset1.Tables(0)
        ' k is the coupon count: the sum over all rows of Quantity times BuyQtyFullPrice,
        ' converted back to Integer by CInt after each row. For example, rows of 2×1 and 3×1 give
        ' k = 5.
        For i = 0 To dtMain.Rows.Count - 1
            k = CInt(k + Val(dtMain.Rows(i).Item("Quantity")) * Val(dtMain.Rows(i).Item("BuyQtyFullPrice")))
        Next
        i = 0
        ' The template path and all placeholder values come from row 0 only, which is why i is
        ' reset to 0.
        strFiles = ServerLocation.ToString & "FormatFiles\" & CStr(dtMain.Rows(0).Item("FileName"))

        If IO.File.Exists(strFiles) = True Then
            s = My.Computer.FileSystem.ReadAllText(strFiles)
            s = ConvertToPrinterCode(s)

            ' Tags are matched regardless of case. For device types other than 212, the OPOS tags
            ' become their OPOS command strings. For 212, the tags are removed.
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_REFRESH>", OPOS_RefreshCommand, , , CompareMethod.Text), Replace(s, "<OPOS_REFRESH>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_BOLD>", OPOS_FontBold, , , CompareMethod.Text), Replace(s, "<OPOS_REFRESH>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_BOLD>", OPOS_FontBold, , , CompareMethod.Text), Replace(s, "<OPOS_BOLD>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_RIGHT>", OPOS_RightAlign, , , CompareMethod.Text), Replace(s, "<OPOS_RIGHT>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_CENTERALIGN>", OPOS_CenterAlign, , , CompareMethod.Text), Replace(s, "<OPOS_CENTERALIGN>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_DOUBLE>", OPOS_FontDblWidth, , , CompareMethod.Text), Replace(s, "<OPOS_DOUBLE>", "", , , CompareMethod.Text)))
            s = CStr(IIf(iDeviceType <> 212, Replace(s, "<OPOS_CUT>", OPOS_CutCommand, , , CompareMethod.Text), Replace(s, "<OPOS_CUT>", "", , , CompareMethod.Text)))

            ' Placeholders are filled from row 0. Dates and times use the same format strings as
            ' the credit slip.
            s = Replace(s, "<SCHEME_NAME>", CStr(dtMain.Rows(i).Item("SchemeName")), , , CompareMethod.Text)
            s = Replace(s, "<COMPANY_NAME>", CStr(dtMain.Rows(i).Item("CompanyName")), , , CompareMethod.Text)
            s = Replace(s, "<MEMO_NUMBER>", CStr(dtMain.Rows(i).Item("VchNumber")), , , CompareMethod.Text)
            s = Replace(s, "<VOUCHER_DATE>", Format(dtMain.Rows(i).Item("VoucherDate"), CStr(HashTable4Print(Key.FormatDate))), , , CompareMethod.Text)
            s = Replace(s, "<VOUCHER_TIME>", Format(dtMain.Rows(i).Item("VoucherDate"), CStr(HashTable4Print(Key.FormatTime))), , , CompareMethod.Text)
            s = Replace(s, "<CUSTOMER_NAME>", CStr(dtMain.Rows(i).Item("CustomerName")), , , CompareMethod.Text)
            s = Replace(s, "<VALID_DATE>", Format(dtMain.Rows(i).Item("Valid_Date"), CStr(HashTable4Print(Key.FormatDate))), , , CompareMethod.Text)

            ' Appends the filled template k times, putting a line break and a cut command before
            ' every copy except the first. For example, k = 3 gives s, cut+s, cut+s. Device 212
            ' uses CutPaper_Cmd converted to printer code. With k at 0 or below, the loop never
            ' runs and nothing is added.
            strTemp = ""
            While j <= k
                strTemp = strTemp & IIf(j > 1 And j <= k, vbCrLf & IIf(iDeviceType <> 212, OPOS_CutCommand, ConvertToPrinterCode(CutPaper_Cmd)).ToString, "").ToString & s
                j = j + 1
                If j > k Then
                    j = 1
                    Exit While
                End If
            End While
            ' The coupons go after whatever text the caller passed in.
            strPOSPrint = strPOSPrint + strTemp
        End If
        dtMain = Nothing
        Return strPOSPrint
    End Function
#End Region
End Class
