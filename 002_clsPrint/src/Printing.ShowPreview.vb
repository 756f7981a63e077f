' Builds the data set behind a printable report, links its tables, and then opens either the
' report designer or one or more print previews. The tag string supplies the report number, a
' serial number, a format file name, a design flag and a header value as tilde-separated fields.
' Report 37 calls a stored procedure built here; every other report gets its query from
' GetPreviewQuery. For many reports, a Hashtable records where each logical table sits in the
' result, and the DataRelation code reads positions from it, so the Select Case that fills it must
' run first. Class members ServerLocation, fsoFile, strQuery and EmailID are read or written along
' the way.
Imports DevExpress.Utils

Partial Public Class Printing

    ''' <summary>
    ''' Parameters after strConstring mostly pass straight to GetPreviewQuery. iAttachmentType =
    ''' None means an interactive run, where a wait dialog and message boxes appear; any other value
    ''' suppresses them. strFiles is read from index 1 upward, so element 0 is never used. strFile
    ''' and bPrintInvoice only matter for report 75.
    ''' </summary>
    Public Sub ShowPreview(ByVal strTag As String, ByVal strConstring As String, ByVal StationName As String, ByVal MainDateDisplayFormat As String, _
                               ByVal MainTimeDisplayFormat As String, ByVal WindowsPrintOption As String, ByVal VoucherOption As String, ByVal DigitAfterDecimalRateANDAmount As Integer, _
                               ByVal DigitAfterDecimalQty As Integer, ByVal DigitAfterDecimalPercent As Integer, ByVal DigitAfterDecimalTax As Integer, _
                               ByVal DateRptFrom As String, ByVal DateRFrom As String, ByVal DateRptTo As String, _
                               ByVal MLCurrentLocation As Integer, ByVal MLReportLocation As String, Optional ByVal IsCheck As Boolean = False, _
                               Optional ByVal iAttachmentType As EmailAttachmentType = EmailAttachmentType.None, Optional ByVal bFastPrint As Boolean = False, _
                               Optional ByVal bDirectPrint As Boolean = False, Optional ByVal strCouponString As String = "", Optional ByVal iBilledTo As Integer = -1, _
                               Optional ByVal bPrintInvoice As Boolean = False, Optional ByVal strFile As String = "", Optional ByVal strSessionID As String = "", _
                               Optional strFiles As String() = Nothing)
        ' Maps a Table enum value, cast to Integer, to that table's index in dsData. A role that
        ' is never added returns Nothing from the Hashtable, and CInt(Nothing) is 0, so such a
        ' lookup lands on the first table.
        Dim hshTable As New Hashtable
        ' Stays 0 when tag field 2 is empty or not numeric; a zero serial makes field 5 the header
        ' value sent to GetPreviewQuery.
        Dim dblSerialNumber As Double = 0.0
        Dim iBillNumber As Integer
        Dim dsData As DataSet
        Dim strHeader As String = ""
        Dim FormatFile As String = ""
        Dim DesignerView As Boolean = False
        Dim DXwaitForm As WaitDialogForm = Nothing

        ' Tag parsing runs in a Try whose Catch does nothing, so a failure part-way keeps the
        ' values set up to that point, including the unconverted strTag.
        Try
            ' Design mode accepts an empty field 3: FormatFile then stays empty, no message is
            ' shown, and the designer is opened without a file path.
            If FindCodeAtPosition(strTag, "~", 4) = "Design" Then
                DesignerView = True
                If (FindCodeAtPosition(strTag, "~", 3) <> "") Then ''''Question (report id) : Which File To Reproduce
                    FormatFile = ServerLocation.ToString & ("FormatFiles\" & FindCodeAtPosition(strTag, "~", 3))
                End If
            Else
                DesignerView = False
                ' Preview mode needs a format file name. Without one, the method returns before
                ' any query runs or any wait dialog exists, and shows a message only in
                ' interactive runs.
                If FindCodeAtPosition(strTag, "~", 3) = "" Then
                    ''''Question (report id) : Which File To Reproduce
                    If iAttachmentType = EmailAttachmentType.None Then
                        DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.FormatFileMissing, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
                    End If
                    Exit Sub
                End If
                FormatFile = ServerLocation.ToString & ("FormatFiles\" & FindCodeAtPosition(strTag, "~", 3))
            End If
            ' A missing format file only produces a warning. The query and relation building still
            ' run, and preview receives the missing path.
            If fsoFile.FileExists(FormatFile) = False Then
                If iAttachmentType = EmailAttachmentType.None Then
                    DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", My.Resources.clsPrint.FormatFileMissing, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
                End If
            End If
            ' Val reads leading digits and gives 0 for empty or non-numeric text. For example,
            ' "1052abc" gives 1052 and "" gives 0.
            dblSerialNumber = Val(FindCodeAtPosition(strTag, "~", 2))
            ' In the nested call made for report 75, field 2 is empty, so this branch takes field
            ' 5, the quoted reservation id list, as strHeader.
            If (dblSerialNumber = 0) Then
                strHeader = FindCodeAtPosition(strTag, "~", 5)
            End If
            ' Normalises the report number through Integer. For example, "037" becomes "37".
            ' Non-numeric text throws here and is absorbed by the Catch above.
            strTag = CStr(CInt(FindCodeAtPosition(strTag, "~", 1)))
        Catch ex As Exception

        End Try
        ' The dialog exists only in interactive runs, so each later Close is guarded by the same
        ' attachment test or a null check.
        If (iAttachmentType = EmailAttachmentType.None) Then
            DXwaitForm = New WaitDialogForm(ChangeLanguageText("Please Wait", False))
        End If
        dsData = Nothing
        iBillNumber = 0
        ''''''Generating Dataset''''''
        If CInt(strTag) = 37 Then
            ' The Header option packs an image path and text as "image*line*line". Text before the
            ' first asterisk is the image path, and the rest becomes print text with each
            ' remaining asterisk turned into a line break. For example, "logo.png*Shop*Street"
            ' gives image "logo.png" and text "Shop" CRLF "Street".
            Dim h_FooterPrintOption As String = GetOptionData(WindowsPrintOption, OptionID.Header, False)
            Dim h_FooterHeaderImagePath As String = ""
            Dim h_DocumentTitle As String = GetOptionData(WindowsPrintOption, OptionID.DocumentTitle, False)
            ' Asterisks in the Footer option act as line separators and become CRLF.
            Dim h_Footer As String = Replace(GetOptionData(WindowsPrintOption, OptionID.Footer, False), "*", vbCrLf)

            If h_FooterPrintOption <> "" Then
                ' Without any asterisk, the whole option value is treated as the image path and no
                ' header text is sent.
                If InStr(h_FooterPrintOption, "*") > 0 Then
                    h_FooterHeaderImagePath = Mid(h_FooterPrintOption, 1, InStr(h_FooterPrintOption, "*") - 1)
                    ' The length passed to Mid is one more than the characters left, and Mid stops
                    ' at the end of the string, so this takes everything after the first asterisk.
                    h_FooterPrintOption = Mid(h_FooterPrintOption, InStr(h_FooterPrintOption, "*") + 1, _
                                              Len(h_FooterPrintOption) - InStr(h_FooterPrintOption, "*") + 1)
                    h_FooterPrintOption = Replace(h_FooterPrintOption, "*", vbCrLf)
                Else
                    h_FooterHeaderImagePath = Replace(h_FooterPrintOption, "*", vbCrLf)
                    h_FooterPrintOption = ""
                End If
            End If
            ' Makes sure the footer argument is text before it is quoted into the procedure call
            ' below.
            If h_Footer Is Nothing Then
                h_Footer = ""
            End If

            ' Text arguments are wrapped in single quotes with embedded quotes doubled, so values
            ' such as O'Brien stay inside their T-SQL literals. The digit counts and the serial
            ' number are written unquoted. strQuery is a class member, not a local.
            strQuery = "EXEC sp_TouchPOSBillPrint '" & Replace(h_FooterPrintOption, "'", "''") & "', '" & Replace(h_FooterHeaderImagePath, "'", "''") & "', '" & Replace(h_DocumentTitle, "'", "''") & "', '" & Replace(h_Footer, "'", "''") & "' ," & DigitAfterDecimalRateANDAmount & ", " & DigitAfterDecimalQty & ", " & DigitAfterDecimalPercent & ", " & DigitAfterDecimalTax & ", " & dblSerialNumber & ", '" & Replace(MainDateDisplayFormat, "'", "''") & "', '" & Replace(MainTimeDisplayFormat, "'", "''") & "' , '" & Replace(ServerLocation, "'", "''") & "', '" & Replace(strSessionID, "'", "''") & "'"

            dsData = clsDataAccess.ExecuteDataSet(strConstring, strQuery, 600, False, False)
        Else
            ' Every report except 37 takes its SQL from GetPreviewQuery, which receives the serial
            ' number and header value parsed from the tag.
            Dim sPreviewQuery As String = GetPreviewQuery(strTag, strConstring, StationName, MainDateDisplayFormat, MainTimeDisplayFormat, WindowsPrintOption, _
                                       VoucherOption, DigitAfterDecimalRateANDAmount, DigitAfterDecimalQty, DigitAfterDecimalPercent, DigitAfterDecimalTax, _
                                       DateRptFrom, DateRFrom, DateRptTo, MLCurrentLocation, MLReportLocation, dblSerialNumber, strHeader, strCouponString, iBilledTo, strSessionID)
            dsData = clsDataAccess.ExecuteDataSet(strConstring, sPreviewQuery, 600, True, False)
        End If

        ' Assigns each logical table role its position in dsData for report numbers that use role
        ' lookups. Reports not listed here, such as 22, 53, 56, 58, 72 and 78, add nothing and are
        ' handled later through fixed table indices.
        Select Case CInt(strTag)
            Case 3 '''Sale Order Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ContainerDetail), 1)
                hshTable.Add(CInt(Table.ContainerSummary), 2)
                hshTable.Add(CInt(Table.ProductUDF), 3)
            Case 7, 89 '''Standard Prepared Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ChargesDetail), 3)
                hshTable.Add(CInt(Table.ProductUDF), 4)
                hshTable.Add(CInt(Table.AccountUDF), 5)
            Case 45 '''Standard Tax Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.AccountUDF), 7)
            Case 46 '''Standard Bill Of Supply
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.AccountUDF), 7)
            Case 1 '''Standard Proforma Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.AccountUDF), 7)
            Case 9 '''Standard Invoice and Bill
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.AccountUDF), 7)
            Case 16, 87, 88 '''Standard Order Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ChargesDetail), 3)
                hshTable.Add(CInt(Table.OrderChild), 4)
                hshTable.Add(CInt(Table.Payment), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.CustomerUDF), 7)
            Case 43, 44 '''Standard Credit Note/Debit Note
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.CustomerUDF), 7)
            Case 73 '''Standard Pos Credit Note/Debit Note
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
            ' The POS invoice uses the largest layout, thirteen tables at positions 0 to 12, and
            ' all thirteen are linked further down.
            Case 10 '''Standard POS Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.GiftVoucher), 6)
                hshTable.Add(CInt(Table.Payment), 7)
                hshTable.Add(CInt(Table.ProductUDF), 8)
                hshTable.Add(CInt(Table.CustomerUDF), 9)
                hshTable.Add(CInt(Table.Packages), 10)
                hshTable.Add(CInt(Table.Employee), 11)
                hshTable.Add(CInt(Table.CreditNote), 12)

                ' Counts a print on the sale only when previewing interactively. For example,
                ' IsPrinted 0 becomes 1 on the first preview. Email or attachment runs leave the
                ' counter unchanged.
                If (iAttachmentType = EmailAttachmentType.None) Then
                    clsDataAccess.ExecuteNonQuery(strConstring, "UPDATE SaleHeader SET IsPrinted = IsPrinted + 1 WHERE SerialNumber=" & dblSerialNumber, 600, False, False)
                End If
            Case 11 '''Standard Gift Invoice
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ContainerDetail), 3)
                hshTable.Add(CInt(Table.ContainerSummary), 4)
                hshTable.Add(CInt(Table.ChargesDetail), 5)
                hshTable.Add(CInt(Table.Payment), 6)
                hshTable.Add(CInt(Table.ProductUDF), 7)
                hshTable.Add(CInt(Table.CustomerUDF), 8)
            Case 37 '''Standard KOT Receipt
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.TaxSummary), 1)
                hshTable.Add(CInt(Table.TaxDetail), 2)
                hshTable.Add(CInt(Table.ChargesDetail), 3)
                hshTable.Add(CInt(Table.GiftVoucher), 4)
                hshTable.Add(CInt(Table.Payment), 5)
                hshTable.Add(CInt(Table.ProductUDF), 6)
                hshTable.Add(CInt(Table.CustomerUDF), 7)

                ' Unlike report 10, this increment is not tied to the attachment type, so every
                ' run of report 37 raises IsPrinted by one.
                clsDataAccess.ExecuteNonQuery(strConstring, "UPDATE SaleHeader SET IsPrinted = IsPrinted + 1 WHERE SerialNumber=" & dblSerialNumber, 600, False, False)
            Case 5 '''Standard Challan
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ContainerDetail), 1)
                hshTable.Add(CInt(Table.ContainerSummary), 2)
                hshTable.Add(CInt(Table.ProductUDF), 3)
            Case 17 '''Standard Prepared Challan
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ContainerDetail), 1)
                hshTable.Add(CInt(Table.ContainerSummary), 2)
                hshTable.Add(CInt(Table.ProductUDF), 3)
            Case 49 '''Standard Quotation
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 18 '''prepared Quotation
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 12 '''Standard Debit Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 13 '''Standard Credit Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 14 '''Standard contra Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 15 '''Standard Journal Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 27 '''Standard On Account Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 50 '''Standard Purchase Order
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 51 '''Standard Purchase Bill
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 38 '''Bar Code Print
                hshTable.Add(CInt(Table.Header), 0)
            Case 19 '''Standard Container Bar Code
                hshTable.Add(CInt(Table.Header), 0)
            Case 20 '''Standard Product Bar Code 1
                hshTable.Add(CInt(Table.Header), 0)
            Case 24 '''Standard Payment Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 25, 76 '''Standard Receipt Voucher
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.CostCenterDetail), 1)
                hshTable.Add(CInt(Table.ReferenceDetail), 2)
            Case 23 '''Touch Screen Container Bar Code
                hshTable.Add(CInt(Table.Header), 0)
            Case 26 '''Standard Container Bar Code
                hshTable.Add(CInt(Table.Header), 0)
            Case 33 '''Barcode Printing from Sale 
                hshTable.Add(CInt(Table.Header), 0)
            Case 28 '''customer Bar Code Print
                hshTable.Add(CInt(Table.Header), 0)
            Case 81 '''Standard GatePass
                hshTable.Add(CInt(Table.Header), 0)
            Case 29 '''Stock Transfer
                hshTable.Add(CInt(Table.Header), 0)
            Case 30 '''Standard QTY Certificate
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 31 '''Standard Productionsheet
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 34 '''Standard Store Issue
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 32 '''Standard Sale Form 15 CB
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 35 '''Standard Sale Form 15H
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
            Case 39 '''Standard Container Bar Code Barcode.Lib
                hshTable.Add(CInt(Table.Header), 0)
            Case 42 '''Standard Container Bar Code Barcode.Lib
                hshTable.Add(CInt(Table.Header), 0)
            Case 54 '''Standard Ledger Bar Code Print
                hshTable.Add(CInt(Table.Header), 0)
            Case 75 '''Standard Reservation Bar Code Print
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.Company), 1)
            Case 77 '''Standard Photo Certificate
                hshTable.Add(CInt(Table.Header), 0)
                hshTable.Add(CInt(Table.ProductUDF), 1)
        End Select

        ' Container relations apply only to reports whose Select Case above mapped both
        ' ContainerDetail and ContainerSummary. Any report added to this list needs both roles
        ' mapped first.
        If CInt(strTag) = 45 Or CInt(strTag) = 46 Or CInt(strTag) = 1 Or CInt(strTag) = 9 _
            Or CInt(strTag) = 43 Or CInt(strTag) = 44 Or CInt(strTag) = 10 Or CInt(strTag) = 11 _
            Or CInt(strTag) = 5 Or CInt(strTag) = 17 Or CInt(strTag) = 3 Then
            ' The parent key is the header's ProductChildID when that column exists, otherwise
            ' ProductCode; the child key is always ProductChildID. Passing False for
            ' createConstraints means no unique or foreign-key constraints are created, so
            ' duplicate header keys and unmatched container rows are accepted.
            dsData.Relations.Add("ContainerDetail", _
                                    CType(IIf(dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ProductChildID") Is Nothing, dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ProductCode"), dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ProductChildID")), DataColumn), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.ContainerDetail)))).Columns("ProductChildID"), False)
            dsData.Relations.Add("ContainerSummary", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.ContainerSummary)))).Columns("SerialNumber"), False)
        End If
        ' Named TaxSummary but built on the TaxDetail role, joining header to tax rows by
        ' SerialNumber.
        If CInt(strTag) = 45 Or CInt(strTag) = 46 Or CInt(strTag) = 1 Or CInt(strTag) = 9 _
            Or CInt(strTag) = 43 Or CInt(strTag) = 44 Or CInt(strTag) = 10 Or CInt(strTag) = 11 Then
            dsData.Relations.Add("TaxSummary", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.TaxDetail)))).Columns("SerialNumber"), False)
        End If
        ' Every report listed here maps a ChargesDetail role above. Report 37's mapping comes from
        ' the same Select Case, even though its data came from the stored procedure.
        If CInt(strTag) = 7 Or CInt(strTag) = 89 Or CInt(strTag) = 45 Or CInt(strTag) = 46 Or CInt(strTag) = 1 Or _
            CInt(strTag) = 9 Or CInt(strTag) = 16 Or CInt(strTag) = 87 Or CInt(strTag) = 88 Or CInt(strTag) = 43 Or CInt(strTag) = 44 Or _
            CInt(strTag) = 10 Or CInt(strTag) = 11 Or CInt(strTag) = 37 Then
            dsData.Relations.Add("ChargesDetail", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.ChargesDetail)))).Columns("SerialNumber"), False)
        End If
        If CInt(strTag) = 16 Or CInt(strTag) = 87 Or CInt(strTag) = 88 Then
            dsData.Relations.Add("OrderChild", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.OrderChild)))).Columns("SerialNumber"), False)
        End If
        ' Product user fields are joined on ProductID. For reports such as 18, 30 and 49, the role
        ' sits at index 1 because only Header precedes it.
        Select Case CInt(strTag)
            Case 1, 3, 5, 7, 9, 10, 11, 16, 17, 18, 30, 31, 32, 34, 35, 37, 43, 44, 45, 46, 49, 77, 87, 88, 89
                dsData.Relations.Add("ProductUDF", _
                                        dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ProductID"), _
                                        dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.ProductUDF)))).Columns("ProductID"), False)
        End Select
        ' Payment rows join the header on SerialNumber for the order, POS, gift and KOT layouts.
        Select Case CInt(strTag)
            Case 16, 87, 88, 10, 11, 37
                dsData.Relations.Add("Payment", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Payment)))).Columns("SerialNumber"), False)
        End Select
        ' The two branches are exclusive. Prepared, tax and proforma layouts join extra fields
        ' through AccountID, while sales-counter and note layouts join through CustomerID.
        Select Case CInt(strTag)
            Case 1, 7, 9, 45, 46, 89
                dsData.Relations.Add("AccountUDF", _
                                        dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("AccountID"), _
                                        dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.AccountUDF)))).Columns("AccountID"), False)
            Case 10, 11, 16, 37, 43, 44, 87, 88
                dsData.Relations.Add("CustomerUDF", _
                              dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("CustomerID"), _
                              dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.CustomerUDF)))).Columns("CustomerID"), False)
        End Select
        ' For the POS invoice, employee rows match on the pair SerialNumber and ProductChildID, so
        ' each line item gets its own employees. Packages and credit notes match on SerialNumber
        ' alone.
        If CInt(strTag) = 10 Then
            dsData.Relations.Add("Employee", _
                        New DataColumn() {dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ProductChildID")}, _
                        New DataColumn() {dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Employee)))).Columns("SerialNumber"), dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Employee)))).Columns("ProductChildID")}, False)
            dsData.Relations.Add("Packets", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Packages)))).Columns("SerialNumber"), False)
            dsData.Relations.Add("CreditNote", _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber"), _
                                    dsData.Tables.Item(CInt(hshTable.Item(CInt(Table.CreditNote)))).Columns("SerialNumber"), False)
        End If


        ''''''For Official''''''
        If CInt(strTag) = 72 Then
            ' Uses fixed indices 0 and 2. This overload of Relations.Add creates constraints, so
            ' parent SerialNumber values must be unique and child values must exist in the parent.
            ' Any exception from relation building here falls outside both Try blocks and reaches
            ' the caller.
            Dim ColMaster As DataColumn = dsData.Tables(0).Columns("SerialNumber")
            Dim ColDetail As DataColumn = dsData.Tables(2).Columns("SerialNumber")
            dsData.Relations.Add("Payment", ColMaster, ColDetail)
        End If

        '1
        If (CInt(strTag) = 62 Or CInt(strTag) = 63 Or CInt(strTag) = 64 Or CInt(strTag) = 65 Or CInt(strTag) = 66 Or _
           CInt(strTag) = 67 Or CInt(strTag) = 68 Or CInt(strTag) = 69 Or CInt(strTag) = 70 Or CInt(strTag) = 71 Or _
           CInt(strTag) = 82 Or CInt(strTag) = 83 Or CInt(strTag) = 84 Or CInt(strTag) = 85 Or CInt(strTag) = 86 Or _
           CInt(strTag) = 90 Or CInt(strTag) = 91) Then
            ' Links table 0 to each table from 1 to Count-2 through LinkLoc, leaving out the last
            ' table. For example, 5 tables produce EmailReport1 to EmailReport3, and 2 tables
            ' produce no relations. The loop index gives each relation a unique name.
            If dsData.Tables.Count - 1 > 1 Then
                For x = 1 To dsData.Tables.Count - 2
                    Dim ColMaster As DataColumn = dsData.Tables(0).Columns("LinkLoc")
                    Dim ColDetail As DataColumn = dsData.Tables(x).Columns("LinkLoc")
                    dsData.Relations.Add("EmailReport" & x, ColMaster, ColDetail)
                Next
            End If
        End If

        '2
        If CInt(strTag) = 58 Or CInt(strTag) = 59 Then
            ' Builds a two-level chain: header to detail on ReservationID, then detail to
            ' sub-detail on GroupOn.
            Dim ColMaster As DataColumn = dsData.Tables(0).Columns("ReservationID")
            Dim ColDetail As DataColumn = dsData.Tables(1).Columns("ReservationID")
            dsData.Relations.Add("ResHeaderDetail", ColMaster, ColDetail, False)
            Dim ColDetail1 As DataColumn = dsData.Tables(1).Columns("GroupOn")
            Dim ColDetail2 As DataColumn = dsData.Tables(2).Columns("GroupOn")
            dsData.Relations.Add("ResSubDetail", ColDetail1, ColDetail2, False)
        End If


        '3.This is for Ledger Print. Do not remove
        If CInt(strTag) = 53 Or CInt(strTag) = 74 Or CInt(strTag) = 79 Or CInt(strTag) = 80 Then

            ' An empty account table ends the method quietly after closing the wait dialog. These
            ' ledger reports expect at least twelve result tables, in the order named below.
            If dsData IsNot Nothing AndAlso dsData.Tables(0).Rows.Count = 0 Then
                If DXwaitForm IsNot Nothing Then
                    DXwaitForm.Close()
                End If
                Exit Sub
            End If

            ' Names are assigned by position, so the order of result sets returned by the query
            ' must match this list.
            dsData.Tables(0).TableName = "Account"
            dsData.Tables(1).TableName = "Location"
            dsData.Tables(2).TableName = "Opening"
            dsData.Tables(3).TableName = "Others"
            dsData.Tables(4).TableName = "Journal Header"
            dsData.Tables(5).TableName = "Journal Detail"
            dsData.Tables(6).TableName = "Sale Header"
            dsData.Tables(7).TableName = "Sale Detail"
            dsData.Tables(8).TableName = "Sale Return Header"
            dsData.Tables(9).TableName = "Sale Return Detail"
            dsData.Tables(10).TableName = "Receipt Header"
            dsData.Tables(11).TableName = "Receipt Detail"

            ' One AccountID column on the account table is the parent of five relations, to
            ' opening, journal, sale, sale return and receipt headers. Location and Others stay
            ' unlinked.
            Dim ColMasterAccountID As DataColumn = dsData.Tables(0).Columns("AccountID")

            Dim ColSubOpeningAccountID As DataColumn = dsData.Tables(2).Columns("AccountID")
            dsData.Relations.Add("Opening", ColMasterAccountID, ColSubOpeningAccountID, False)

            Dim ColSubJournalHeaderAccountID As DataColumn = dsData.Tables(4).Columns("AccountID")
            dsData.Relations.Add("JournalHeader", ColMasterAccountID, ColSubJournalHeaderAccountID, False)

            Dim ColSubSaleHeaderAccountID As DataColumn = dsData.Tables(6).Columns("AccountID")
            dsData.Relations.Add("SaleHeader", ColMasterAccountID, ColSubSaleHeaderAccountID, False)

            Dim ColSubSaleReturnHeaderAccountID As DataColumn = dsData.Tables(8).Columns("AccountID")
            dsData.Relations.Add("SaleReturnHeader", ColMasterAccountID, ColSubSaleReturnHeaderAccountID, False)

            Dim ColSubRectPmntHeaderAccountID As DataColumn = dsData.Tables(10).Columns("AccountID")
            dsData.Relations.Add("RectPmntHeader", ColMasterAccountID, ColSubRectPmntHeaderAccountID, False)

            '---------Details Relation---------
            Dim ColJournalHeaderDetailSerialNumber(1) As DataColumn
            ' Journal details attach on the composite key SerialNumber plus AccountID, so a
            ' voucher's rows split per account.
            ColJournalHeaderDetailSerialNumber(0) = dsData.Tables(4).Columns("SerialNumber")
            ColJournalHeaderDetailSerialNumber(1) = dsData.Tables(4).Columns("AccountID")

            Dim ColChildDetailSerialNumber(1) As DataColumn
            ColChildDetailSerialNumber(0) = dsData.Tables(5).Columns("SerialNumber")
            ColChildDetailSerialNumber(1) = dsData.Tables(5).Columns("AccountID")
            dsData.Relations.Add("JournalHeaderDetail", ColJournalHeaderDetailSerialNumber, ColChildDetailSerialNumber, False)


            ' Sale and sale-return details attach to their headers on SerialNumber alone.
            Dim ColSaleHeaderDetailSerialNumber As DataColumn = dsData.Tables(6).Columns("SerialNumber")
            Dim ColChildSaleDetailSerialNumber As DataColumn = dsData.Tables(7).Columns("SerialNumber")
            dsData.Relations.Add("SaleHeaderDetail", ColSaleHeaderDetailSerialNumber, ColChildSaleDetailSerialNumber, False)

            Dim ColSaleReturnHeaderDetailSerialNumber As DataColumn = dsData.Tables(8).Columns("SerialNumber")
            Dim ColChildSaleReturnDetailSerialNumber As DataColumn = dsData.Tables(9).Columns("SerialNumber")
            dsData.Relations.Add("SaleReturnHeaderDetail", ColSaleReturnHeaderDetailSerialNumber, ColChildSaleReturnDetailSerialNumber, False)

            Dim ColRectHeaderDetailSerialNumber(2) As DataColumn
            Dim ColRectDetailSerialNumber(2) As DataColumn
            ' Receipt details match on three columns, SerialNumber, "Vch Name" and AccountID, all
            ' present in both tables 10 and 11.
            ColRectHeaderDetailSerialNumber(0) = dsData.Tables(10).Columns("SerialNumber")
            ColRectHeaderDetailSerialNumber(1) = dsData.Tables(10).Columns("Vch Name")
            ColRectHeaderDetailSerialNumber(2) = dsData.Tables(10).Columns("AccountID")
            ColRectDetailSerialNumber(0) = dsData.Tables(11).Columns("SerialNumber")
            ColRectDetailSerialNumber(1) = dsData.Tables(11).Columns("Vch Name")
            ColRectDetailSerialNumber(2) = dsData.Tables(11).Columns("AccountID")
            dsData.Relations.Add("RectHeaderDetail", ColRectHeaderDetailSerialNumber, ColRectDetailSerialNumber, False)

            ' Sets the class-level EmailID from the first account row, for use elsewhere in the
            ' class.
            EmailID = CStr(dsData.Tables(0).Rows(0).Item("Email"))

            ' Report 80 uses the two customer email columns instead, joined with "; " when both
            ' are filled. For example, values A and B give "A; B", and an empty first value with B
            ' gives "B".
            If CInt(strTag) = 80 Then
                EmailID = ""
                If dsData.Tables(0).Rows(0).Item("Email4Cust") <> "" Then
                    EmailID = CStr(dsData.Tables(0).Rows(0).Item("Email4Cust"))
                End If

                If dsData.Tables(0).Rows(0).Item("Email4CustA") <> "" Then
                    EmailID &= IIf(Not EmailID = "", "; ", "") & dsData.Tables(0).Rows(0).Item("Email4CustA")
                End If
            End If
        End If

        '4 Attendance Header
        If CInt(strTag) = 56 Then


            ' Tables are named by position and then looked up by name, so the query's result order
            ' must match this list.
            dsData.Tables(0).TableName = "Employee"
            dsData.Tables(1).TableName = "Company"
            dsData.Tables(2).TableName = "Attendance"
            dsData.Tables(3).TableName = "Earning"
            dsData.Tables(4).TableName = "Deduction"
            dsData.Tables(5).TableName = "Location"


            ' Employee rows parent Attendance, Earning and Deduction through EmpID. Company and
            ' Location stay unlinked.
            Dim ColMasterAccountID As DataColumn = dsData.Tables("Employee").Columns("EmpID")

            Dim ColSubOpeningAccountID As DataColumn = dsData.Tables("Attendance").Columns("EmpID")
            dsData.Relations.Add("Attendance", ColMasterAccountID, ColSubOpeningAccountID, False)

            Dim ColSubJournalHeaderAccountID As DataColumn = dsData.Tables("Earning").Columns("EmpID")
            dsData.Relations.Add("Earning", ColMasterAccountID, ColSubJournalHeaderAccountID, False)

            Dim ColSubSaleHeaderAccountID As DataColumn = dsData.Tables("Deduction").Columns("EmpID")
            dsData.Relations.Add("Deduction", ColMasterAccountID, ColSubSaleHeaderAccountID, False)

        End If

        ' Report 22 links table 0 to table 1 by AccountID to LedgerID. Table 1 then links to table
        ' 3 on LedgerID and SerialNumber, and to table 4 on those two plus ToBy. Table 2 is not
        ' linked.
        If CInt(strTag) = 22 Then 'This is for Ledger Print. Do not remove
            Dim ColMasterAccountID As DataColumn = dsData.Tables(0).Columns("AccountID")
            Dim ColSubOpeningAccountID As DataColumn = dsData.Tables(1).Columns("LedgerID")
            dsData.Relations.Add("MasterDetail", ColMasterAccountID, ColSubOpeningAccountID, False)

            Dim ColSubJournalDetailAccountID(1) As DataColumn
            ColSubJournalDetailAccountID(0) = dsData.Tables(1).Columns("LedgerID")
            ColSubJournalDetailAccountID(1) = dsData.Tables(1).Columns("SerialNumber")

            Dim ColMainJournalDetailID(1) As DataColumn
            ColMainJournalDetailID(0) = dsData.Tables(3).Columns("AccountID")
            ColMainJournalDetailID(1) = dsData.Tables(3).Columns("SerialNumber")
            dsData.Relations.Add("CostCenterDetail", ColSubJournalDetailAccountID, ColMainJournalDetailID, False)

            Dim ColSubJournalDetailToBy(2) As DataColumn
            ColSubJournalDetailToBy(0) = dsData.Tables(1).Columns("LedgerID")
            ColSubJournalDetailToBy(1) = dsData.Tables(1).Columns("SerialNumber")
            ColSubJournalDetailToBy(2) = dsData.Tables(1).Columns("ToBy")

            Dim ColMainJournalDetailToBy(2) As DataColumn
            ColMainJournalDetailToBy(0) = dsData.Tables(4).Columns("AccountID")
            ColMainJournalDetailToBy(1) = dsData.Tables(4).Columns("SerialNumber")
            ColMainJournalDetailToBy(2) = dsData.Tables(4).Columns("ToBy")
            dsData.Relations.Add("ReferenceDetail", ColSubJournalDetailToBy, ColMainJournalDetailToBy, False)

            ' Replaces whatever file the tag named with LedgerPrint.repx; the preview step below
            ' also ignores strFiles for this report.
            FormatFile = ServerLocation.ToString() & ("FormatFiles\" & "LedgerPrint.repx")
            ''''Opening and sub ledger total(on account) Relations
            Dim ColMasterAccountOnAccountID As DataColumn = dsData.Tables(0).Columns("AccountID")
            ' Table 5 holds the on-account summary and joins the account master on AccountID.
            Dim ColSubAccountOnAccountID As DataColumn = dsData.Tables(5).Columns("AccountID")
            dsData.Relations.Add("OS Summary", ColMasterAccountOnAccountID, ColSubAccountOnAccountID, False)
            '''''Email ID Assignment''''''
            If dsData.Tables(0).Rows.Count <= 0 Then
                If DXwaitForm IsNot Nothing Then
                    DXwaitForm.Close()
                End If
                Exit Sub
            End If
            EmailID = CStr(dsData.Tables(0).Rows(0).Item("Ledger_Email"))
        End If
        ' Voucher-style reports join cost-centre rows to the header on AccountID, with both
        ' positions taken from the role map (1 and 2).
        If CInt(strTag) = 27 Or CInt(strTag) = 14 Or CInt(strTag) = 13 _
            Or CInt(strTag) = 12 Or CInt(strTag) = 15 Or CInt(strTag) = 50 _
            Or CInt(strTag) = 51 Or CInt(strTag) = 24 Or CInt(strTag) = 25 Or CInt(strTag) = 76 Then

            Dim ColMasterSerialNumber As DataColumn = dsData.Tables(CInt(hshTable.Item(CInt(Table.Header)))).Columns("AccountID")
            Dim ColChildSerialNumber As DataColumn = dsData.Tables(CInt(hshTable.Item(CInt(Table.CostCenterDetail)))).Columns("AccountID")
            dsData.Relations.Add("CostCenterDetail", ColMasterSerialNumber, ColChildSerialNumber, False)

            Dim ColHeaderLedger() As DataColumn
            Dim ColDetailLedger() As DataColumn
            ' ReDim(2) gives three key columns and ReDim(0) gives one. Payment and receipt
            ' vouchers match references on AccountID, SerialNumber and ToBy; the other vouchers
            ' match on AccountID only.
            If (CInt(strTag) = 24 Or CInt(strTag) = 25 Or CInt(strTag) = 76) Then
                ReDim ColHeaderLedger(2)
                ReDim ColDetailLedger(2)
                ColHeaderLedger(0) = dsData.Tables(CInt(hshTable.Item(CInt(Table.Header)))).Columns("AccountID")
                ColHeaderLedger(1) = dsData.Tables(CInt(hshTable.Item(CInt(Table.Header)))).Columns("SerialNumber")
                ColHeaderLedger(2) = dsData.Tables(CInt(hshTable.Item(CInt(Table.Header)))).Columns("ToBy")
                ColDetailLedger(0) = dsData.Tables(CInt(hshTable.Item(CInt(Table.ReferenceDetail)))).Columns("AccountID")
                ColDetailLedger(1) = dsData.Tables(CInt(hshTable.Item(CInt(Table.ReferenceDetail)))).Columns("SerialNumber")
                ColDetailLedger(2) = dsData.Tables(CInt(hshTable.Item(CInt(Table.ReferenceDetail)))).Columns("ToBy")
            Else
                ReDim ColHeaderLedger(0)
                ReDim ColDetailLedger(0)
                ColHeaderLedger(0) = dsData.Tables(CInt(hshTable.Item(CInt(Table.Header)))).Columns("AccountID")
                ColDetailLedger(0) = dsData.Tables(CInt(hshTable.Item(CInt(Table.ReferenceDetail)))).Columns("AccountID")
            End If
            dsData.Relations.Add("ReferenceDetail", ColHeaderLedger, ColDetailLedger, False)
        End If
        '6
        If CInt(strTag) = 78 Then
            ' Report 78 uses one customer table as parent of three relations, to tables 1, 2 and
            ' 3, all keyed on CustomerID.
            Dim ColMasterClientID As DataColumn = dsData.Tables(0).Columns("CustomerID")
            Dim ColDetailClientID As DataColumn = dsData.Tables(1).Columns("CustomerID")
            dsData.Relations.Add("Pending_Order_UnReserved", ColMasterClientID, ColDetailClientID, False)


            Dim ColMasterClientID2 As DataColumn = dsData.Tables(0).Columns("CustomerID")
            Dim ColDetailClientID2 As DataColumn = dsData.Tables(2).Columns("CustomerID")
            dsData.Relations.Add("Pending_Order_Reserved", ColMasterClientID2, ColDetailClientID2, False)

            Dim ColMasterClientID3 As DataColumn = dsData.Tables(0).Columns("CustomerID")
            Dim ColDetailClientID3 As DataColumn = dsData.Tables(3).Columns("CustomerID")
            dsData.Relations.Add("Last_Done_Services", ColMasterClientID3, ColDetailClientID3, False)
        End If

        ''''''Commonly for all reports''''''
        ''''''Do not keep any line after this paragraph


        dsData.Tables(dsData.Tables.Count - 1).TableName = "Session Detail"

        '''''For Same Product with multiple container print
        Select Case CInt(strTag)
            ' Flattens header and container rows into a single table: one row per matching
            ' container row, or one row with empty Cont_ columns when none match. For example, a
            ' product with two container rows yields two result rows. Container data is at index 1
            ' for reports 3, 5 and 17 and at index 3 otherwise, matching the role map.
            Case 1, 3, 5, 9, 10, 11, 17, 43, 44, 45, 46
                Dim dtResult As New DataTable
                Dim dtTemp As New DataTable
                Dim colNew As DataColumn
                Dim iContainerTable As Integer = CInt(IIf(CInt(strTag) = 5 Or CInt(strTag) = 17 Or CInt(strTag) = 3, 1, 3))
                Dim x As Integer, y As Integer, z As Integer, l As Integer, k As Integer
                Dim dRowNew As DataRow
                Dim strProductChildID As String = ""
                ' The result columns are all header columns followed by all container columns
                ' prefixed with "Cont_". The copy at 627 writes by position at an offset of the
                ' header column count, so this column order must be kept.
                For Each col As DataColumn In dsData.Tables(0).Columns
                    colNew = New DataColumn(col.Caption, col.DataType)
                    dtResult.Columns.Add(colNew)
                Next
                For Each col As DataColumn In dsData.Tables(iContainerTable).Columns
                    colNew = New DataColumn("Cont_" & col.Caption, col.DataType)
                    dtResult.Columns.Add(colNew)
                Next
                For x = 0 To dsData.Tables(0).Rows.Count - 1
                    dRowNew = dtResult.NewRow()
                    For l = 0 To dsData.Tables(0).Columns.Count - 1
                        dRowNew(l) = dsData.Tables(0).Rows(x)(l)
                    Next
                    ' Uses the same key choice as the ContainerDetail relation: ProductChildID if
                    ' present, otherwise ProductCode, compared as text with the container's
                    ' ProductChildID.
                    strProductChildID = CStr(dsData.Tables(0).Rows(x)(IIf(dsData.Tables(0).Columns("ProductChildID") Is Nothing, "ProductCode", "ProductChildID")))
                    Dim oSelectRows() As DataRow = dsData.Tables(iContainerTable).Select("ProductChildID = '" & strProductChildID & "'")
                    Dim flagAdded As Boolean = False
                    If oSelectRows.Length > 0 Then
                        dtTemp = oSelectRows.CopyToDataTable
                        If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                            For y = 0 To dtTemp.Rows.Count - 1
                                ' The first match fills the row already copied at 609; each
                                ' further match gets a fresh copy of the header values.
                                If y > 0 Then
                                    dRowNew = dtResult.NewRow()
                                    For k = 0 To dsData.Tables(0).Columns.Count - 1
                                        dRowNew(k) = dsData.Tables(0).Rows(x)(k)
                                    Next
                                End If
                                For z = 0 To dtTemp.Columns.Count - 1
                                    dRowNew(dsData.Tables(0).Columns.Count + z) = dtTemp.Rows(y)(z)
                                Next
                                dtResult.Rows.Add(dRowNew)
                                flagAdded = True
                            Next
                        End If
                    End If
                    ' A header row with no container match is still added once, so no product line
                    ' is lost.
                    If flagAdded = False Then
                        dtResult.Rows.Add(dRowNew)
                    End If
                Next
                dtResult.TableName = "Data With Container"
                ' Added after the "Session Detail" rename, so this table becomes the last one and
                ' Session Detail sits just before it.
                dsData.Tables.Add(dtResult)
        End Select
        ' No header rows means nothing to show. The method returns, closing the dialog only in
        ' interactive runs, where it was created.
        If dsData.Tables(0).Rows.Count < 1 Then
            If iAttachmentType = EmailAttachmentType.None Then
                DXwaitForm.Close()
            End If
            Exit Sub
        End If
        Try
            ' The designer receives the finished data set and FormatFile, which may be empty in
            ' design mode, and the method ends without previewing.
            If DesignerView = True Then
                If iAttachmentType = EmailAttachmentType.None Then
                    DXwaitForm.Close()
                End If
                ShowDesigner(dsData, FormatFile, CInt(strTag))
                Exit Sub
            Else
                If iAttachmentType = EmailAttachmentType.None Then
                    DXwaitForm.Close()
                End If
                ' One preview uses FormatFile. Otherwise each existing file in strFiles from index
                ' 1 gets its own preview with the same data set, missing ones are skipped, and
                ' FormatFile is not used. For example, {"", "A.repx", "B.repx"} previews A and B.
                If strFiles Is Nothing OrElse CInt(strTag) = 22 Then
                    'incase of Ledger print only one format file
                    ShowPrintPreview(dsData, FormatFile, CInt(strTag), IsCheck, iAttachmentType, bFastPrint, bDirectPrint)
                Else
                    For dFiles As Integer = 1 To UBound(strFiles)
                        If fsoFile.FileExists(ServerLocation.ToString & ("FormatFiles\" & strFiles(dFiles))) = True Then
                            ShowPrintPreview(dsData, ServerLocation.ToString & ("FormatFiles\" & strFiles(dFiles)), CInt(strTag), IsCheck, iAttachmentType, bFastPrint, bDirectPrint)
                        End If
                    Next
                End If
                ' Report 75 can chain into report 58. It collects the ReservationID values as a
                ' quoted comma list and calls this method again with the tag "58~~file~~'R1',
                ' 'R2'~". That tag leaves the serial field empty, so the id list becomes the
                ' header value.
                If strFile IsNot Nothing Then
                    If CInt(strTag) = 75 AndAlso bPrintInvoice AndAlso strFile <> "" Then
                        Dim strtag58 As String = ""
                        For iInvoice As Integer = 0 To dsData.Tables(0).Rows.Count - 1
                            strtag58 &= IIf(strtag58.Length > 0, ", ", "") & "'" & dsData.Tables(0).Rows(iInvoice).Item("ReservationID") & "'"
                        Next
                        If strtag58 <> "" Then
                            strtag58 = CStr(58) & "~~" & strFile & "~~" & strtag58 & "~"
                            ' The nested call passes bPrintInvoice False, an empty strFile and no
                            ' strFiles, so it produces a single preview and cannot chain again.
                            ' strSessionID is passed as empty.
                            ShowPreview(strtag58, strConstring, StationName, MainDateDisplayFormat, MainTimeDisplayFormat, WindowsPrintOption, VoucherOption, DigitAfterDecimalRateANDAmount,
                                      DigitAfterDecimalQty, DigitAfterDecimalPercent, DigitAfterDecimalTax, DateRptFrom, DateRFrom, DateRptTo, MLCurrentLocation, MLReportLocation, IsCheck,
                                      iAttachmentType, bFastPrint, bDirectPrint, strCouponString, iBilledTo, False, "", "", Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Only the designer and preview steps are covered here. The error text is shown even
            ' in non-interactive runs, after closing the dialog if it is still visible.
            If DXwaitForm IsNot Nothing AndAlso DXwaitForm.Visible Then
                DXwaitForm.Close()
            End If
            DisplayMessage(My.Resources.clsPrint.SyveRioGenerated, "", ChangeLanguageText(My.Resources.clsPrint.Information, False) & " : " & ex.Message, MessageBoxType.fusOKOnly, "", True, 0, MessageFocusButton.fus1stButton)
        End Try
    End Sub
End Class
