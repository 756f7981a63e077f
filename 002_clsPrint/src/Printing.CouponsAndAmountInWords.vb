' Builds receipt-printer text for two kinds of slip for one sale and turns amounts into English
' words. Both print functions follow the same path: SetVariables and then UpdateHashTable load the
' station and format settings, a coupon setting of 58 or 0 ends the call early, and a query reads
' rows for the sale serial. Lines are then built with AssignCmd printer commands and PadCharacter,
' appended to the caller's strPosPrint and returned, so several slips can be chained into one
' string. AmtInWord chooses the currency and its decimal places, splits the amount at the point
' and hands each side to NumToWord, which uses cWord3 and cWordG3.
Imports SyveRio.LabBase

Partial Public Class Printing

    ' *************************************** Main Routines ***************************************

    Public Function PrintDeliveryCoupon(ByVal dblSerial As Double, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal SalesOperationType As Integer, Optional ByVal strPosPrint As String = "", Optional ByVal MemoNo As String = "")
        ' Returns strPosPrint with one delivery coupon appended, listing quantity and amount per
        ' order number and a total line. Every early exit and every caught error returns
        ' strPosPrint exactly as it was passed in, so a caller can always append the result to its
        ' print job.
        Dim ds, dsCust As DataSet
        Dim strPrint As String = ""
        Dim strPOSDatafile As String = ""
        Dim iDsrNo, iDsrNo1 As Integer
        Dim iRowCounter, iLen, iCopyPrintCol, iIndex, iColCount As Integer
        Dim iRowIndex As Integer = 0
        Dim iNoOfVouchers As Integer = 0
        Dim iSaleMultiTransRedeem As Integer = 0
        Dim iRedeemPrice As Double = 0
        Dim iTotalRowCount As Integer = 0
        Dim dsBarcode As DataSet

        Dim strCouponFooter As String = ""
        Dim strDefaultPrinter As String = ""
        Dim strQtyPrinted As String = ""
        Dim itemID As String = ""
        Dim itemName As String = ""
        Dim qty As String = ""
        Dim strDiscount As String

        Dim iDiscountBarcodeKeyin As Integer
        Dim dblAmount As Double
        Dim dblDiscount As Double
        Dim dblQty As Double
        Dim dblQtyDisc As Double
        Dim dblTotal As Double

        iRowCounter = 1
        iNoOfVouchers = 0

        Dim IsMultiTransRedeem As Boolean = False
        Dim dsData As DataSet = Nothing
        ' Nothing is read or printed without a server location; the user sees a message and the
        ' input string comes back unchanged.
        If ServerLocation Is Nothing Then
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.InvalidPath, MessageBoxType.fusExitOnly, "", True, 0, MessageFocusButton.fus1stButton)
            Return strPosPrint
        End If
        ' SetVariables must run before UpdateHashTable, because the FormatQty and FormatAmount
        ' entries read from HashTable4Print later in this method come from that table.
        Call SetVariables(strConString, StationName, POSPrintOption, VoucherOption, False, "Sale")
        Call UpdateHashTable()
        ' A coupon setting of 58 or 0 means no delivery coupon is printed, and the printer
        ' variables are never loaded.
        If (Me.iPrintDeliveryCoupon = 58) Or (Me.iPrintDeliveryCoupon = 0) Then
            Return strPosPrint
        Else
            Call Me.UpdatePrinterVariables(strPOSDatafile, strDefaultPrinter, IsMultiTransRedeem, strConString, StationName, True)
        End If

        ' The same test runs again after UpdatePrinterVariables, so a value of 58 or 0 at this
        ' point also ends the call without output.
        If (Me.iPrintDeliveryCoupon = 58) Or (Me.iPrintDeliveryCoupon = 0) Then
            Return strPosPrint
        End If

        ' Two result sets are returned. The first groups non-zero sale lines by order number; its
        ' quantity sum leaves out SaleType 5 and 6, but its amount sum counts every non-zero line.
        ' The second returns the table name and printed flag from the sale header.
        strQuery = "Select OrderNumber,SUM(CASE WHEN SaleType <> 5 AND SaleType <> 6 THEN Quantity ELSE 0 END) As Qty,sum(FinalSaleAmount) as TotalAmount From SaleDetail where SerialNumber =" & dblSerial & " AND FinalSaleamount <> 0 Group by OrderNumber; SELECT TableName, IsPrinted FROM SaleHeader WHERE SerialNumber = " & dblSerial
        dsData = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)

        Dim IsPrinted As Integer = 0
        If dsData.Tables(1).Rows.Count > 0 Then
            IsPrinted = dsData.Tables(1).Rows(0)("IsPrinted")
        End If
        ' A header flagged as printed stops the coupon, so a sale that was already printed gets no
        ' second coupon.
        If IsPrinted > 0 Then
            Return strPosPrint
        End If

        'Start of DELIVERY COUPON Printing
        If strDefaultPrinter.ToLower = "[none]" Then
            Return strPosPrint
        Else
            ' A minimum width of 17 columns keeps the rule lines and padded fields from collapsing
            ' on a very narrow printer setting.
            If iCol < 17 Then
                iCol = 17
            End If
            repstr = New String("=", iCol)
            'col width for normal font
            If IsMultiTransRedeem = True Then
                iColCount = CInt(0.2 * iCol)
                iDsrNo1 = CInt(0.09 * iCol)
            Else
                iColCount = CInt(0.275 * iCol)
                iDsrNo1 = CInt(0.125 * iCol)
            End If
            iDsrNo = iColCount + iDsrNo1 + 11 - iCol

            For iIndex = 0 To Me.iNoOfLinesBeforePrint - 1
                strPrint = strPrint & vbCrLf
            Next iIndex
            iIndex = 0


            ' The header is the title in centred, double-width bold type, then the memo number
            ' passed by the caller.
            strPrint = strPrint & AssignCmd(Command.Center, False, False) & AssignCmd(Command.DoubleWidth, True, False) & AssignCmd(Command.Bold, False, True) & "Delivery Coupon" & vbCrLf
            strPrint = strPrint & AssignCmd(Command.Center, False, False) & AssignCmd(Command.Bold, False, True) & "Memo No : " & MemoNo & vbCrLf
            If dsData.Tables(1).Rows.Count > 0 Then
                ' The table number is printed only for sales operation type 99, and only when a
                ' sale header row was found.
                If SalesOperationType = 99 Then
                    strPrint &= (AssignCmd(Command.Center, False, False) & _
                 AssignCmd(Command.Bold, False, True) & "Table # : " & _
                 dsData.Tables(1).Rows(0)("TableName") & vbCrLf)
                End If
                strPrint = strPrint & AssignCmd(Command.Normal, True, True) & repstr & vbCrLf & AssignCmd(Command.Normal, False, False)
            End If
            ' With no order rows the header built above is dropped, because only strPosPrint is
            ' returned.
            If dsData.Tables(0).Rows.Count = 0 Then
                Return strPosPrint
            End If
            Try
                With dsData.Tables(0)
                    ' A condensed column count replaces the normal width. Without one, the shared
                    ' condensed command strings are cleared so that other code does not send
                    ' condensed codes.
                    If Me.iCondensedCol > 0 Then
                        IsMultiTransRedeem = True
                        iCol = Me.iCondensedCol
                    Else
                        Condensed_Cmd = ""
                        Condensed_Bold = ""
                    End If

                    If iCol < 17 Then
                        iCol = 17
                    End If
                    strDiscount = "#" & IIf(Me.iDecimalCouponQty - 113 = 0, "", "." & New String("0", Me.iDecimalCouponQty - 113)).ToString
                    dblQtyDisc = 0
                    dblDiscount = 0

                    ' Each order row prints as one line. Example: order 12 with quantity 3 and
                    ' amount 150 gives "Order# 12", the quantity in the FormatQty pattern centred
                    ' in iQtyColumn, and "Amount: " with 150 in the FormatAmount pattern padded to
                    ' iAmountColumn.
                    Do While iRowIndex <= .Rows.Count - 1

                        strPrint &= AssignCmd(Command.Normal, False, False) & "Order# " & AssignCmd(Command.Bold, False, True) & PadCharacter(CStr(dsData.Tables(0).Rows(iRowIndex).Item("OrderNumber")) & Space(1), 10, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                        strPrint &= AssignCmd(Command.Normal, False, False) & "Qty: " & AssignCmd(Command.Bold, False, True) & PadCharacter(Format(dsData.Tables(0).Rows(iRowIndex).Item("Qty"), HashTable4Print.Item(Printing.Key.FormatQty)), Me.iQtyColumn, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight) & Space(1)

                        strPrint &= AssignCmd(Command.Normal, False, False) & "Amount: " & AssignCmd(Command.Bold, False, True) & PadCharacter(Format(dsData.Tables(0).Rows(iRowIndex).Item("TotalAmount"), HashTable4Print.Item(Printing.Key.FormatAmount)), Me.iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                        ' dblQtyDisc and dblDiscount are running totals of quantity and amount for
                        ' the total line. Example: rows of 3/150 and 2/80 give 5 and 230.
                        dblQtyDisc += dsData.Tables(0).Rows(iRowIndex).Item("Qty")
                        dblDiscount += dsData.Tables(0).Rows(iRowIndex).Item("TotalAmount")

                        iRowIndex += 1
                        If iRowIndex > .Rows.Count - 1 Then
                            Exit Do
                        End If
                    Loop

                    ' A dashed rule of the current width separates the order lines from the total
                    ' line, whose label is padded to 10 like the order numbers so the columns line
                    ' up.
                    repstr = New String("-", iCol)
                    strPrint = strPrint & AssignCmd(Command.Normal, False, False) & repstr & vbCrLf & AssignCmd(Command.Normal, False, False)
                    strPrint &= AssignCmd(Command.Normal, False, False) & "" & AssignCmd(Command.Bold, False, True) & PadCharacter("Total ", 10, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)

                    strPrint &= AssignCmd(Command.Normal, False, False) & "Qty: " & AssignCmd(Command.Bold, False, True) & PadCharacter(Format(dblQtyDisc, HashTable4Print.Item(Printing.Key.FormatQty)), Me.iQtyColumn, " ", FillDirection.FillAtCenter, FillDirection.FillAtRight) & Space(1)
                    strPrint &= AssignCmd(Command.Normal, False, False) & "Amount: " & AssignCmd(Command.Bold, False, True) & PadCharacter(Format(dblDiscount, HashTable4Print.Item(Printing.Key.FormatAmount)), Me.iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight) & vbCrLf

                    ' Blank lines after the coupon, and a cut command when bCutPaper is set,
                    ' finish the slip before it is appended to the caller's text.
                    For iIndex = 0 To Me.iNoOfLinesAfterPrint - 1
                        strPrint = strPrint & vbCrLf
                    Next iIndex
                    If bCutPaper = True Then
                        strPrint = strPrint & AssignCmd(Command.Cut, False, False)
                    End If
                    strPosPrint = strPosPrint & strPrint
                    Return strPosPrint
                End With
            Catch ex As Exception
                ' Any exception while the lines are formatted is logged as a printer-connection
                ' error, and the caller's text comes back without this coupon.
                log4net1.logger.Log(My.Resources.clsPrint.ErrorPrinterConnection & " : " & ex.Message, LogType.Errors)
            End Try
            Return strPosPrint
        End If
    End Function

    ''' <summary>
    ''' Returns strPosPrint with one small slip per package of the sale appended, each carrying the
    ''' memo number and a "k of N" package label. The early-exit and error paths return the input
    ''' unchanged, as in PrintDeliveryCoupon.
    ''' </summary>
    Public Function PrintCoupon4Packages(ByVal dblSerial As Double, ByVal strConString As String, ByVal StationName As String, ByVal POSPrintOption As String, ByVal VoucherOption As String, ByVal SalesOperationType As Integer, ByVal strPackageHeader As String, Optional ByVal strPosPrint As String = "", Optional ByVal MemoNo As String = "")
        Dim ds, dsCust As DataSet
        Dim strPrint As String = ""
        Dim strPOSDatafile As String = ""
        Dim iDsrNo, iDsrNo1 As Integer
        Dim iRowCounter, iLen, iCopyPrintCol, iIndex, iColCount As Integer
        Dim iRowIndex As Integer = 0
        Dim iNoOfVouchers As Integer = 0
        Dim iSaleMultiTransRedeem As Integer = 0
        Dim iRedeemPrice As Double = 0
        Dim iTotalRowCount As Integer = 0
        Dim dsBarcode As DataSet

        Dim strDefaultPrinter As String = ""
        Dim IsMultiTransRedeem As Boolean = False
        Dim dsData As DataSet = Nothing
        iRowCounter = 1
        Call SetVariables(strConString, StationName, POSPrintOption, VoucherOption, False, "Sale")
        Call UpdateHashTable()

        ' A package-coupon setting of 58 or 0 disables these slips; the same test is made again
        ' after the printer variables are loaded.
        If (Me.iPrintCoupon4Packages = 58) Or (Me.iPrintCoupon4Packages = 0) Then
            Return strPosPrint
        Else
            Call Me.UpdatePrinterVariables(strPOSDatafile, strDefaultPrinter, IsMultiTransRedeem, strConString, StationName, True)
        End If

        If (Me.iPrintCoupon4Packages = 58) Or (Me.iPrintCoupon4Packages = 0) Then
            Return strPosPrint
        Else


            If iCol < 17 Then
                iCol = 17
            End If
            repstr = New String("=", iCol)
            'col width for normal font
            If IsMultiTransRedeem = True Then
                iColCount = CInt(0.2 * iCol)
                iDsrNo1 = CInt(0.09 * iCol)
            Else
                iColCount = CInt(0.275 * iCol)
                iDsrNo1 = CInt(0.125 * iCol)
            End If
            iDsrNo = iColCount + iDsrNo1 + 11 - iCol

            For iIndex = 0 To Me.iNoOfLinesBeforePrint - 1
                strPrint = strPrint & vbCrLf
            Next iIndex
            iIndex = 0

            ' The package header and the "=" rule go to the shared strTemp field, not to strPrint,
            ' so they are not part of the string this method returns.
            strTemp = strTemp & strPackageHeader
            strTemp = strTemp & AssignCmd(Command.Normal, False, False) & AssignCmd(Command.Left, False, False)
            strTemp = strTemp & AssignCmd(Command.Normal, False, False) & repstr & vbCrLf
            ' The recursive query turns a header with Packages = N into N rows, counting down from
            ' N until it reaches 1, and sorts them upward. Example: 3 packages give "1 of 3", "2
            ' of 3", "3 of 3". A sale with no packages yields no rows, and the method returns
            ' early.
            strQuery = " WITH Expanded AS (SELECT H.SerialNumber, CONVERT(Char, H.Packages) AS TotalPackages, CONVERT(Int, H.Packages) AS Packages " & _
                          "FROM SaleHeader AS H WHERE H.Packages > 0 AND H.SerialNumber = " & dblSerial & " UNION ALL SELECT SerialNumber, TotalPackages, Packages - 1 AS Packages  " & _
                          "FROM Expanded WHERE Packages > 1) SELECT SerialNumber, RTRIM(LTRIM(CONVERT(Char, Packages))) + ' of ' + TotalPackages AS PackagesNo FROM Expanded ORDER BY SerialNumber, Packages "
            dsData = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
            If dsData.Tables(0).Rows.Count = 0 Then
                Return strPosPrint
            End If
            Try
                With dsData.Tables(0)

                    If Me.iCondensedCol > 0 Then
                        IsMultiTransRedeem = True
                        iCol = Me.iCondensedCol
                    Else
                        Condensed_Cmd = ""
                        Condensed_Bold = ""
                    End If

                    If iCol < 17 Then
                        iCol = 17
                    End If

                    ' Each package row becomes a separate slip with the memo line, the "Pkt:"
                    ' label, trailing blank lines and, when bCutPaper is set, its own cut, so each
                    ' label can be torn off by itself.
                    Do While iRowIndex <= .Rows.Count - 1
                        strPrint = strPrint & AssignCmd(Command.Bold, False, False) & _
                    AssignCmd(Command.Center, False, False) & _
                    "Memo# " & MemoNo & vbCrLf
                        strPrint = strPrint & AssignCmd(Command.Normal, False, False) & _
                        "Pkt: " & _
                        AssignCmd(Command.Bold, False, False) & _
                        AssignCmd(Command.Center, False, False) & _
                        CStr(dsData.Tables(0).Rows(iRowIndex).Item("PackagesNo")) & vbCrLf
                        For iIndex = 0 To Me.iNoOfLinesAfterPrint - 1
                            strPrint = strPrint & vbCrLf
                        Next iIndex
                        If bCutPaper = True Then
                            strPrint = strPrint & AssignCmd(Command.Cut, False, False)
                        End If
                        iRowIndex += 1
                        If iRowIndex > .Rows.Count - 1 Then
                            Exit Do
                        End If
                    Loop

                    strPosPrint = strPosPrint & strPrint
                    Return strPosPrint
                End With
            Catch ex As Exception
                log4net1.logger.Log(My.Resources.clsPrint.ErrorPrinterConnection & " : " & ex.Message, LogType.Errors)
            End Try
            Return strPosPrint
        End If
    End Function

    ''' <summary>
    ''' Joins intD copies of str; zero or a negative count gives an empty string. Example: ("0", 3)
    ''' gives "000". cWordG3 uses it to build the scale values passed to retWord.
    ''' </summary>
    Public Function strReplicate(ByVal str As String, ByVal intD As Integer) As String
        Dim iIndex As Integer = 0
        Dim strResult As String = ""
        For iIndex = 1 To intD
            strResult = strResult & str
        Next iIndex
        Return strResult
    End Function

    ''' <summary>
    ''' Writes an amount in words for the currency of the given location. The location's CurrencyID
    ''' is looked up in the cached rsLocation and rsCurrency tables. If no cached currency row is
    ''' found, CurrencyMaster is queried for that location. The currency row is kept in the shared
    ''' ds2 field, which the other AmtInWord overload also reads.
    ''' </summary>
    Public Function AmtInWord(ByVal Num As Decimal, ByVal strConString As String, ByVal CurrentLocation As Integer) As String
        Dim drLocation(), drCurrency() As DataRow
        Dim iCurrencyID As Integer
        Dim strCurrencyName As String
        Dim strAmount As String = ""
        Dim strDecimal As String = ""
        Dim strWords As String = ""
        strCurrencyName = ""
        drLocation = rsLocation.Tables(0).Select("LocationID = " & CurrentLocation)
        iCurrencyID = 0
        ' A location that is not found keeps CurrencyID 0, so the cached currency lookup uses 0.
        If drLocation.Length > 0 Then
            iCurrencyID = drLocation(0)("CurrencyID")
        End If
        drCurrency = rsCurrency.Tables(0).Select("CurrencyID = " & iCurrencyID)
        If drCurrency.Length > 0 Then
            ds2 = New DataSet
            ds2.Tables.Add(drCurrency.CopyToDataTable())
        Else
            strQuery = "SELECT Symbol,FormalName,SymbolForDecimalPortion, AmtInWordType, DigitAfterDecimal FROM CurrencyMaster WHERE CurrencyID IN (SELECT CurrencyID FROM LocationMaster WHERE LocationID=" & CurrentLocation & ")"
            ds2 = clsDataAccess.ExecuteDataSet(strConString, strQuery, 600, False, False)
        End If
        strCurrencyName = ds2.Tables(0).Rows(0)("FormalName").ToString
        ' DigitAfterDecimal sets how many decimals the amount is rounded to in text before it is
        ' split. Example: 125.5 with 2 digits becomes "125.50".
        Select Case ds2.Tables(0).Rows(0)("DigitAfterDecimal")
            Case 0
                strAmount = Format(Num, "##0")
            Case 1
                strAmount = Format(Num, "##0.0")
            Case 2
                strAmount = Format(Num, "##0.00")
            Case 3
                strAmount = Format(Num, "##0.000")
            Case 4
                strAmount = Format(Num, "##0.0000")
            Case 5
                strAmount = Format(Num, "##0.00000")
        End Select
        ' Currencies whose AmtInWordType is 429 are handed to NumToWordDollar with the formatted
        ' amount, the currency name and the symbol for the decimal portion, and the steps below
        ' are skipped.
        If Val(ds2.Tables(0).Rows(0)("AmtInWordType")) = 429 Then
            Return NumToWordDollar(strAmount, strCurrencyName, ds2.Tables(0).Rows(0)("SymbolForDecimalPortion").ToString)
        End If
        If InStr(1, strAmount, ".") <> 0 Then
            strDecimal = Mid(strAmount, InStr(1, strAmount, ".") + 1)
            ' The fraction is padded on the right with zeros up to
            ' MainDigitAfterDecimalRateANDAmount digits. Example: "5" with a setting of 2 becomes
            ' "50", so it is read as fifty. A shortfall of three or more adds exactly "000".
            If Len(strDecimal) < Val(MainDigitAfterDecimalRateANDAmount) Then
                strDecimal = strDecimal & IIf(Val(MainDigitAfterDecimalRateANDAmount) - Len(strDecimal) = 1, "0", IIf(Val(MainDigitAfterDecimalRateANDAmount) - Len(strDecimal) = 2, "00", "000"))
            End If
            strAmount = Mid(strAmount, 1, InStr(1, strAmount, ".") - 1)
            ' The whole part and the fraction are worded separately. The fraction, with the
            ' decimal symbol before it, is added after " And " only when it is above zero.
            ' Example: "125" and "50" give the words for 125, then " And ", the symbol, and the
            ' words for 50.
            strWords = " " & NumToWord(CDbl(strAmount)) & IIf(CDbl(strDecimal) > 0, " And " & ds2.Tables(0).Rows(0)("SymbolForDecimalPortion").ToString & " " & NumToWord(CDbl(strDecimal)), "").ToString
        Else
            strWords = " " & NumToWord(CDbl(strAmount))
        End If
        ' The singular "Rupee" is used only when the whole part is exactly 1 and the currency name
        ' is "Rupees". For every other amount or currency the name is placed in front of the words
        ' unchanged, and " Only" is always added.
        If CDbl(strAmount) = 1 And strCurrencyName = "Rupees" Then
            strWords = "Rupee" & strWords
        Else
            strWords = strCurrencyName & strWords
        End If
        Return strWords & " Only"
    End Function

    ''' <summary>
    ''' Does the same split and wording without a location lookup. The amount is taken from
    ''' Num.ToString as it is, so the decimal places are not fixed. The decimal symbol comes from
    ''' the ds2 row left by an earlier call, so ds2 must already hold a currency row. The currency
    ''' name stays empty here, so the result starts with the space in front of the words.
    ''' </summary>
    Public Function AmtInWord(ByVal Num As Decimal) As String
        Dim strCurrencyName As String
        Dim strAmount As String = ""
        Dim strDecimal As String = ""
        Dim strWords As String = ""
        strCurrencyName = ""
        strAmount = Num.ToString
        If InStr(1, strAmount, ".") <> 0 Then
            strDecimal = Mid(strAmount, InStr(1, strAmount, ".") + 1)
            If Len(strDecimal) < Val(MainDigitAfterDecimalRateANDAmount) Then
                strDecimal = strDecimal & IIf(Val(MainDigitAfterDecimalRateANDAmount) - Len(strDecimal) = 1, "0", IIf(Val(MainDigitAfterDecimalRateANDAmount) - Len(strDecimal) = 2, "00", "000"))
            End If
            strAmount = Mid(strAmount, 1, InStr(1, strAmount, ".") - 1)
            strWords = " " & NumToWord(CDbl(strAmount)) & IIf(CDbl(strDecimal) > 0, " And " & ds2.Tables(0).Rows(0)("SymbolForDecimalPortion").ToString & " " & NumToWord(CDbl(strDecimal)), "").ToString
        Else
            strWords = " " & NumToWord(CDbl(strAmount))
        End If
        If CDbl(strAmount) = 1 And strCurrencyName = "Rupees" Then
            strWords = "Rupee" & strWords
        Else
            strWords = strCurrencyName & strWords
        End If
        Return strWords & " Only"
    End Function

    ''' <summary>
    ''' Numbers of up to three characters go straight to cWord3. Longer ones are split into the last
    ''' three digits and everything in front of them, which goes to cWordG3. Example: 12345 becomes
    ''' cWordG3(12), a space, then cWord3(345).
    ''' </summary>
    Public Function NumToWord(ByVal Num As Decimal) As String
        Dim strNum As String = ""
        Dim strWords As String = ""
        strNum = CStr(Num)
        If Len(strNum) <= 3 Then
            strWords = cWord3(CDec(strNum))
        Else
            strWords = cWordG3(CDbl(Mid(strNum, 1, Len(strNum) - 3))) & " " & cWord3(CDbl(Mid(strNum, Len(strNum) - 2)))
        End If
        Return strWords
    End Function

    ''' <summary>
    ''' Words the digits above the last three. When the digit count is odd, the single leading digit
    ''' is handled first, then the rest in pairs from the left. After each non-zero group comes
    ''' retWord of 1 followed by zeros for its place. Example: 1234 is paired as 12 with 100000 and
    ''' 34 with 1000; 123 gives 1 with 100000, then 23 with 1000.
    ''' </summary>
    Public Function cWordG3(ByVal Num As Decimal) As String
        Dim strDigit As String
        Dim strNum As String = ""
        Dim strWords As String = ""
        strDigit = ""
        strNum = CStr(Num)
        If Len(strNum) Mod 2 <> 0 Then
            strDigit = CStr(CDbl(Mid(strNum, 1, 1)))
            ' A zero leading digit adds no words, but it is still removed so that the pairs below
            ' stay aligned.
            If strDigit <> "0" Then
                strWords = retWord(CDec(strDigit))
                strDigit = CStr(CDbl("1" & strReplicate("0", Len(strNum) - 1) & "000"))
                strWords = strWords & " " & retWord(CDec(strDigit))
            End If
            strNum = Mid(strNum, 2)
        End If
        Do While Len(strNum) <> 0
            ' A pair of "00" is skipped completely, so that place name is left out. Example: for
            ' 1005, the pair "00" adds nothing and "05" adds the words for 5 and 1000.
            strDigit = CStr(CDbl(Mid(strNum, 1, 2)))
            If strDigit <> "0" Then
                strWords = strWords & " " & cWord3(CDec(strDigit))
                strDigit = CStr(CDbl("1" & strReplicate("0", Len(strNum) - 2) & "000"))
                strWords = strWords & " " & retWord(CDec(strDigit))
            End If
            strNum = Mid(strNum, 3)
        Loop
        Return strWords
    End Function

    ''' <summary>
    ''' Words a number of up to three digits; a negative number is made positive first. Three digits
    ''' produce the hundreds word plus " Hundred", and the remaining two digits follow.
    ''' </summary>
    Public Function cWord3(ByVal Num As Decimal) As String
        Dim strDigit As String
        Dim strNum As String = ""
        Dim strWords As String = ""
        strDigit = ""
        If Num < 0 Then
            Num = Num * -1
        End If
        strNum = CStr(Num)
        If Len(strNum) = 3 Then
            strDigit = CStr(CDbl(Mid(strNum, 1, 1)))
            strWords = retWord(CDec(strDigit)) & " Hundred"
            strNum = Mid(strNum, 2, Len(strNum))
        End If
        ' Values from 0 to 20 go to retWord whole. Above 20, the tens digit is sent as a multiple
        ' of ten and the units digit on its own. Example: "45" gives retWord(40) and retWord(5);
        ' "07" is read as 7 and worded once.
        If Len(strNum) <= 2 Then
            If CDbl(strNum) >= 0 And CDbl(strNum) <= 20 Then
                strWords = strWords & " " & retWord(CDbl(strNum))
            Else
                strWords = strWords & " " & retWord(CDbl(Mid(strNum, 1, 1) & "0")) & " " & retWord(CDbl(Mid(strNum, 2, 1)))
            End If
        End If
        Return strWords
    End Function

End Class
