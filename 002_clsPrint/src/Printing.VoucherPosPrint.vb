' Builds the text of an accounting voucher (receipt, payment, journal and similar) for a POS or
' roll printer, then passes it to MakePrintingFile. VoucherPosPrint reads the voucher and all its
' account lines in one query. It then appends, in order, the header, one line per account group
' with an optional running balance, the Dr/Cr totals, a receipt or payment block chosen by voucher
' type, and the narration and footer. Column widths, formats and printer options come from
' class-level state (iCol, the i…Column widths, HashTable4Print) that UpdateHashTable and
' UpdatePrinterVariables set up before anything is written.
Partial Public Class Printing

    ''' <summary>
    ''' Prints the voucher whose TransactionMaster.SerialNumber is dblSerial; iVoucherTypeID picks
    ''' the title and the closing block; strOption carries the print options read with
    ''' GetOptionData; iReturnType and strReturnString are passed through unchanged to
    ''' MakePrintingFile.
    ''' </summary>
    Public Sub VoucherPosPrint(ByVal dblSerial As Double, ByVal iVoucherTypeID As Integer, ByVal CurrentLocation As String, ByVal strConString As String, _
                               ByVal StationName As String, ByVal MainDateDisplayFormat As String, ByVal MainTimeDisplayFormat As String, ByVal strOption As String, _
                               Optional ByVal iReturnType As Integer = 0, Optional ByRef strReturnString As String = "")
        Dim dsVoucher As DataSet = Nothing
        Dim strRefName As String = ""
        Dim strDesc As String = ""
        Dim iBegin As Integer = 0
        Dim strTotoALine As String = "", strPrintFileName As String = "", strPrinterName As String = "", strCustomerName As String = ""

        Dim iProductNameWidth As Integer = 0, iSrlNumberWidth As Integer = 0, iPriceWidth As Integer = 0, iSrlNumber As Integer = 0
        Dim dblDrTotal As Double = 0
        Dim dblCrTotal As Double = 0
        Dim bIsPrinter2 As Boolean = False

        ' Must run first: the amount format HashTable4Print(Key.FormatAmount), used on every
        ' amount below, is read from the hash table after this call.
        UpdateHashTable()

        ' strPrinterName is checked right after this call; a printer named "[none]", in any letter
        ' case, ends the method with nothing built or printed.
        UpdatePrinterVariables(strPrintFileName, strPrinterName, bIsPrinter2, strConString, StationName, False)
        If strPrinterName.ToLower = "[none]" Then Exit Sub

        strRefName = ""
        ' Floor of 17 columns, so that the later "iCol - label length" widths stay positive; for
        ' example 17 - "The Sum of: ".Length (12) leaves 5.
        If iCol < 17 Then iCol = 17

        ' Full-width dash separator, reused for most rule lines; the receipt block shortens it and
        ' it is rebuilt before the footer.
        strTotoALine = New String("-", iCol)
        Try

            ' Recursive CTEs collect each group under GroupMaster 23 and 8, including the root,
            ' into the global temp tables ##Temp and ##Temp2. Both checks drop any earlier copy
            ' first, so SELECT INTO can create them again on each print.
            strQuery = "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'##Temp') AND type in (N'U')) DROP TABLE ##Temp; IF  EXISTS (SELECT * FROM tempdb..sysObjects WHERE Name = N'##Temp') DROP TABLE Tempdb..##Temp; " & _
                  "WITH Hier (MainID, ParentID) AS (SELECT DISTINCT GroupID, ParentGroupID FROM GroupMaster WHERE GroupID = 23 UNION ALL SELECT GroupID, ParentGroupID FROM GroupMaster AS G JOIN Hier AS H ON H.MainID = ParentGroupID WHERE GroupID <> 23) SELECT * INTO ##Temp FROM Hier ; " & _
                  "IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'##Temp2') AND type in (N'U')) DROP TABLE ##Temp2; IF  EXISTS (SELECT * FROM tempdb..sysObjects WHERE Name = N'##Temp2') DROP TABLE Tempdb..##Temp2; " & _
                  "WITH Hier (MainID, ParentID) AS (SELECT DISTINCT GroupID, ParentGroupID FROM GroupMaster WHERE GroupID = 8 UNION ALL SELECT GroupID, ParentGroupID FROM GroupMaster AS G JOIN Hier AS H ON H.MainID = ParentGroupID WHERE GroupID <> 8) SELECT * INTO ##Temp2 FROM Hier; "

            ' Returns one row per TransactionChild line, repeated once for each RefMaster row
            ' matched on serial and account. Lines without references get empty names and 0
            ' amounts through ISNULL. CONVERT(Char, VchNumber) pads to char(30), which is why
            ' VchID is trimmed before printing. Balance is debits minus credits for the account
            ' over all transactions dated up to the voucher date, but only for accounts whose
            ' group is in ##Temp or ##Temp2; all other accounts get 0.
            strQuery = strQuery & "" & _
                  "SELECT SM10.StationName AS VchStationName, M.VoucherDate, (CASE WHEN VchIdPrefix <> '' THEN VchIdPrefix + '/' ELSE '' END) + (CASE WHEN DataLength(VchIDYMD) > 2 THEN VchIDYMD + '/' ELSE '' END) +  CONVERT(Char, VchNumber) AS VchID, M.VchIDPrefix, M.VchIDYMD, M.VchNumber, VM.VoucherName, VM.VoucherTypeID, M.Narration, " & _
                  " CL.LocationName AS CreateLocation, ML.LocationName AS ModifyLocation, L.LocationName AS ForLocation, " & _
                  "CL.CompanyName, CM.Symbol AS Currency_Symbol, CM.FormalName AS Currency_Name, " & _
                  "CL.StreetNumber AS Comp_Street_No, Street.StreetName AS Comp_Street, Locality.LocalityName As Comp_Locality, " & _
                  "Cl.Address1 AS Comp_Add1, Cl.Address2 AS Comp_Add2, Cl.Address3 AS Comp_Add3, " & _
                  "(CASE WHEN City.CityName <> '[NONE]' THEN City.CityName ELSE '' END) AS Comp_City, " & _
                  "(CASE WHEN State.StateName <> '[NONE]' THEN State.StateName ELSE '' END) AS Comp_State, " & _
                  "(CASE WHEN Coun.CountryName <> '[NONE]' THEN Coun.CountryName ELSE '' END) AS Comp_Country, " & _
                  "CL.Pincode AS Comp_Pincode, CL.Phone AS Comp_Phone, CL.EMail AS Comp_EMail, CL.Website AS Comp_Website, " & _
                  "CL.PanNo AS Comp_PANNo, CL.CSTNo AS Comp_CSTNo, CL.VATNo AS Comp_VATNo, CL.ServiceTaxNo AS Comp_ServiceTaxNo, " & _
                  "ToBy.FormatType AS ToBy, AM.AccountName AS Account, AM.GroupID AS GroupID, (CASE WHEN CC.CostCenterName <> '[NONE]' THEN CC.CostCenterName ELSE '' END) AS CostCenter, " & _
                  "C.DebitAmount AS DrAmt, C.AssessableValue, C.CreditAmount AS CrAmt, " & _
                  "ISNULL(RToBy.FormatType, '') AS Ref_ToBy, ISNULL(RefType.FormatType, '') AS Ref_Type, " & _
                  "ISNULL(R.RefName, '') AS Ref_Name, ISNULL(R.RefDate, '') AS Ref_Date, " & _
                  "Convert(Decimal(19,2), ISNULL(R.DebitAmount, 0)) AS Ref_DrAmt, Convert(Decimal(19,2), ISNULL(R.CreditAmount, 0)) AS Ref_CrAmt, " & _
                  "U.PrintName AS UserPrintName, (CASE WHEN GroupID IN (SELECT MainID FROM ##Temp UNION ALL SELECT MainID FROM ##Temp2) THEN (SELECT SUM(TC.DebitAmount - TC.CreditAmount) FROM TransactionMaster AS TM INNER JOIN TransactionChild AS TC ON TM.SerialNumber = TC.SerialNumber WHERE TC.AccountID = AM.AccountID AND TM.VoucherDate <= M.VoucherDate) ELSE 0 END) AS Balance " & _
                  "FROM (((((TransactionMaster AS M INNER JOIN ((((((LocationMaster AS CL INNER JOIN CityMaster AS City ON City.CityID = CL.CityID) INNER JOIN StateMaster AS State ON State.StateID = City.StateID) INNER JOIN CountryMaster AS Coun ON Coun.CountryID = State.CountryID) INNER JOIN StreetMaster AS Street ON CL.StreetID = Street.StreetID) INNER JOIN LocalityMaster As Locality ON Locality.LocalityID = CL.LocalityID) INNER JOIN CurrencyMaster AS CM ON CM.CurrencyID = CL.CurrencyID) ON CL.LocationID = M.CreateLocationID) INNER JOIN LocationMaster AS ML ON ML.LocationID = M.CreateLocationID) INNER JOIN LocationMaster AS L ON L.LocationID = M.CreateLocationID) INNER JOIN VoucherMaster AS VM ON VM.VoucherID = M.VoucherID) LEFT JOIN UserMaster AS U ON M.UserID=U.UserID) INNER JOIN (" & _
                  "(((TransactionChild AS C LEFT JOIN ((RefMaster AS R INNER JOIN FormatMaster AS RToBY ON R.ToBy = RToBy.FormatID) INNER JOIN FormatMaster AS RefType ON R.RefType = RefType.FormatID) ON C.SerialNumber = R.SerialNumber AND C.AccountID = R.AccountID) INNER JOIN AccountMaster AS AM ON C.AccountID = AM.AccountID) INNER JOIN CostCenterMaster AS CC ON C.CostCenterID = CC.CostCenterID) INNER JOIN FormatMaster AS ToBY ON C.ToBy = ToBy.FormatID) ON M.SerialNumber = C.SerialNumber INNER JOIN StationMaster AS SM10 ON SM10.StationID = M.StationID WHERE M.SerialNumber = " & dblSerial
            dsVoucher = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)


            ' Company name and address block, centred, taken from the first result row's location
            ' columns.
            strDesc = strDesc & AddCompanyANDAddress(dsVoucher, "CompanyName", "", True, Printing.Command.Center, 0)
            ' Title word for the heading; a type ID not listed leaves strRefName empty, so the
            ' heading reads just " Voucher".
            Select Case iVoucherTypeID
                Case 5
                    strRefName = "Receipt"
                Case 6
                    strRefName = "Payment"
                Case 4
                    strRefName = "Journal"
                Case 2
                    strRefName = "Debit Note"
                Case 3
                    strRefName = "Credit Note"
                Case 1
                    strRefName = "Contra"
                Case 17
                    strRefName = "Opening"
            End Select

            ' iNoOfLinesBeforePrint blank lines before the title; zero or a negative count adds
            ' none.
            For iBegin = 0 To iNoOfLinesBeforePrint - 1
                strDesc = strDesc & vbCrLf
            Next

            ' iBegin was the blank-line counter; resetting it to 0 makes it the row index for the
            ' main loop.
            iBegin = 0
            strDesc = strDesc & vbCrLf & AssignCmd(Printing.Command.Center, False, False) & AssignCmd(Printing.Command.Bold, False, True) & strRefName & " Voucher" & vbCrLf
            strDesc = strDesc & AssignCmd(Printing.Command.Normal, False, False) & AssignCmd(Printing.Command.Left, True, False) & strTotoALine & vbCrLf

            ' Header width fractions depend on which printer UpdatePrinterVariables selected;
            ' assigning a Double to an Integer rounds to the nearest whole number.
            If Not bIsPrinter2 Then
                iProductNameWidth = 0.275 * iCol
                iSrlNumberWidth = 0.2 * iCol
            Else
                iProductNameWidth = 0.25 * iCol
                iSrlNumberWidth = 0.2 * iCol
            End If

            iProductNameWidth = IIf(Not bIsPrinter2, 0.275, 0.25) * iCol
            iSrlNumberWidth = IIf(Not bIsPrinter2, 0.2, 0.2) * iCol

            ' These three widths only lay out the Memo/time/date header line. For example, iCol 48
            ' on the first printer gives a name width of 13 (0.275*48 = 13.2) and a serial width
            ' of 10 (0.2*48 = 9.6), so the price width is 48 - (13 + 10 + 10) = 15.
            iPriceWidth = iCol - (iProductNameWidth + iSrlNumberWidth + 10)  'The last number is a rough estimation of the amount column.
            ' Reading Rows(0) throws when the query returns no rows, and the Catch below turns
            ' that into a message with nothing printed.
            strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & "Memo # " & PadCharacter(Trim(CStr(dsVoucher.Tables(0).Rows(0)("VchID"))), iPriceWidth, " ", mdlStandard.FillDirection.FillAtRight, mdlStandard.FillDirection.FillAtRight) & " "
            ' Time part of VoucherDate, after CultureDate has converted the string, padded to the
            ' serial-number width.
            strDesc = strDesc & PadCharacter(Trim(CultureDate(CStr(dsVoucher.Tables(0).Rows(0)("VoucherDate"))).ToString(MainTimeDisplayFormat)), iSrlNumberWidth, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & Space(2)
            ' Date part of VoucherDate, formatted with MainDateDisplayFormat and padded to the
            ' product-name width.
            strDesc = strDesc & PadCharacter(Trim(Format(dsVoucher.Tables(0).Rows(0)("VoucherDate"), MainDateDisplayFormat)), iProductNameWidth, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & vbCrLf

            ' The station line appears only when the PrintStation option is exactly 1; an empty or
            ' non-numeric option gives 0 through Val, so nothing is printed.
            If CInt(Val(GetOptionData(strOption, mdlStandard.OptionID.PrintStation, False))) = 1 Then
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & "Station# " & CStr(dsVoucher.Tables(0).Rows(0)("VchStationName")) & vbCrLf
            End If

            ' VoucherCaption supplies the column heading for the current device type and printer.
            strDesc = strDesc & strTotoALine & vbCrLf & VoucherCaption(iDeviceType, bIsPrinter2) & vbCrLf
            strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & strTotoALine & vbCrLf

            ' Main loop: prints one numbered line per run of consecutive rows with the same
            ' Account, so the repeated rows that reference joins create don't produce extra lines.
            While iBegin <= dsVoucher.Tables(0).Rows.Count - 1

                strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                iSrlNumber = iSrlNumber + 1
                ' Detail lines use the class-level column widths (iSrlNumberColumn,
                ' iProductNameColumn, iPriceColumn, iAmountColumn), not the header widths worked
                ' out above.
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & "" & PadCharacter(iSrlNumber, iSrlNumberColumn, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & " "
                ' "ToBy Account" is cut to iProductNameColumn and padded on the right; a zero
                ' debit prints as blanks, so each line shows only its Dr or its Cr side.
                strDesc = strDesc & PadCharacter(Left(CStr(dsVoucher.Tables(0).Rows(iBegin)("toby") & " " & dsVoucher.Tables(0).Rows(iBegin)("account")), iProductNameColumn), iProductNameColumn, " ", mdlStandard.FillDirection.FillAtRight, mdlStandard.FillDirection.FillAtRight) & " " & PadCharacter(IIf(dsVoucher.Tables(0).Rows(iBegin)("dramt") <> 0, Format(dsVoucher.Tables(0).Rows(iBegin)("dramt"), HashTable4Print(Key.FormatAmount)), ""), iPriceColumn, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & " "
                strDesc = strDesc & PadCharacter(IIf(dsVoucher.Tables(0).Rows(iBegin)("cramt") <> 0, Format(dsVoucher.Tables(0).Rows(iBegin)("cramt"), HashTable4Print(Key.FormatAmount)), ""), iAmountColumn, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & " " & vbCrLf

                ' The option is read again for every group; an empty value counts as 1, so
                ' balances print by default and only an explicit other value turns them off.
                Dim strShowOpBal As String = mdlStandard.GetOptionData(strOption, mdlStandard.OptionID.PrintLedgerBalance, False), iShowOPBal As Integer
                iShowOPBal = IIf(strShowOpBal = "", 1, Val(strShowOpBal))
                ' Balance is non-zero only for accounts in the two group hierarchies. The sign
                ' picks the suffix: -250 prints as "(Bal: 250 Cr)", with 250 in the FormatAmount
                ' format.
                If dsVoucher.Tables(0).Rows(iBegin)("Balance") <> 0 AndAlso iShowOPBal = 1 Then
                    strDesc = strDesc & "   (Bal: " & Format(Math.Abs(dsVoucher.Tables(0).Rows(iBegin)("Balance")), HashTable4Print(Printing.Key.FormatAmount))
                    If dsVoucher.Tables(0).Rows(iBegin)("Balance") > 0 Then
                        strDesc = strDesc & " Dr"
                    Else
                        strDesc = strDesc & " Cr"
                    End If
                    strDesc = strDesc & ")" & vbCrLf
                End If

                ' Totals are added once per account group, so a child line repeated across several
                ' reference rows is counted only once.
                dblDrTotal = dblDrTotal + Val(dsVoucher.Tables(0).Rows(iBegin)("DrAmt"))
                dblCrTotal = dblCrTotal + Val(dsVoucher.Tables(0).Rows(iBegin)("CrAmt"))
                ' Moves iBegin past every remaining row of the current account, which makes the
                ' outer loop continue at the next account name.
                While iBegin <= dsVoucher.Tables(0).Rows.Count - 1 AndAlso strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                    ' Rows with both reference amounts zero are lines without references (the
                    ' ISNULL defaults); they are skipped without building any text.
                    If (Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")) = 0 And Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0) Then
                        iBegin = iBegin + 1
                        If iBegin <= dsVoucher.Tables(0).Rows.Count - 1 Then
                            Continue While
                        Else
                            Exit While
                        End If
                    End If

                    ' Reference text is "Type Name amount" plus Dr when Ref_DrAmt is non-zero,
                    ' otherwise the credit amount plus Cr. For example, Ref_DrAmt 0 and Ref_CrAmt
                    ' 500 give "… 500Cr".
                    strRefName = dsVoucher.Tables(0).Rows(iBegin)("Ref_Type").ToString & " " & dsVoucher.Tables(0).Rows(iBegin)("Ref_Name").ToString & " " & _
                     IIf(Not Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0, Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")), HashTable4Print(Key.FormatAmount)) & "Dr", Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")), HashTable4Print(Key.FormatAmount)) & "Cr").ToString
                    ' strRefName is cleared after each reference, so it is empty again before the
                    ' next row.
                    strRefName = ""
                    iBegin = iBegin + 1
                    If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then
                        Exit While
                    End If
                End While

                ' Leaves the outer loop once the inner loop has used up every row; otherwise the
                ' next line is the first row of a new account.
                If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then Exit While
                strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString()
            End While

            strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & strTotoALine & vbCrLf
            ' Totals are indented by the serial and name columns plus their two separating spaces,
            ' so they line up under the Dr and Cr columns.
            strDesc = strDesc & Space(iSrlNumberColumn + 1 + iProductNameColumn + 1) & PadCharacter(Format(dblDrTotal, HashTable4Print(Key.FormatAmount)), iPriceColumn, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & " " & PadCharacter(Format(dblCrTotal, HashTable4Print(Key.FormatAmount)), iAmountColumn, " ", mdlStandard.FillDirection.FillAtLeft, mdlStandard.FillDirection.FillAtRight) & vbCrLf & strTotoALine & vbCrLf

            ' Receipt block (type 5): payer, reference list, amount in figures and words, mode of
            ' payment and a remarks line.
            If iVoucherTypeID = 5 Then
                ' Takes the payer from the first credited row. Exit For leaves iBegin at that row;
                ' if no row is credited, iBegin ends at Rows.Count, so the reference loop below
                ' prints nothing.
                For iBegin = 0 To dsVoucher.Tables(0).Rows.Count - 1
                    If Val(dsVoucher.Tables(0).Rows(iBegin)("CrAmt")) <> 0 Then
                        strDesc = strDesc & "Recd with thanks from: " & dsVoucher.Tables(0).Rows(iBegin)("Account").ToString & vbCrLf
                        Exit For
                    End If
                Next

                ' Same grouping walk as the main loop, starting at the payer's row, but here each
                ' reference is printed on its own line.
                While iBegin <= dsVoucher.Tables(0).Rows.Count - 1

                    strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                    While iBegin <= dsVoucher.Tables(0).Rows.Count - 1 AndAlso strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                        If (Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")) = 0 And Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0) Then
                            iBegin = iBegin + 1
                            If iBegin <= dsVoucher.Tables(0).Rows.Count - 1 Then
                                Continue While
                            Else
                                Exit While
                            End If
                        End If

                        strRefName = dsVoucher.Tables(0).Rows(iBegin)("Ref_Type").ToString & " " & dsVoucher.Tables(0).Rows(iBegin)("Ref_Name").ToString & " " & _
                         IIf(Not Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0, Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")), HashTable4Print(Key.FormatAmount)) & "Dr", Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")), HashTable4Print(Key.FormatAmount)) & "Cr").ToString

                        ' Each reference line is indented past the serial column, cut to iCol and
                        ' padded to the product-name width.
                        strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & Space(iSrlNumberColumn + 1) & PadCharacter(Left(strRefName, iCol), iProductNameColumn, " ", mdlStandard.FillDirection.FillAtRight, mdlStandard.FillDirection.FillAtRight) & vbCrLf
                        strRefName = ""

                        iBegin = iBegin + 1
                        If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then
                            Exit While
                        End If
                    End While

                    If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then Exit While
                    strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString()
                End While

                ' For receipts, the sum shown is the credit total.
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & "The Sum of: " & AssignCmd(Printing.Command.Bold, False, True) & Format(dblCrTotal, HashTable4Print(Key.FormatAmount)) & vbCrLf & AssignCmd(Printing.Command.Normal, False, False)
                ' AmtInWord converts the credit total to words for the location
                ' CInt(CurrentLocation), and BreakString wraps the text at iCol columns. A
                ' non-numeric CurrentLocation throws and ends in the Catch.
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & BreakString(AmtInWord(CDec(dblCrTotal), strConString, CInt(CurrentLocation)), iCol, 0, " ", vbCrLf, "", "") & vbCrLf
                strTotoALine = New String("-", iCol - "The Sum of: ".Length)

                ' Prints one "By:" line for every credited row: GroupID 3 prints Cash, any other
                ' group prints Cheque/DD.
                For iBegin = 0 To dsVoucher.Tables(0).Rows.Count - 1
                    If Val(dsVoucher.Tables(0).Rows(iBegin)("CrAmt")) <> 0 Then
                        If Val(dsVoucher.Tables(0).Rows(iBegin)("GroupID")) = 3 Then
                            strDesc = strDesc & "By:  Cash" & vbCrLf
                        Else
                            strDesc = strDesc & "By:  Cheque/DD" & vbCrLf
                        End If
                    End If
                Next

                ' Remarks label followed by a dash line that fills the rest of the row (iCol minus
                ' the 9 characters of "Remarks: ").
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & "Remarks: " & vbCrLf
                strTotoALine = New String("-", iCol - "Remarks: ".Length)
                strDesc = strDesc & AssignCmd(Printing.Command.None, True, False) & Space("Remarks: ".Length) & strTotoALine & vbCrLf
            ElseIf iVoucherTypeID = 6 Then
                strDesc = strDesc & "To" & vbCrLf
                ' The first credited account is printed in bold as the addressee; the Normal
                ' command in the next statement ends the bold.
                For iBegin = 0 To dsVoucher.Tables(0).Rows.Count - 1
                    If Val(dsVoucher.Tables(0).Rows(iBegin)("CrAmt")) <> 0 Then
                        strDesc = strDesc & Space("To".Length + 1) & AssignCmd(Printing.Command.Bold, False, True) & dsVoucher.Tables(0).Rows(iBegin)("Account").ToString & vbCrLf
                        Exit For
                    End If
                Next

                ' Unlike the receipt block, the reference walk restarts from row 0, so references
                ' from every account are listed.
                iBegin = 0
                strDesc = strDesc & AssignCmd(Printing.Command.Normal, True, False) & "Dear Sir/Madam" & vbCrLf
                ' The letter sentence uses the first row's Narration, wrapped to iCol.
                strDesc = strDesc & BreakString("We are enclosing herewith as per (" & dsVoucher.Tables(0).Rows(0)("Narration").ToString & ") towards your Invoice No.", iCol, 0, " ", vbCrLf, "", "") & vbCrLf
                While iBegin <= dsVoucher.Tables(0).Rows.Count - 1

                    strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                    While iBegin <= dsVoucher.Tables(0).Rows.Count - 1 AndAlso strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString

                        If (Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")) = 0 And Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0) Then
                            iBegin = iBegin + 1
                            If iBegin <= dsVoucher.Tables(0).Rows.Count - 1 Then
                                Continue While
                            Else
                                Exit While
                            End If
                        End If

                        strRefName = dsVoucher.Tables(0).Rows(iBegin)("Ref_Type").ToString & " " & dsVoucher.Tables(0).Rows(iBegin)("Ref_Name").ToString & " " & _
                         IIf(Not Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")) = 0, Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_DrAmt")), HashTable4Print(Key.FormatAmount)) & "Dr", Format(Val(dsVoucher.Tables(0).Rows(iBegin)("Ref_CrAmt")), HashTable4Print(Key.FormatAmount)) & "Cr").ToString

                        strDesc = strDesc & Space(iSrlNumberColumn + 1) & PadCharacter(Left(strRefName, iCol), iProductNameColumn, " ", mdlStandard.FillDirection.FillAtRight, mdlStandard.FillDirection.FillAtRight) & vbCrLf
                        strRefName = ""

                        iBegin = iBegin + 1
                        If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then
                            Exit While
                        End If
                    End While

                    If iBegin > dsVoucher.Tables(0).Rows.Count - 1 Then Exit While
                    strCustomerName = dsVoucher.Tables(0).Rows(iBegin)("Account").ToString()
                End While

                ' Closing lines of the letter; the company name comes from the first row.
                strDesc = strDesc & vbCrLf & "Kindly acknowledge the receipt of the same." & vbCrLf & vbCrLf
                strDesc = strDesc & "Thanking you" & vbCrLf & AssignCmd(Printing.Command.Bold, False, True) & dsVoucher.Tables(0).Rows(0)("CompanyName").ToString & vbCrLf & AssignCmd(Printing.Command.Normal, False, False)
            End If

            ' Narration is wrapped to iCol minus the 11 characters of "Narration: ", so the first
            ' line fits next to the label.
            strDesc = strDesc & vbCrLf & AssignCmd(Printing.Command.None, True, False) & "Narration: " & BreakString(dsVoucher.Tables(0).Rows(0)("Narration").ToString, iCol - "Narration: ".Length, 0, " ", vbCrLf, "", "") & vbCrLf
            ' The line is restored to full width because the receipt block shortened strTotoALine.
            strTotoALine = New String("-", iCol)
            ' UserMaster is left-joined, so a voucher without a matching user has a DBNull print
            ' name, which ToString prints as an empty string.
            strDesc = strDesc & strTotoALine & vbCrLf & "Prepared by: " & dsVoucher.Tables(0).Rows(0)("UserPrintName").ToString() & vbCrLf

            ' iNoOfLinesAfterPrint blank lines feed the paper past the tear or cut position.
            For iBegin = 0 To iNoOfLinesAfterPrint - 1
                strDesc = strDesc & vbCrLf
            Next

            ' The cut command is added only when cutting is enabled and the output device is the
            ' printer.
            If bCutPaper AndAlso iDeviceType = DeviceType.Print Then
                strDesc = strDesc & AssignCmd(Printing.Command.Cut, False, False)
            End If
            ' Short code per voucher type; an unlisted type leaves strRefName empty.
            Select Case iVoucherTypeID
                Case 5
                    strRefName = "RV"
                Case 6
                    strRefName = "PV"
                Case 4
                    strRefName = "JV"
                Case 2
                    strRefName = "DNV"
                Case 3
                    strRefName = "CNV"
                Case 1
                    strRefName = "CV"
                Case 17
                    strRefName = "OV"
            End Select

            ' Only receipts pass the code chosen above; every other type passes "PV" to
            ' MakePrintingFile.
            If iVoucherTypeID = 5 Then
                MakePrintingFile(strPrintFileName, strDesc, strTempPrinterName, dblSerial, strRefName, 0, "", "", Nothing, iReturnType, strReturnString)
            Else
                MakePrintingFile(strPrintFileName, strDesc, strTempPrinterName, dblSerial, "PV", 0, "", "", Nothing, iReturnType, strReturnString)
            End If

        Catch ex As Exception
            ' Any failure in the query, row access or formatting shows one message with the
            ' exception text; the exception is not rethrown and nothing is printed.
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
        End Try
    End Sub

End Class
