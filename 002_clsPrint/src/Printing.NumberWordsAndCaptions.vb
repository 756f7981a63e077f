' Turns numbers into English words for amounts written out in full, splits long text into
' fixed-width lines, and builds fixed-width caption lines for bills, tax analysis and kitchen
' coupons. NumToWordDollar cuts the whole-number part into three-digit groups for GetHundreds,
' which hands two-digit remainders to GetTens and single digits to GetDigit. The caption methods
' write the column widths they compute into the class's shared width fields and repstr, so each
' call overwrites what an earlier call set.
Imports System.Drawing.Printing

Partial Public Class Printing

#Region "NumberToEnglish"
    ''' <summary>
    ''' Looks up an exact value in a fixed table of 32 number/word pairs, with no composing; any
    ''' value not in the table, such as 25 or 1.5, returns an empty string, and so does 0.
    ''' </summary>
    Public Function retWord(ByVal Num As Decimal) As String
        Dim arr(,) As Object = New Object(31, 1) {}
        Dim i1 As Integer

        arr(0, 0) = 0
        arr(0, 1) = ""
        arr(1, 0) = 1
        arr(1, 1) = "One"
        arr(2, 0) = 2
        arr(2, 1) = "Two"
        arr(3, 0) = 3
        arr(3, 1) = "Three"
        arr(4, 0) = 4
        arr(4, 1) = "Four"
        arr(5, 0) = 5
        arr(5, 1) = "Five"
        arr(6, 0) = 6
        arr(6, 1) = "Six"
        arr(7, 0) = 7
        arr(7, 1) = "Seven"
        arr(8, 0) = 8
        arr(8, 1) = "Eight"
        arr(9, 0) = 9
        arr(9, 1) = "Nine"
        arr(10, 0) = 10
        arr(10, 1) = "Ten"
        arr(11, 0) = 11
        arr(11, 1) = "Eleven"
        arr(12, 0) = 12
        arr(12, 1) = "Twelve"
        arr(13, 0) = 13
        arr(13, 1) = "Thirteen"
        arr(14, 0) = 14
        arr(14, 1) = "Fourteen"
        arr(15, 0) = 15
        arr(15, 1) = "Fifteen"
        arr(16, 0) = 16
        arr(16, 1) = "Sixteen"
        arr(17, 0) = 17
        arr(17, 1) = "Seventeen"
        arr(18, 0) = 18
        arr(18, 1) = "Eighteen"
        arr(19, 0) = 19
        arr(19, 1) = "Nineteen"
        arr(20, 0) = 20
        arr(20, 1) = "Twenty"
        arr(21, 0) = 30
        arr(21, 1) = "Thirty"
        arr(22, 0) = 40
        arr(22, 1) = "Forty"
        arr(23, 0) = 50
        arr(23, 1) = "Fifty"
        arr(24, 0) = 60
        arr(24, 1) = "Sixty"
        arr(25, 0) = 70
        arr(25, 1) = "Seventy"
        arr(26, 0) = 80
        arr(26, 1) = "Eighty"
        arr(27, 0) = 90
        arr(27, 1) = "Ninety"
        arr(28, 0) = 100
        arr(28, 1) = "Hundred"
        arr(29, 0) = 1000
        arr(29, 1) = "Thousand"
        arr(30, 0) = 100000
        arr(30, 1) = "Lakh"
        arr(31, 0) = 10000000
        arr(31, 1) = "Crore"

        Dim retWordVar = ""
        ' UBound on the two-dimensional array gives the first dimension's upper bound, 31, so
        ' every row is scanned in order and the first match wins.
        For i1 = 0 To UBound(arr)
            If Num = CDec(arr(i1, 0)) Then
                retWordVar = arr(i1, 1)
                Exit For
            End If
        Next

        Return retWordVar
    End Function
    ''' <summary>
    ''' Builds the wording as the whole part plus CurrName, then an optional part for two decimal
    ''' digits plus CoinName, then " Only".
    ''' </summary>
    Function NumToWordDollar(ByVal MyNumber As String, ByVal CurrName As String, ByVal CoinName As String) As String
        Dim Place(9) As String
        Dim Temp As String
        Dim DecimalPlace As Integer
        Dim Count As Integer
        Dim [ENum] As String = ""
        Dim Cents As String = ""
        Dim NaN As String
        ' Place(1) is left unset, so the lowest group gets no scale word; Place(6) to Place(9) are
        ' also unset, so groups above trillions get none either.
        Place(2) = " Thousand "
        Place(3) = " Million "
        Place(4) = " Billion "
        Place(5) = " Trillion "
        ' Convert MyNumber to a string, trimming extra spaces.
        MyNumber = Trim$(Str$(MyNumber))

        ' Find decimal place in the provided string.
        DecimalPlace = InStr(MyNumber, ".")

        ' Convert cent portion and set whole number portion.
        If DecimalPlace > 0 Then
            ' Appending "00" and keeping two characters makes "5.5" give "50" (Fifty) and "12.345"
            ' give "34", so a third decimal digit is cut off, not rounded; "00" gives an empty
            ' string and so no coin part.
            Cents = GetTens(Left$(Mid(MyNumber, DecimalPlace + 1) & _
            "00", 2))
            MyNumber = Trim$(Left$(MyNumber, DecimalPlace - 1))
        End If

        ' Count picks the scale word for each three-digit group taken from the right; Place stops
        ' at index 9, so at most nine groups can be indexed.
        Count = 1
        Do While MyNumber <> ""
            ' Example "1234567": the first pass gives "Five Hundred Sixty Seven", the second
            ' prepends "Two Hundred Thirty Four Thousand ", the third prepends "One Million ".
            Temp = GetHundreds(Right$(MyNumber, 3))

            ' An all-zero group returns "", so it adds neither words nor a scale word; "1000"
            ' gives only "One Thousand ".
            If Temp <> "" Then [ENum] = Temp & Place(Count) & [ENum]
            If Len(MyNumber) > 3 Then
                MyNumber = Left$(MyNumber, Len(MyNumber) - 3)
            Else
                MyNumber = ""
            End If
            Count = Count + 1
        Loop

        ' An empty result, such as for "0.75", gives "No " before CurrName; an exact "One" takes
        ' the single-word form.
        Select Case [ENum]
            Case ""
                [ENum] = "No " + CurrName
            Case "One"
                [ENum] = "One " + CurrName
            Case Else
                [ENum] = [ENum] & " " + CurrName
        End Select

        Select Case Cents
            Case ""
            ' A cent value of "01" reaches GetTens, which words it as "One", so it lands in this
            ' case.
            Case "One"
                Cents = " And One " + CoinName
            Case Else
                Cents = " And " & Cents & " " + CoinName
        End Select

        NaN = [ENum] & Cents & " Only"

        NumToWordDollar = NaN

    End Function

    ''' <summary>
    ''' Words a number of up to three digits; the Val check returns "" for zero, so callers can skip
    ''' empty groups.
    ''' </summary>
    Public Function GetHundreds(ByVal MyNumber As String) As String
        Dim Result As String = ""

        If Val(MyNumber) = 0 Then Return ""
        ' Left-padding with zeros lets the fixed positions work for short input: "7" becomes
        ' "007".
        MyNumber = Right$("000" & MyNumber, 3)

        ' Convert the hundreds place.
        If Mid$(MyNumber, 1, 1) <> "0" Then
            Result = GetDigit(Mid$(MyNumber, 1, 1)) & " Hundred "
        End If

        ' Convert the tens and ones place.
        If Mid$(MyNumber, 2, 1) <> "0" Then
            ' A nonzero tens digit sends the last two characters to GetTens, e.g. "250" gives "Two
            ' Hundred " plus "Fifty ".
            Result = Result & GetTens(Mid$(MyNumber, 2))
        Else
            ' With a zero tens digit only the ones digit is worded, so "105" gives "One Hundred
            ' Five".
            Result = Result & GetDigit(Mid$(MyNumber, 3))
        End If
        GetHundreds = Result

    End Function

    ''' <summary>
    ''' Expects a two-character string: a leading 1 selects the teen words, and any other first
    ''' digit gives a tens word followed by the worded ones digit.
    ''' </summary>
    Public Function GetTens(ByVal TensText As String) As String
        Dim Result As String

        Result = ""           ' Null out the temporary function value.
        If Val(Left$(TensText, 1)) = 1 Then   ' If value between 10-19...
            Select Case Val(TensText)
                Case 10 : Result = "Ten"
                Case 11 : Result = "Eleven"
                Case 12 : Result = "Twelve"
                Case 13 : Result = "Thirteen"
                Case 14 : Result = "Fourteen"
                Case 15 : Result = "Fifteen"
                Case 16 : Result = "Sixteen"
                Case 17 : Result = "Seventeen"
                Case 18 : Result = "Eighteen"
                Case 19 : Result = "Nineteen"
                Case Else
            End Select
        Else                 ' If value between 20-99...
            ' A first digit of 0 matches no case, so "07" reduces to GetDigit("7"), and "42" gives
            ' "Forty " plus "Two".
            Select Case Val(Left$(TensText, 1))
                Case 2 : Result = "Twenty "
                Case 3 : Result = "Thirty "
                Case 4 : Result = "Forty "
                Case 5 : Result = "Fifty "
                Case 6 : Result = "Sixty "
                Case 7 : Result = "Seventy "
                Case 8 : Result = "Eighty "
                Case 9 : Result = "Ninety "
                Case Else
            End Select
            Result = Result & GetDigit _
            (Right$(TensText, 1))  ' Retrieve ones place.
        End If
        GetTens = Result

    End Function

    ''' <summary>
    ''' Val turns the text into a number; 0, or text Val reads as 0, falls to the empty result.
    ''' </summary>
    Public Function GetDigit(ByVal Digit As String) As String
        Select Case Val(Digit)
            Case 1 : GetDigit = "One"
            Case 2 : GetDigit = "Two"
            Case 3 : GetDigit = "Three"
            Case 4 : GetDigit = "Four"
            Case 5 : GetDigit = "Five"
            Case 6 : GetDigit = "Six"
            Case 7 : GetDigit = "Seven"
            Case 8 : GetDigit = "Eight"
            Case 9 : GetDigit = "Nine"
            Case Else : GetDigit = ""
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Cuts strTemp into pieces of iCharCount characters joined by strSeprator, each wrapped in
    ''' strStartChar and strEndChar; every piece after the first is indented by iFillCharCount
    ''' copies of strFillChar.
    ''' </summary>
    Public Function BreakString(ByVal strTemp As String, ByVal iCharCount As Integer, Optional ByVal iFillCharCount As Integer = 0, Optional ByVal strFillChar As String = " ", Optional ByVal strSeprator As String = vbCrLf, Optional ByVal strStartChar As String = "", Optional ByVal strEndChar As String = "") As String
        Dim strTempString As String = ""
        Dim iTempLen As Integer = Len(strTemp)
        Dim iIndex As Integer = iTempLen

        Dim iStartFrom As Integer = 0
        Dim iCounter As Integer = 0
        Dim strLastLevel As String = ""
        ' The loop only ends by subtracting iCharCount, so iCharCount must be positive; a string
        ' exactly iCharCount long skips the loop and is handled entirely as the last piece.
        Do While iIndex > iCharCount
            If iCounter > 0 Then
                strTempString = strTempString & strStartChar & New String(strFillChar, iFillCharCount) & Mid(strTemp, iStartFrom + 1, iCharCount) & strEndChar & strSeprator
            Else
                ' The first piece gets no fill prefix, so continuation lines alone are indented.
                strTempString = strStartChar & strTempString & Mid(strTemp, iStartFrom + 1, iCharCount) & strEndChar & strSeprator
            End If
            iStartFrom = iStartFrom + iCharCount
            iIndex = iIndex - iCharCount
            iCounter = iCounter + 1
        Loop
        ' Example "ABCDEFGHIJ" with iCharCount 4: the loop emits "ABCD" and "EFGH", and the
        ' remaining "IJ" is padded on the right to width 4 here.
        strLastLevel = PadCharacter(Mid(strTemp, (iStartFrom + 1), iCharCount), iCharCount, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        If strLastLevel <> "" Then strTempString = strTempString & strStartChar & New String(strFillChar, iFillCharCount) & strLastLevel & strEndChar
        BreakString = strTempString
    End Function

    ''' <summary>
    ''' Divides the line width into shares for each bill column, hands the width and one separator
    ''' space of every hidden column back to the product column, then returns the bold caption row
    ''' built from those widths.
    ''' </summary>
    Private Function SalesBillCaptions(Optional ByVal IsCondensedPrint As Boolean = False) As String
        If IsCondensedPrint = True Then
            ' The condensed shares add up to 84% of iCondensedCol, so the product column starts at
            ' 16% of it less nine separators.
            iSrlNumberColumn = (0.05 * iCondensedCol)
            iQtyColumn = (0.07 * iCondensedCol)
            iPriceColumn = (0.14 * iCondensedCol)
            iTaxColumn = (0.08 * iCondensedCol)
            iDiscColumn = (0.08 * iCondensedCol)
            iItemCodeColumn = (0.07 * iCondensedCol)
            iAmountColumn = (0.14 * iCondensedCol)
            iMRPColumn = (0.14 * iCondensedCol)
            iUnitNameColumn = (0.07 * iCondensedCol)
            iProductNameColumn = iCondensedCol - (iSrlNumberColumn + iQtyColumn + iUnitNameColumn + iPriceColumn + iTaxColumn + iDiscColumn + iItemCodeColumn + iAmountColumn + iMRPColumn + 9)
            repstr = New String("-", iCondensedCol)
        Else
            ' The normal shares add up to 112.5% of iCol, so the product column starts negative
            ' and only turns positive as later steps return hidden columns' widths to it.
            iSrlNumberColumn = (0.04 * iCol)
            iQtyColumn = (0.07 * iCol)
            iPriceColumn = (0.2 * iCol)
            iTaxColumn = (0.125 * iCol)
            iDiscColumn = (0.125 * iCol)
            iItemCodeColumn = (0.09 * iCol)
            iAmountColumn = (0.2 * iCol)
            iMRPColumn = (0.2 * iCol)
            iUnitNameColumn = (0.075 * iCol)
            ' The 9 covers one separator space for each of the nine other columns.
            iProductNameColumn = iCol - (iSrlNumberColumn + iQtyColumn + iUnitNameColumn + iPriceColumn + iTaxColumn + iDiscColumn + iItemCodeColumn + iAmountColumn + iMRPColumn + 9)
            repstr = New String("-", iCol)
        End If

        ' The unit column keeps its width only when iPrintUnitPOS is 1 or 57.
        If iPrintUnitPOS = 1 Or iPrintUnitPOS = 57 Then
        Else
            iProductNameColumn = iProductNameColumn + (iUnitNameColumn + 1)
            iUnitNameColumn = 0
        End If

        If iItemizedDisc <> 105 Then
            iProductNameColumn = iProductNameColumn + (iDiscColumn + 1)
            iDiscColumn = 0
        End If
        If iItemizedTax <> 105 Then
            iProductNameColumn = iProductNameColumn + (iTaxColumn + 1)
            iTaxColumn = 0
        End If

        ' Both branches apply the same item code rule, one to iCondensedCol and one to iCol; a
        ' shown item code is widened by 16, 4 or 12 at the product column's expense, so the total
        ' width stays the same.
        If IsCondensedPrint Then
            If iItemCode <> 105 Then
                iProductNameColumn = iProductNameColumn + (iItemCodeColumn + 1)
                iItemCodeColumn = 0
            Else
                If iCondensedCol >= 56 Then
                    iItemCodeColumn = iItemCodeColumn + 16
                    iProductNameColumn = iProductNameColumn - 16
                Else
                    If iItemCodeType = 106 Then
                        iItemCodeColumn = iItemCodeColumn + 4
                        iProductNameColumn = iProductNameColumn - 4
                    Else
                        If iCondensedCol >= 52 Then
                            iItemCodeColumn = iItemCodeColumn + 12
                            iProductNameColumn = iProductNameColumn - 12
                        End If
                    End If
                End If
            End If
        Else
            If iItemCode <> 105 Then
                iProductNameColumn = iProductNameColumn + (iItemCodeColumn + 1)
                iItemCodeColumn = 0
            Else
                If iCol >= 56 Then
                    iItemCodeColumn = iItemCodeColumn + 16
                    iProductNameColumn = iProductNameColumn - 16
                Else
                    If iItemCodeType = 106 Then
                        iItemCodeColumn = iItemCodeColumn + 4
                        iProductNameColumn = iProductNameColumn - 4
                    Else
                        If iCol >= 52 Then
                            iItemCodeColumn = iItemCodeColumn + 12
                            iProductNameColumn = iProductNameColumn - 12
                        End If
                    End If
                End If
            End If
        End If

        ' Quantity widths for the three iDecimalQty values grow by 2, 3 and 4, again taken from
        ' the product column.
        If iDecimalQty = 114 Then
            iQtyColumn = iQtyColumn + 2
            iProductNameColumn = iProductNameColumn - 2
        ElseIf iDecimalQty = 115 Then
            iQtyColumn = iQtyColumn + 3
            iProductNameColumn = iProductNameColumn - 3
        ElseIf iDecimalQty = 116 Then
            iQtyColumn = iQtyColumn + 4
            iProductNameColumn = iProductNameColumn - 4
        End If

        If iPrintSerialNumber = 58 Or iPrintSerialNumber = 0 Then
            iProductNameColumn = iProductNameColumn + (iSrlNumberColumn + 1)
            iSrlNumberColumn = 0
        End If

        If iPrintQuantity = 58 Or iPrintQuantity = 0 Then
            iProductNameColumn = iProductNameColumn + iQtyColumn + 1
            iQtyColumn = 0
        End If

        If iPrintItemRate = 58 Or iPrintItemRate = 0 Then
            iProductNameColumn = iProductNameColumn + iPriceColumn + 1
            iPriceColumn = 0
        End If

        ' The MRP column is dropped when iPrintShortDetail is 57 or 1, whatever iPrintMRP holds.
        If iPrintShortDetail = 57 Or iPrintShortDetail = 1 Then
            iProductNameColumn = iProductNameColumn + iMRPColumn + 1
            iMRPColumn = 0
        Else
            If iPrintMRP = 58 Or iPrintMRP = 0 Then
                iProductNameColumn = iProductNameColumn + iMRPColumn + 1
                iMRPColumn = 0
            End If
        End If

        ' The row opens with the Normal command and then Bold, so the captions print bold.
        Dim billcap As String
        billcap = AssignCmd(Command.Normal, False, False)
        billcap = billcap + AssignCmd(Command.Bold, False, True)

        ' Each shown column is followed by one space, matching the separators counted into the
        ' width arithmetic.
        If Not iSrlNumberColumn <= 0 Then
            billcap = billcap + PadCharacter("Sr", iSrlNumberColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            billcap = billcap + " "
        End If

        If iItemCode = 105 Then
            If Not iItemCodeColumn <= 0 Then
                billcap = billcap + PadCharacter("ItC", iItemCodeColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
                billcap = billcap + " "
            End If
        End If

        billcap = billcap + PadCharacter("Product", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        billcap = billcap + " "

        ' The quantity caption depends on iPrintQuantity being 1 or 57, not on the width left in
        ' iQtyColumn.
        If iPrintQuantity = 1 Or iPrintQuantity = 57 Then
            billcap = billcap + PadCharacter("Qty", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            billcap = billcap + " "
        End If

        If Not iUnitNameColumn <= 0 Then
            ' The unit caption is "Uni" in normal print and "Unit" in condensed print.
            billcap = billcap + PadCharacter(IIf(IsCondensedPrint = False, "Uni", "Unit"), iUnitNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
            billcap = billcap + " "
        End If

        If (iPrintShortDetail = 58 Or iPrintShortDetail = 0) Then
            If Not iMRPColumn <= 0 Then
                billcap = billcap + PadCharacter(IIf(IsCondensedPrint = False, "MRP", "MRP"), iMRPColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                billcap = billcap + " "
            End If
        End If

        If Not iPriceColumn <= 0 Then
            billcap = billcap + PadCharacter("Rate", iPriceColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
            billcap = billcap + " "
        End If
        If iItemizedDisc = 105 Then
            If Not iDiscColumn <= 0 Then
                billcap = billcap + PadCharacter("Di", iDiscColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                billcap = billcap + " "
            End If
        End If
        If iItemizedTax = 105 Then
            If Not iTaxColumn <= 0 Then
                billcap = billcap + PadCharacter("T", iTaxColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
                billcap = billcap + " "
            End If
        End If
        ' Amount is always the last column and gets no trailing space.
        billcap = billcap + PadCharacter("Amount", iAmountColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)


        ' Only the normal layout appends a closing Normal command, so a condensed row ends with
        ' bold still set.
        If IsCondensedPrint = False Then
            billcap = billcap + AssignCmd(Command.Normal, False, False)
        End If
        SalesBillCaptions = billcap
        Return billcap
    End Function

    ''' <summary>
    ''' Builds the header row of the tax analysis table: fixed shares for Tax Amt, Item Amt and an
    ''' optional Total, with the tax label column taking what is left.
    ''' </summary>
    Private Function SalesBillAnalysisHeader(Optional ByVal IsCondensedPrint As Boolean = False) As String
        Dim billcap As String = ""
        Dim strTemp As String = "VAT Analysis"
        Dim strDash As String = New String("-", ((IIf(IsCondensedPrint = True, iCondensedCol, iCol) - strTemp.Length) / 2))
        ' repstr is reset to a dash line as wide as the chosen layout.
        repstr = New String("-", IIf(IsCondensedPrint = True, iCondensedCol, iCol))

        If IsCondensedPrint Then
            iSrlNumberColumnT = 0
            ' Condensed print gives each numeric column 18% of iCondensedCol.
            iQtyColumnT = iCondensedCol * 0.18
            iAmountColumnT = iCondensedCol * 0.18

            If Me.iTotalInTaxAnalysis = 1 Then
                iTotalT = iCondensedCol * 0.18
            Else
                iTotalT = 0
            End If

            ' Two separators, or three when Total is shown, are subtracted along with the numeric
            ' columns.
            iSValue = iCondensedCol - ((iSrlNumberColumnT + iQtyColumnT + iAmountColumnT + iTotalT + IIf(iTotalT > 0, 3, 2)))
        Else
            iSrlNumberColumnT = 0
            iQtyColumnT = iCol * 0.25
            iAmountColumnT = iCol * 0.25

            If Me.iTotalInTaxAnalysis = 1 Then
                iTotalT = iCol * 0.25
            Else
                iTotalT = 0
            End If

            ' Example with iCol 80 and Total shown: three columns of 20 leave 80 - 63 = 17 for the
            ' tax label; without Total the label gets 80 - 42 = 38.
            iSValue = iCol - ((iSrlNumberColumnT + iQtyColumnT + iAmountColumnT + iTotalT + IIf(iTotalT > 0, 3, 2)))
        End If

        ' The value is used as a Boolean, so any nonzero value picks the "Tax %" label.
        If iTaxPercentInTaxAnalysis Then
            billcap += PadCharacter("Tax %", iSValue, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        Else
            billcap += PadCharacter("Tax", iSValue, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        End If
        ' The format string has no placeholder, so the argument is ignored and a single space is
        ' added.
        billcap += String.Format(" ", 1)

        billcap += PadCharacter("Tax Amt", iQtyColumnT, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
        billcap += String.Format(" ", 1)

        billcap += PadCharacter("Item Amt", iAmountColumnT, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
        If (Me.iTotalInTaxAnalysis = 1) Then
            billcap += String.Format(" ", 1)
            billcap += PadCharacter("Total", iTotalT, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
        End If
        ' Unlike the bill captions, this row ends with a line break and then the Normal command.
        billcap += vbCrLf
        billcap += AssignCmd(Command.Normal, True, False)

        Return billcap
    End Function

#Region "KOT"
    ''' <summary>
    ''' Builds a two-column coupon caption from shares of iCol: 65% for the product, 15% for the
    ''' unit, and the rest less one separator for quantity.
    ''' </summary>
    Public Function KOTCouponCaption() As String
        Dim strTemp As String
        ' CInt rounds halves to the nearest even value: with iCol 30 the product column is 19.5,
        ' which becomes 20, and the unit column is 4.5, which becomes 4.
        iProductNameColumn = CInt(iCol * 0.65)
        iUnitNameColumn = CInt(iCol * 0.15)
        ' With iCol 40 this gives 40 - 26 - 6 - 1 = 7; the unit share counts in this arithmetic
        ' but gets no caption in the row.
        iQtyColumn = iCol - iProductNameColumn - iUnitNameColumn - 1
        strTemp = PadCharacter("Product", iProductNameColumn, " ", FillDirection.FillAtRight, FillDirection.FillAtRight)
        strTemp = strTemp + " "
        strTemp = strTemp + PadCharacter("Qt", iQtyColumn, " ", FillDirection.FillAtLeft, FillDirection.FillAtRight)
        Return strTemp
    End Function
#End Region

End Class
