' Builds the plain-text receipt for one prepaid-card transaction and sends it to the print-file
' routine. It loads the printer settings and then reads the transaction row, joined with its
' format, payment mode, location, user and customer. A second query gets the card's first voucher
' date and its expiry date. The text is built up in the shared strTemp field in a fixed order:
' leading blank lines, header, memo/date/user/card lines, a body chosen by transaction type,
' amount in words, footers, trailing lines and optional cut or drawer commands. Every column width
' is derived from iCol, and errors raised from the second query onward are shown in a message box.
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports System

Partial Public Class Printing
#Region "Sales Method"
    ''' <summary>
    ''' dblSerial picks the PrepaidTransaction row by SerialNumber and is later passed to
    ''' MakePrintingFile as an Integer. iReturnType and strReturnString are not used here and are
    ''' passed straight through to MakePrintingFile.
    ''' </summary>
    Public Sub PrintPrepaidTransaction(ByVal dblSerial As Double, _
                                       ByVal dblDeposit As Double, _
                                       ByVal strConString As String, _
                                       ByVal StationName As String, _
                                       ByVal WindowsPrintOption As String, _
                                       ByVal VoucherOption As String, _
                                       ByVal MainDateDisplayFormat As String, _
                                       ByVal MLCurrentLocation As Integer, _
                                       Optional ByVal iReturnType As Integer = 0, _
                                       Optional ByRef strReturnString As String = "")
        Dim i As Integer
        Dim ShortLineString As String
        Dim k As Integer, j As Integer
        Dim iPrintHeaderOption As Integer
        Dim iPrintMemoDateOption As Integer
        Dim iTimeColumn As Integer
        Dim ds As DataSet = Nothing
        Dim dsStatement As DataSet = Nothing
        Dim strPrinter As String = ""
        Dim Header1 As String = ""
        Dim Header2 As String = ""
        Dim Footer1 As String = ""
        Dim Footer2 As String = ""
        Dim data1 As String
        Dim strHeader2() As String
        ' bTrackMemo starts False before the printer variables are loaded. When it is True, the
        ' memo, date, time and amount columns below are made narrower.
        Dim strMemo As String = "", bTrackMemo As Boolean
        bTrackMemo = False
        'Get Printer Address
        UpdateHashTable()
        ' UpdateHashTable runs first, and the printer settings are loaded only after it. The
        ' printer name in strPrinter is tested right after this call.
        UpdatePrinterVariables(strMemo, strPrinter, bTrackMemo, strConString, StationName, False)
        ' A printer name of "[none]", in any letter case, ends the method before any query runs,
        ' so nothing is printed or logged.
        If strPrinter.ToLower() = "[none]" Then Exit Sub
        ' Only the value 653 opens the drawer here, before the receipt is built. The value 654 is
        ' handled at the end instead, by appending a drawer command to the output.
        If iOpenDrawer = 653 Then OpenCashDrawer(strConString, StationName, True)
        ' Widths below 17 are raised to 17 so every derived column stays positive. At 17 without
        ' memo tracking, time = CInt(4.675) = 5, date = CInt(5.1) = 5, and the memo column = 17 -
        ' 12 = 5.
        If iCol < 17 Then iCol = 17
        ' strTemp is a shared field, so it must be cleared here or text from the previous receipt
        ' would be printed again.
        strTemp = ""

        ' The header and footer texts are read once, before any query. An empty footer is skipped
        ' later, but an empty header is still printed when the configured-header option is set.
        Header1 = GetOptionData(WindowsPrintOption, OptionID.Header1, False)
        Header2 = GetOptionData(WindowsPrintOption, OptionID.Header2, False)
        Footer1 = GetOptionData(WindowsPrintOption, OptionID.Footer1, False)
        Footer2 = GetOptionData(WindowsPrintOption, OptionID.Footer2, False)

        'Retreive Sales Transaction
        strQuery = "SELECT PT.VoucherDate, PT.CardSerial, PT.CustomerID, PT.Amount AS RechargeAmt, " & _
                   "PT.VchIDPrefix+(CASE WHEN PT.VchIDPrefix<>'' THEN '/' ELSE '' END)+PT.VchIDYMD+(CASE WHEN PT.VchIDYMD<>'' THEN '/' ELSE '' END)+CONVERT( NVARCHAR,PT.VchNumber) AS VchNumber, " & _
                   "CM.[CardID] AS Cu_CardID, CM.Deposit, " & _
                   "PT.TransactionType, FM.FormatType, MOP.MOPName, " & _
                   "(Case When PT.ExchangeRate<>0 Then PT.Amount/PT.ExchangeRate Else 0 End) As ExchangeAmount, PT.ExchangeRate, " & _
                   "L.CompanyName, " & _
                   "L.Address1 AS Comp_Add1, L.Address2 AS Comp_Add2, L.Address3 AS Comp_Add3, " & _
                   "(CASE WHEN L.CityName<>'[NONE]' THEN L.CityName ELSE '' END) AS Comp_City, " & _
                   "(CASE WHEN L.StateName<>'[NONE]' THEN L.StateName ELSE '' END) AS Comp_State, " & _
                   "(CASE WHEN L.CountryName<>'[NONE]' THEN L.[CountryName] ELSE '' END) AS Comp_Country, " & _
                   "L.Pincode AS Comp_Pincode, L.Phone AS Comp_Phone, L.VatNo AS Comp_VatNo, " & _
                   "L.CSTNo AS Comp_CSTNo, L.ServiceTaxNo AS Comp_ServiceTaxNo, L.CurrencySymbol, " & _
                   "CM.Limit-(CM.Spent+CM.Deposit) AS Available_Balance, UM.UserName, " & _
                   "SI.FormatType AS Salutation, (CASE WHEN CM.FirstName = CM.CardID THEN '' ELSE CM.CustomerName END) AS CustomerName " & _
                   "FROM ((((PrepaidTransaction AS PT INNER JOIN FormatMaster AS FM ON PT.TransactionType=FM.[FormatID]) " & _
                   "INNER JOIN [ModeOfPayment] AS MOP ON PT.MOPID=MOP.MOPID) " & _
                   "INNER JOIN LocationDetail AS L ON PT.LocationID=L.LocationID) " & _
                   "INNER JOIN [UserMaster] AS UM ON PT.UserID=UM.UserID) " & _
                   "INNER JOIN CustomerMaster AS CM ON PT.CustomerID=CM.CustomerID " & _
                   "INNER JOIN FormatMaster AS SI ON CM.SalutationID = SI.FormatID " & _
                   "WHERE PT.SerialNumber=" & CStr(dblSerial)
        ' The query joins the transaction to five lookup tables with inner joins, so a missing
        ' lookup row yields no data. The voucher number puts "/" after the prefix and after the
        ' date part only when each is non-empty; for example, prefix A, empty date part and number
        ' 12 give "A/12". ExchangeAmount is 0 when the rate is 0. Available_Balance = Limit -
        ' (Spent + Deposit). Location names of '[NONE]' become empty strings.
        ds = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

        Try
            ' Every read below uses Rows(0). If no transaction matched, the first Rows(0) access
            ' throws, the Catch shows the message, and nothing is printed.
            With ds.Tables(0)
                ' The expiry date is the card's earliest voucher date for this card serial and
                ' customer, plus (validity - 1) days, so the first day is counted. With a validity
                ' of 30 and a first voucher on day 1, the card is valid through day 30. Single
                ' quotes in the customer ID are doubled so they survive inside the SQL literal.
                strQuery = "Select Min(VoucherDate) As VoucherDate, DateAdd(Day," & CStr(CInt(Val(GetOptionData(VoucherOption, OptionID.PrepaidCardValidity, False))) - 1) & ",Min(VoucherDate)) As ExpiryDate " & _
                            "From PrepaidTransaction " & _
                            "Where CardSerial=" & CStr(CInt(ds.Tables(0).Rows(0)("CardSerial"))) & " AND CustomerID='" & Replace(CStr(ds.Tables(0).Rows(0)("CustomerID")), "'", "''") & "'"
                dsStatement = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

                'Print Header 1
                iPrintHeaderOption = CInt(Val(GetOptionData(WindowsPrintOption, OptionID.PrintHeaderOption, False)))
                ' Adds the configured number of blank lines before the receipt. A count of zero or
                ' less adds none.
                For i = 0 To (iNoOfLinesBeforePrint - 1)
                    strTemp = strTemp & vbCrLf
                Next

                i = 0
                ' The configured Header1/Header2 text is printed only when the option equals the
                ' character code of "z". Any other value prints the company name and address taken
                ' from the transaction query instead.
                If iPrintHeaderOption = Asc("z") Then
                    Header1 = ConvertToPrinterCode(Header1)
                    Header2 = ConvertToPrinterCode(Header2)
                    ' Each "*"-separated piece of Header2 becomes its own centered line, wrapped
                    ' at iCol characters.
                    strHeader2 = Header2.Split("*"c)
                    If iDeviceType = PrinterType.WINDOWS Then
                        strTemp = strTemp & AssignCmd(Command.Bold, False, False) & AssignCmd(Command.Center, False, False) & RTrim(Header1) & vbCrLf
                        For Each data1 In strHeader2
                            strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Center, True, False) & RTrim(BreakString(data1, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                        Next data1
                        strTemp = strTemp & vbCrLf
                    Else
                        ' Devices that are not Windows printers get literal escape sequences
                        ' written inline instead of the AssignCmd commands used in the Windows
                        ' branch.
                        strTemp = strTemp & "" & Chr(27) & "|bC" & Chr(27) & "|cA" & RTrim(Header1) & vbCrLf
                        For Each data1 In strHeader2
                            strTemp = strTemp & "" & Chr(27) & "|N" & Chr(27) & "|cA" & RTrim(BreakString(data1, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                        Next data1
                        strTemp = strTemp & vbCrLf
                    End If
                Else
                    'Print Company Name and Address
                    strTemp = strTemp & AddCompanyANDAddress(ds, "CompanyName", "", True, Command.Center, 0)
                End If
                strTemp = strTemp & vbCrLf
                ' The transaction's format title is printed, centered and bold, only when it is
                ' non-empty. The next line always switches back to normal, left-aligned text.
                If CStr(.Rows(0)("FormatType")) <> "" Then strTemp = strTemp & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & CStr(.Rows(0)("FormatType")) & vbCrLf
                strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & vbCrLf

                If bTrackMemo Then
                    ' The memo, time and date columns plus two separating spaces add up to exactly
                    ' iCol. For iCol = 40 with tracking: time = 8, date = CInt(8.72) = 9, memo =
                    ' 40 - 19 = 21.
                    iTimeColumn = CInt(0.2 * iCol)
                    j = CInt(0.218 * iCol)
                Else
                    ' For iCol = 40 without tracking: time = CInt(11) = 11, date = 12, memo = 40 -
                    ' 25 = 15.
                    iTimeColumn = CInt(0.275 * iCol)
                    j = CInt(0.3 * iCol)
                End If

                k = iCol - (iTimeColumn + j + 2)
                strTemp = strTemp & AssignCmd(Command.None, True, False) & PadCharacter("Memo# " & CStr(.Rows(0)("VchNumber")), k, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                iPrintMemoDateOption = CInt(Val(GetOptionData(WindowsPrintOption, OptionID.PrintMemoTime, False)))
                ' The time is printed when the option equals the code of "9" or equals 1.
                ' Otherwise the column is filled with blanks so the date stays right-aligned in
                ' the same position.
                If iPrintMemoDateOption = Asc("9") Or iPrintMemoDateOption = 1 Then
                    strTemp = strTemp & PadCharacter(Format(CultureDate(.Rows(0)("VoucherDate")), HashTable4Print.Item(Key.FormatTime)), iTimeColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                Else
                    strTemp = strTemp & PadCharacter("", iTimeColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                End If
                strTemp = strTemp & " " & PadCharacter(Format(CultureDate(.Rows(0)("VoucherDate")), HashTable4Print.Item(Key.FormatDate)), j, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                strTemp = strTemp & PadCharacter("User: " & CStr(.Rows(0)("UserName")), k, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                ' The card field is iTimeColumn + j + 1 wide, so user + space + card fills the
                ' same iCol width as the memo line above it. The card serial is shown in
                ' parentheses after the card ID.
                strTemp = strTemp & PadCharacter("Card: " & CStr(.Rows(0)("Cu_CardID")) & "(" & CStr(.Rows(0)("CardSerial")) & ")", iTimeColumn + j + 1, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                ' The query returns CustomerName as blank when the customer's first name equals
                ' the card ID, and in that case no name line is printed.
                If .Rows(0)("CustomerName") <> "" Then strTemp = strTemp & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & CStr(.Rows(0)("Salutation")) & " " & CStr(.Rows(0)("CustomerName")) & vbCrLf & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
                ' The separator is a row of dashes exactly iCol wide and is reused for every rule
                ' line below.
                ShortLineString = New String("-"c, iCol)
                strTemp = strTemp & AssignCmd(Command.None, True, False) & ShortLineString & vbCrLf
                If bTrackMemo Then
                    ' The amount column plus a space plus the label column fill iCol. For iCol =
                    ' 40 without tracking, amount = 10 and label = 29.
                    iAmountColumn = CInt(0.18 * iCol)
                Else
                    iAmountColumn = CInt(0.25 * iCol)
                End If
                iProductNameColumn = iCol - (iAmountColumn + 1)

                ' The body is chosen by the stored transaction type. A type other than the three
                ' handled cases prints no body but still gets the amount in words and the footers.
                Select Case CInt(.Rows(0)("TransactionType"))
                    Case 264
                        ' Mode/Amount table for this case, followed by Total, Security Deposit and
                        ' Amount Activated.
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Mode", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & AssignCmd(Command.Normal, True, False) & ShortLineString & vbCrLf
                        strTemp = strTemp & PadCharacter(.Rows(0)("MOPName"), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("RechargeAmt"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        ' The foreign-currency line appears only when ExchangeAmount is above 0.
                        ' For example, an amount of 500 at rate 50 prints 10 with the rate at ten
                        ' decimal places.
                        If Val(.Rows(0)("ExchangeAmount")) > 0 Then strTemp = strTemp & PadCharacter("(" & Format(.Rows(0)("ExchangeAmount"), HashTable4Print.Item(Key.FormatAmount)) & " @ " & CStr(.Rows(0)("CurrencySymbol")) & " " & Format(.Rows(0)("ExchangeRate"), "#0.0000000000") & ")", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & ShortLineString & vbCrLf & PadCharacter("Total", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("RechargeAmt"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & PadCharacter("Security Deposit", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("Deposit"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & PadCharacter("Amount Activated", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        ' Amount Activated = RechargeAmt - Deposit; a recharge of 500 with a
                        ' deposit of 100 prints 400.
                        strTemp = strTemp & PadCharacter(Format(Val(.Rows(0)("RechargeAmt")) - Val(.Rows(0)("Deposit")), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                        iPrintMemoDateOption = CInt(Val(GetOptionData(WindowsPrintOption, OptionID.PrintPrepaidExpiryDate, False)))
                        ' The Valid Till line uses the expiry date from the second query and is
                        ' printed only when the option equals the code of "9" or equals 1.
                        If iPrintMemoDateOption = Asc("9") Or iPrintMemoDateOption = 1 Then strTemp = strTemp & "Valid Till: " & Format(dsStatement.Tables(0).Rows(0)("ExpiryDate"), MainDateDisplayFormat) & vbCrLf
                        strTemp = strTemp & ShortLineString & vbCrLf
                    Case 265
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Mode", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & AssignCmd(Command.Normal, True, False) & ShortLineString & vbCrLf
                        strTemp = strTemp & PadCharacter(.Rows(0)("MOPName"), iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("RechargeAmt"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        If Val(.Rows(0)("ExchangeAmount")) > 0 Then strTemp = strTemp & PadCharacter("(" & Format(.Rows(0)("ExchangeAmount"), HashTable4Print.Item(Key.FormatAmount)) & " @ " & CStr(.Rows(0)("CurrencySymbol")) & " " & Format(.Rows(0)("ExchangeRate"), "#0.0000000000") & ")", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & ShortLineString & vbCrLf & PadCharacter("Total", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "

                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("RechargeAmt"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        ' Old Balance is shown only when the card's deposit is non-zero. It is the
                        ' post-transaction balance minus this recharge: 700 available after a
                        ' recharge of 200 prints 500.
                        If Val(.Rows(0)("Deposit")) <> 0 Then
                            strTemp = strTemp & PadCharacter("Old Balance", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                            strTemp = strTemp & PadCharacter(Format(Val(.Rows(0)("Available_Balance")) - Val(.Rows(0)("RechargeAmt")), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        End If
                        strTemp = strTemp & PadCharacter("Available Amount", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        ' Available Amount is the balance computed by the query, which already
                        ' includes this transaction.
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("Available_Balance"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        iPrintMemoDateOption = CInt(Val(GetOptionData(WindowsPrintOption, OptionID.PrintPrepaidExpiryDate, False)))
                        If iPrintMemoDateOption = Asc("9") Or iPrintMemoDateOption = 1 Then strTemp = strTemp & "Valid Till: " & Format(dsStatement.Tables(0).Rows(0)("ExpiryDate"), MainDateDisplayFormat) & vbCrLf
                        strTemp = strTemp & ShortLineString & vbCrLf
                    Case 266
                        'Take care of Refund A/c in Sales Settings
                        Dim iRefundStatement As Integer
                        Dim iStatementFormat As Integer
                        iRefundStatement = CInt(Val(GetOptionData(VoucherOption, OptionID.PrintOnRefund, False)))
                        ' An option equal to the code of ":" or to 0 prints no customer statement.
                        ' The code of ";" asks the user first and prints only on Yes. Any other
                        ' value prints the statement without asking.
                        If iRefundStatement = Asc(":") Or iRefundStatement = 0 Then
                            'Nothing
                        ElseIf iRefundStatement <> Asc(";") OrElse mdlStandard.DisplayMessage(My.Resources.clsPrint.PrintPreview, "", My.Resources.clsPrint.CustStatement, mdlStandard.MessageBoxType.fusYesNo, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton) = mdlStandard.fusMessageBoxResult.fusYes Then
                            iStatementFormat = CInt(Val(GetOptionData(VoucherOption, OptionID.CustStatementFormat, False)))
                            ' The statement format equal to the code of "g" is the only value that
                            ' passes True as the sixth argument of CreateCustStatement. Both calls
                            ' cover the full fixed date range for this card serial.
                            If iStatementFormat = Asc("g") Then strTemp = strTemp & CreateCustStatement(strConString, .Rows(0)("Cu_CardID"), bTrackMemo, True, False, True, iCol, iDeviceType, .Rows(0)("CardSerial"), "01/01/1900", "12/31/2070") Else strTemp = strTemp & CreateCustStatement(strConString, .Rows(0)("Cu_CardID"), bTrackMemo, True, False, False, iCol, iDeviceType, .Rows(0)("CardSerial"), "01/01/1900", "12/31/2070")
                        End If
                        strTemp = strTemp & ShortLineString & vbCrLf
                        ' The widths are recomputed with the same formulas as above before the
                        ' refund table.
                        If bTrackMemo Then
                            iAmountColumn = CInt(0.18 * iCol)
                        Else
                            iAmountColumn = CInt(0.25 * iCol)
                        End If
                        iProductNameColumn = iCol - (iAmountColumn + 1)
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Mode", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & AssignCmd(Command.Bold, False, True) & PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & AssignCmd(Command.Normal, True, False) & ShortLineString & vbCrLf
                        strTemp = strTemp & PadCharacter("Unused Amount", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        ' Unused Amount is RechargeAmt - Deposit. Total Refund on the next lines
                        ' prints the full RechargeAmt.
                        strTemp = strTemp & PadCharacter(Format(Val(.Rows(0)("RechargeAmt")) - Val(.Rows(0)("Deposit")), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf
                        If Val(.Rows(0)("ExchangeAmount")) > 0 Then strTemp = strTemp & PadCharacter("(" & Format(.Rows(0)("ExchangeAmount"), HashTable4Print.Item(Key.FormatAmount)) & " @ " & CStr(.Rows(0)("CurrencySymbol")) & " " & Format(.Rows(0)("ExchangeRate"), "#0.0000000000") & ")", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & vbCrLf
                        strTemp = strTemp & AssignCmd(Command.None, True, False) & ShortLineString & vbCrLf & PadCharacter("Total Refund", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight) & " "
                        strTemp = strTemp & PadCharacter(Format(.Rows(0)("RechargeAmt"), HashTable4Print.Item(Key.FormatAmount)), iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf & ShortLineString & vbCrLf
                End Select
                'Print Amount in Word
                iPrintMemoDateOption = CInt(Val(GetOptionData(WindowsPrintOption, OptionID.PrintAmountInWord, False)))
                ' The amount in words is always built from RechargeAmt, whatever the transaction
                ' type. It is printed only when the option equals the code of "9" or equals 1.
                If iPrintMemoDateOption = Asc("9") Or iPrintMemoDateOption = 1 Then strTemp = strTemp & "(" & AmtInWord(.Rows(0)("RechargeAmt"), strConString, MLCurrentLocation) & ")" & vbCrLf & ShortLineString & vbCrLf

                '************************************Taken from Invoice Printing
                'Print footer 1
                If Not (Footer1 = "") Then
                    ' Footer1 is wrapped at iCol and printed in bold, and it is always followed by
                    ' a return to normal left-aligned text and a separator.
                    If iDeviceType = PrinterType.WINDOWS Then
                        Footer1 = ConvertToPrinterCode(Footer1)
                        strTemp = strTemp & AssignCmd(Command.Bold, False, False) & RTrim(BreakString(Footer1, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                    Else
                        Footer1 = ConvertToPrinterCode(Footer1)
                        strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Bold, False, False) & RTrim(BreakString(Footer1, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                    End If
                    strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False) & ShortLineString & vbCrLf
                End If

                'Print footer 2
                If Not (Footer2 = "") Then
                    ' Each "*"-separated piece of Footer2 is printed as its own wrapped line. Only
                    ' non-Windows devices get an extra blank line after the footer.
                    Footer2 = ConvertToPrinterCode(Footer2)
                    If iDeviceType = PrinterType.WINDOWS Then
                        Dim data() As String = Footer2.Split("*"c)
                        For Each str As String In data
                            strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, True, False) & RTrim(BreakString(str, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                        Next str
                    Else
                        Dim data() As String = Footer2.Split("*"c)
                        For Each str As String In data
                            strTemp = strTemp & AssignCmd(Command.Normal, True, False) & RTrim(BreakString(str, iCol, 0, "", vbCrLf, "", "")) & vbCrLf
                        Next str
                        strTemp = strTemp & vbCrLf
                    End If
                    strTemp = strTemp & ShortLineString & vbCrLf
                End If

                '*********************************************************************************************
            End With

            ' Adds trailing blank lines after the receipt. A count of zero or less adds none.
            For i = 0 To (iNoOfLinesAfterPrint - 1)
                strTemp = strTemp & vbCrLf
            Next

            'Added for New Printing
            If bCutPaper AndAlso iDeviceType = PrinterType.WINDOWS Then strTemp = strTemp & AssignCmd(Command.Cut, False, False)
            ' The cut and drawer commands are appended only for Windows printers. For other
            ' devices, the drawer was already handled by the 653 check at the start.
            If iOpenDrawer = 654 AndAlso iDeviceType = PrinterType.WINDOWS Then strTemp = strTemp & AssignCmd(Command.OpenDrawer, False, False)
            ' CInt rounds the serial to an Integer, and a serial outside the Integer range throws,
            ' which the Catch below handles. "Pre" is the document tag passed with the finished
            ' text.
            MakePrintingFile(StationName, strTemp, strPrinter, CInt(dblSerial), "Pre", 0, "", "", Nothing, iReturnType, strReturnString)
        Catch ex As Exception
            ' The message box shows the exception text. strTemp keeps any partial receipt until
            ' the next call clears it.
            mdlStandard.DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ex.Message, mdlStandard.MessageBoxType.fusOKOnly, "", True, 0, mdlStandard.MessageFocusButton.fus1stButton)
        End Try
    End Sub
#End Region
End Class
