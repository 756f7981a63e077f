' Builds the text for one kitchen order ticket line from a sale row. It mixes printer command
' strings from AssignCmd with the quantity, unit, code, name, staff, seat and rate, then adds
' extra lines for alternate names, remarks and the cancellation reason. Class-level option fields
' such as iPrintItemCodeKOT, iKOTUnit and iPrintFQQtyKOT decide which parts appear, so they must
' be set before the call. The returned string always ends with a newline.
Partial Public Class Printing

    Private Function KOTItem(ByVal dtRow As DataRow, ByVal POSPrintOption As String, Optional ByVal bCancel As Boolean = False) As String
        Dim strReturn As String = ""
        Dim strItem As String
        Dim strItemCode As String = ""

        ' Only 57 and 108 choose a code column; 58 or any other value leaves the code empty.
        Select Case iPrintItemCodeKOT
            Case 57
                strItemCode = dtRow.Item("ProductID").ToString
            Case 108
                strItemCode = dtRow.Item("UserDefinedCode").ToString
            Case 58
                strItemCode = ""
        End Select

        ' In cancel mode, a centred banner is printed only when the row carries a positive reason
        ' ID, and alignment then returns to left.
        If bCancel Then
            If CInt(dtRow.Item("CancellationReasonID")) > 0 Then
                strReturn &= AssignCmd(Command.Normal, False, False) & _
                         AssignCmd(Command.Center, False, False) & _
                         "=====Cancelled=====" & vbNewLine
            End If
            strReturn &= AssignCmd(Command.Normal, False, False) & _
                         AssignCmd(Command.Left, True, False)
        End If

        strReturn &= AssignCmd(Command.Bold, False, True)
        ' Quantity prints for main items, where ProductID equals ModifierProductID. It also prints
        ' for forced-question items when iPrintFQQtyKOT is 1 or 57, and those are indented two
        ' spaces. Modifiers get no quantity.
        If dtRow.Item("ProductID").ToString = dtRow.Item("ModifierProductID").ToString OrElse _
        (iPrintFQQtyKOT = 1 Or iPrintFQQtyKOT = 57) AndAlso dtRow.Item("SaleType") = TypeOfInput.ForcedQuestionItem Then
            If (iPrintFQQtyKOT = 1 Or iPrintFQQtyKOT = 57) AndAlso dtRow.Item("SaleType") = TypeOfInput.ForcedQuestionItem Then
                strReturn &= Space(2)
            End If
            strReturn &= Format(dtRow.Item("Quantity"), HashTable4Print(Key.FormatKOTQty)).ToString
        End If

        strReturn &= Space(1)

        If iKOTUnit = 57 Or iKOTUnit = 1 Then
            If dtRow.Item("ProductID").ToString = dtRow.Item("ModifierProductID").ToString OrElse _
            (iPrintFQQtyKOT = 1 Or iPrintFQQtyKOT = 57) AndAlso dtRow.Item("SaleType") = TypeOfInput.ForcedQuestionItem Then
                strReturn &= CStr(dtRow.Item("UnitName")).ToString & Space(1)
            End If
        End If

        ' strReturn already holds commands, quantity and unit. ItemPrintName replaces ProductName
        ' when iPrintProductNameOtherKOT is 1.
        strItem = strReturn & _
                   strItemCode & _
                   Space(1) & _
                   dtRow.Item(IIf(iPrintProductNameOtherKOT = 1, "ItemPrintName", "ProductName")).ToString & _
                   Space(1)

        If iPrintWaitStaffKOT = 421 Then
            ' The lowercase compare skips the "[none]" placeholder in any letter case.
            If dtRow.Item("SalesPersonName").ToString.ToLower <> "[none]" Then
                strItem &= dtRow.Item("SalesPersonName").ToString & Space(1)
            End If
        End If

        If bCancel = False Then
            ' A seat is shown only on main items whose SeatID is above 1.
            If CInt(dtRow.Item("SeatID")) > 1 AndAlso dtRow.Item("ProductID").ToString = dtRow.Item("ModifierProductID").ToString Then
                strItem &= " (Seat# " & dtRow.Item("SeatName").ToString & ")" & Space(1)
            End If

            ' Prints the line total. For example, rate 2.50 times quantity 3 gives 7.50 in the
            ' FormatAmount pattern. A modifier with a zero rate gets only a space.
            If CInt(Val(GetOptionData(POSPrintOption, OptionID.PrintRateOnKOT, False))) = 1 Then
                If (dtRow.Item("ProductID").ToString <> dtRow.Item("ModifierProductID").ToString) _
                AndAlso dtRow.Item("SaleRate") = 0 Then
                    strItem &= AssignCmd(Command.Bold, False, True) & " "
                Else
                    strItem &= AssignCmd(Command.Bold, False, True) & Format(dtRow.Item("SaleRate") * dtRow.Item("Quantity"), HashTable4Print(Key.FormatAmount)).ToString
                End If
            End If
        End If

        strItem &= vbNewLine

        If (iPrintProductNameKOT = 57 Or _
        iPrintProductNameKOT = 1) _
         And dtRow.Item("ItemProductName").ToString <> "" Then
            ' The indent is the serial and code column widths plus one separator each, which
            ' aligns the text under the name.
            strItem = strItem & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & dtRow.Item("ItemProductName").ToString & vbNewLine
        End If

        If (iPrintProductNameOtherKOT = 57 Or _
        iPrintProductNameOtherKOT = 1) _
         And dtRow.Item("ItemPrintNameOther").ToString <> "" Then
            strItem = strItem & Space(iSrlNumberColumn + 1 + iItemCodeColumn + 1) & dtRow.Item("ItemPrintNameOther").ToString & vbNewLine
        End If

        ' Remarks go on their own line, indented two spaces.
        If CStr(dtRow.Item("Remarks")) <> "" Then
            strItem = strItem & Space(2) & CStr(dtRow.Item("Remarks")) & vbNewLine
        End If

        ' The reason name is added for any positive ID, whether or not bCancel is set.
        If CInt(dtRow("CancellationReasonID")) > 0 Then
            strItem &= dtRow.Item("CancellationReasonName").ToString & vbNewLine
        End If

        Return strItem

    End Function
End Class
