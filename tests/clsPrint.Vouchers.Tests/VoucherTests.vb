''' <summary>
''' Vouchers, statements and slips printed from rows put in the database, read back
''' from the spool folder (ServerLocation\FR6station\printer.casenumber.copy.txt).
''' </summary>
Public Class VoucherTests
    ''' <summary>
    ''' The StationName seeded for StationID 61; both the spool path and SetVariables use it.
    ''' </summary>
    Private Const Station As String = "VCH1"
    Private ReadOnly con As String = TestDb.ConnectionString
    ''' <summary>
    ''' One fixed folder serves every test, and the constructor empties it, so each test reads only
    ''' the files it printed itself.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "vouchers-spool") & "/"
    Private ReadOnly p As New Printing

    Public Sub New()
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        ' Dates are expected as dd/MM/yyyy, so 1 March 2026 prints as 01/03/2026; only the order
        ' slip's delivery date is expected in another form.
        Printing.ServerLocation = folder
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Printing.MainTimeDisplayFormat = "HH:mm"
        ' Currency 61 words amounts as Rupees and Paise and currency 62 as Dollars and Cents;
        ' locations 61 and 62 use them in the same pairing, and AmtInWord is called with 61 and 62
        ' below.
        Put("CurrencyMaster", "CurrencyID IN (61, 62)", "(CurrencyID, Symbol, FormalName, SymbolForDecimalPortion, AmtInWordType, DigitAfterDecimal) VALUES (61, 'Rs', 'Rupees', 'Paise', 0, 2), (62, '$', 'Dollars', 'Cents', 429, 2)")
        ' Location 61's CompanyName, Acme Traders, heads the slips; location 62's Acme Branch is
        ' where the stock transfer goes.
        Put("LocationMaster", "LocationID IN (61, 62)", "(LocationID, LocationName, CompanyName, Address1, Address2, Address3, StreetNumber, StreetID, LocalityID, CityID, Pincode, Phone, CSTNo, VATNo, ServiceTaxNo, CurrencyID) VALUES " &
            "(61, 'Head Office', 'Acme Traders', '12 Mill Road', '', '', '12', 61, 61, 61, '411001', '555-0100', '', 'VAT-61', '', 61), (62, 'Branch', 'Acme Branch', '7 Dock Lane', '', '', '7', 61, 61, 61, '411002', '', '', '', '', 62)")
        Put("CityMaster", "CityID = 61", "(CityID, CityName, StateID) VALUES (61, 'Pune', 61)")
        Put("StateMaster", "StateID = 61", "(StateID, StateName, CountryID) VALUES (61, 'Maharashtra', 61)")
        Put("CountryMaster", "CountryID = 61", "(CountryID, CountryName) VALUES (61, 'India')")
        Put("StreetMaster", "StreetID = 61", "(StreetID, StreetName) VALUES (61, 'Mill Road')")
        Put("LocalityMaster", "LocalityID = 61", "(LocalityID, LocalityName) VALUES (61, 'Camp')")
        ' Slip61 is the printer name in every spool file name and is the BillPrinter of the
        ' station below; its PNoOfCols is 40.
        Put("OPOSMaster", "OPOSID = 61", "(OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, PCutPaperAfterPrint, OpenDrawer, PrintLogo, " &
            "LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, DblWidthNormal, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) " &
            "VALUES (61, 'Slip61', 1, 212, 0, 40, 0, 1, 0, 0, 0, 0, 0, '', 0, 0, 0, '', '', '', '', '', '', '', '', '', '', '', '', '')")
        Put("StationMaster", "StationID = 61", "(StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (61, 'VCH1', 61, 0, 0, 0)")
        ' The UserName clerk appears after User: and Op: on slips, while the PrintName Clerk Rao
        ' appears after Prepared by: on accounting vouchers.
        Put("UserMaster", "UserID = 61", "(UserID, UserName, PrintName) VALUES (61, 'clerk', 'Clerk Rao')")
        Put("ProductMaster", "ProductID IN ('P61', 'P62')", "(ProductID, ProductName, PrintName, UnitID, MatrixID) VALUES ('P61', 'Boots', 'Boots', 61, 61), ('P62', 'Belt', 'Belt', 61, 61)")
        Put("UnitMaster", "UnitID = 61", "(UnitID, UnitName) VALUES (61, 'Pcs')")
        Put("MatrixMaster", "MatrixID = 61", "(MatrixID, MatrixName) VALUES (61, 'Plain')")
        ' SalutationID 6164 is the FormatMaster row Ms., which prepaid slips print before the
        ' name; card CARD61, serial 1, is the card that the statement and prepaid tests use.
        Put("CustomerMaster", "CustomerID = 'C61'", "(CustomerID, CustomerName, FirstName, SalutationID, Mobile, CardID, CardSerial, Status, [Limit], Spent, Deposit) VALUES ('C61', 'Asha Mehta', 'Asha', 6164, '98200 61061', 'CARD61', 1, 1, 1000, 250, 100)")
        ' The Salutation Ms here is what the service vouchers print as Ms Asha Mehta(CARD61).
        Put("CustomerDetail", "CustomerID = 'C61'", "(CustomerID, CardID, Salutation, CustomerName, Address1, Address2, Address3, CityName, StateName, CountryName, Pincode, Phone, Mobile) VALUES ('C61', 'CARD61', 'Ms', 'Asha Mehta', '4 Lake View', '', '', 'Pune', '[NONE]', 'India', '411003', '', '98200 61061')")
        ' FormatMaster gives words to ids held elsewhere: 264, 265 and 266 are the prepaid types
        ' Fill, Refill and Refund, 6161 and 6162 the To and By of ledger lines, 6163 the Agst Ref
        ' reference type, and 6164 the salutation.
        Put("FormatMaster", "FormatID IN (264, 265, 266, 6161, 6162, 6163, 6164)", "(FormatID, FormatType) VALUES (264, 'Fill'), (265, 'Refill'), (266, 'Refund'), (6161, 'To'), (6162, 'By'), (6163, 'Agst Ref'), (6164, 'Ms.')")
        Put("ModeOfPayment", "MOPID = 61", "(MOPID, MOPName) VALUES (61, 'Cash')")
        p.SetVariables(con, Station, "", "")
    End Sub

    Private Sub Put(table As String, where As String, values As String)
        ' Deleting by the same condition first makes each seed repeatable; values must carry its
        ' own column list.
        TestDb.Exec("DELETE FROM " & table & " WHERE " & where & "; INSERT INTO " & table & " " & values)
    End Sub

    Private Shared Function Opt(ParamArray idValues() As Object) As String
        Dim s = "<Options>"
        ' Arguments come in id, value pairs, and CInt turns an OptionID into its number, so
        ' Opt(OptionID.PrintNarration, 1) gives <OptIDn>1</OptIDn> with n being that number. An
        ' odd count makes idValues(i + 1) fall outside the array.
        For i = 0 To idValues.Length - 1 Step 2
            s &= "<OptID" & CInt(idValues(i)) & ">" & idValues(i + 1) & "</OptID" & CInt(idValues(i)) & ">"
        Next
        Return s & "</Options>"
    End Function

    ''' <summary>Runs a print job, closing any message box it shows; a shown message fails the test with its text.</summary>
    Private Sub Run(job As Action)
        Assert.Empty(FormsShownBy(job).Select(Function(f) CStr(f.Tag)))
    End Sub

    ''' <summary>The spooled text of one print case, e.g. "RV6105", with each run of white space as one space.</summary>
    Private Function Spool(printCase As String) As String
        ' For RV6105 this reads <folder>FR6VCH1/Slip61.RV6105.1.txt, where .1 is the first copy; a
        ' missing file throws.
        Return Words(File.ReadAllText(folder & "FR6" & Station & "/Slip61." & printCase & ".1.txt"))
    End Function

    Private Shared Function Words(s As String) As String
        ' Collapsing white space lets expected strings ignore column padding and line breaks, so
        ' Total 3 matches however far apart the two are printed.
        Return Text.RegularExpressions.Regex.Replace(s, "\s+", " ").Trim()
    End Function

    <Fact>
    Public Sub AmountsInWordsAndTextHelpers()
        ' 0.5 is read as fifty paise, and currency 61 puts its name before the whole part.
        Assert.Equal("Rupees One Thousand Two Hundred Thirty Four And Paise Fifty Only", Words(p.AmtInWord(1234.5D, con, 61)))
        ' Without a connection and currency, no currency name comes before the whole part, though
        ' the decimal part is still called Paise.
        Assert.Equal("Twelve And Paise Five Only", Words(p.AmtInWord(12.05D)))
        ' Currency 62 groups in millions and names Dollars after the whole part, while NumToWord
        ' groups 12,34,567 in lakhs and adds no Only.
        Assert.Equal("One Million Dollars And Fifty Cents Only", Words(p.AmtInWord(1000000.5D, con, 62)))
        Assert.Equal("Twelve Lakh Thirty Four Thousand Five Hundred Sixty Seven", Words(p.NumToWord(1234567D)))
        Assert.Equal("Two Thousand Five Dollars And Nineteen Cents Only", Words(p.NumToWordDollar("2005.19", "Dollars", "Cents")))
        ' Cuts the text into 4-character pieces joined by CRLF, indents every piece after the
        ' first by 2 spaces, and pads the last piece to 4: ABCD, EFGH, IJ.
        Assert.Equal("ABCD" & vbCrLf & "  EFGH" & vbCrLf & "  IJ  ", p.BreakString("ABCDEFGHIJ", 4, 2))
        ' Each comma-separated decimal becomes the character with that code, and the trailing
        ' comma adds nothing.
        Assert.Equal(Chr(27) & "p" & Chr(0), p.ChangeToAsciiCharacter("27,112,0,"))
    End Sub

    ''' <summary>A prepaid card with its recharge, top-up and refund, and one sale paid by the card (two lines).</summary>
    Private Sub PutCardAndSale()
        ' Card serial 1 gets a 1000 fill at 09:00 and a 500 refill at 18:00 on 1 March, then a 650
        ' refund on 6 March; sale S/12 on 2 March, for 250, is paid with the same card serial.
        Put("PrepaidTransaction", "CustomerID = 'C61'", "(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CustomerID, CardSerial, TransactionType, MOPID, Amount, ExchangeRate, LocationID, UserID) VALUES " &
            "(6111.0061, '2026-03-01 09:00', 'PP', '', 11, 'C61', 1, 264, 61, 1000, 0, 61, 61), (6112.0061, '2026-03-01 18:00', 'PP', '', 12, 'C61', 1, 265, 61, 500, 0, 61, 61), " &
            "(6113.0061, '2026-03-06 10:00', 'PP', '', 13, 'C61', 1, 266, 61, 650, 0, 61, 61)")
        Put("SaleHeader", "CustomerID = 'C61'", "(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, LocationID, CustomerID, BillAmount, TableName) VALUES (6107.0061, '2026-03-02 13:00', 'S', '', 12, 61, 'C61', 250, 'T4')")
        ' The two detail lines, 200 + 50, add up to the header's 250.
        Put("SaleDetail", "SerialNumber = 6107.0061", "(SerialNumber, SrlNo, ProductID, Quantity, FinalSaleAmount) VALUES (6107.0061, 1, 'P61', 2, 200), (6107.0061, 2, 'P62', 1, 50)")
        Put("SalePayment", "SerialNumber = 6107.0061", "(SerialNumber, MOPID, Amount, ExchangeRate, CardSerial) VALUES (6107.0061, 61, 250, 0, 1)")
    End Sub

    <Fact>
    Public Sub CustomerStatementListsTheCardsTopUpsAndSales()
        PutCardAndSale()
        Run(Sub() p.PrintCustStatement("CARD61", 1, con, Station, "61"))
        Dim text = Spool("Customer1")
        ' The statement cuts particulars to five letters, hence Refil, Refun and Parti; top-ups
        ' print as positive amounts, the sale and the refund as negative ones.
        For Each s In {"Acme Traders", "Stmt of Asha Mehta(CARD61 - 1)", "Sr Date Time Amount Parti", "01/03/2026", "1000.00 Fill", "500.00 Refil", "02/03/2026", "-250.00 Sale", "-650.00 Refun", "650.00"}
            Assert.Contains(s, text)
        Next
        ' IsDetail adds the sale's item lines under its memo number S/12, which is built from
        ' VchIDPrefix and VchNumber; the opening row checked later is 1000 + 500 - 250 = 1250.
        Dim detail = p.CreateCustStatement(con, "CARD61", False, IsDetail:=True, iCardSerial:=1)
        Assert.Matches("Sr\s+Qty\s+Amount\s+Item", detail)
        Assert.Contains("Sale# S/12", detail)
        Assert.Contains("200.00 Boots", detail)
        Assert.Contains("50.00 Belt", detail)
        ' From 5 March the top-ups and the two-item sale fold into one opening row, the sale's payment counted once.
        Assert.Contains("1250.00 Openi", p.CreateCustStatement(con, "CARD61", False, iCardSerial:=1, strFromDate:="2026-03-05"))
    End Sub

    <Fact>
    Public Sub ServiceVouchersFollowTheGoodsFromCustomerToJobberAndBack()
        Put("JobMaster", "JobID = 61", "(JobID, JobName) VALUES (61, 'Polish')")
        Put("AccountWithAdd", "AccountID = 61", "(AccountID, AccountName, Address1, Address2, Address3, CityName, StateName, CountryName, Pincode, Phone, Email, WebSite) VALUES (61, 'Shine Works', '9 Tannery Lane', '', '', 'Pune', '[NONE]', 'India', '411004', '555-0199', '', '')")
        Put("VoucherMaster", "VoucherID BETWEEN 6171 AND 6174", "(VoucherID, VoucherName, VoucherTypeID) VALUES (6171, 'Goods From Customer', 0), (6172, 'Issue To Jobber', 0), (6173, 'Recd From Jobber', 0), (6174, 'Return To Customer', 0)")
        ' These columns are shared by the four headers; each Put adds its party column, CustomerID
        ' or AccountID, and QtyTotal.
        Dim head = "(SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, LocationID, UserID, "
        Put("RecdCustHeader", "SerialNumber = 6101.0061", head & "CustomerID, QtyTotal) VALUES (6101.0061, 6171, '2026-03-03 10:00', 'RC', '', 1, 61, 61, 'C61', 3)")
        Put("RecdCustDetail", "SerialNumber = 6101.0061", "(SerialNumber, ProductID, JobID, TrackNumber, Quantity, DeliveryDate) VALUES (6101.0061, 'P61', 61, 'T61', 3, '2026-03-10')")
        Put("IssueJobberHeader", "SerialNumber = 6102.0061", head & "AccountID, QtyTotal) VALUES (6102.0061, 6172, '2026-03-04 10:00', 'IJ', '', 2, 61, 61, 61, 3)")
        Put("IssueJobberDetail", "SerialNumber = 6102.0061", "(SerialNumber, ProductID, JobID, TrackNumber, Quantity) VALUES (6102.0061, 'P61', 61, 'T61', 3)")
        Put("RecdJobberHeader", "SerialNumber = 6103.0061", head & "AccountID, QtyTotal) VALUES (6103.0061, 6173, '2026-03-08 10:00', 'RJ', '', 3, 61, 61, 61, 3)")
        ' IssJobSerialNumber ties this receipt to issue 6102, whose memo IJ/2 it shows;
        ' RecdSerialNumber below likewise ties the return to receipt 6101 and shows RC/1.
        Put("RecdJobberDetail", "SerialNumber = 6103.0061", "(SerialNumber, IssJobSerialNumber, ProductID, JobID, TrackNumber, Quantity) VALUES (6103.0061, 6102.0061, 'P61', 61, 'T61', 3)")
        Put("IssueCustHeader", "SerialNumber = 6104.0061", head & "CustomerID, QtyTotal) VALUES (6104.0061, 6174, '2026-03-09 10:00', 'IC', '', 4, 61, 61, 'C61', 3)")
        Put("IssueCustDetail", "SerialNumber = 6104.0061", "(SerialNumber, RecdSerialNumber, ProductID, JobID, TrackNumber, Quantity) VALUES (6104.0061, 6101.0061, 'P61', 61, 'T61', 3)")
        ' All four prints go through one Run, so a message box from any of them fails the test.
        Run(Sub()
                p.RecdFromCustomerPOSPrint(6101.0061, con, Station)
                p.IssueToJobberPOSPrint(6102.0061, con, Station)
                p.RecdFromJobberPOSPrint(6103.0061, con, Station)
                p.IssueToCustomerPOSPrint(6104.0061, con, Station)
            End Sub)
        ' Each array holds the print case, which is RFC plus the serial's whole part for every
        ' voucher kind, followed by the texts its slip must hold; the first two show the delivery
        ' date, the last two the memo they answer.
        For Each v In {({"RFC6101", "Goods From Customer", "Memo# RC/1", "Ms Asha Mehta(CARD61)", "10/03/2026"}),
                       ({"RFC6102", "Issue To Jobber", "Memo# IJ/2", "Shine Works", "10/03/2026"}),
                       ({"RFC6103", "Recd From Jobber", "Memo# RJ/3", "Shine Works", "IJ/2"}),
                       ({"RFC6104", "Return To Customer", "Memo# IC/4", "Ms Asha Mehta(CARD61)", "RC/1"})}
            Dim text = Spool(v(0))
            For Each s In v.Skip(1).Concat({"Acme Traders", "User: clerk", "Boots", "Polish", "Total"})
                Assert.Contains(s, text)
            Next
            ' All four vouchers move the same 3 boots, so each totals 3.
            Assert.Contains("Total 3", text)
        Next
        Assert.Contains("Against Invoice No:", Spool("RFC6103"))
    End Sub

    ''' <summary>A receipt (cash from a customer against a bill) and a payment (cash to a supplier against an invoice).</summary>
    Private Sub PutVouchers()
        ' Group 6123 sits under 23 through ParentGroupID, and Asha Mehta's account is placed in
        ' 6123.
        Put("GroupMaster", "GroupID IN (3, 8, 23, 6123)", "(GroupID, ParentGroupID) VALUES (3, 0), (8, 0), (23, 0), (6123, 23)")
        Put("AccountMaster", "AccountID BETWEEN 6101 AND 6103", "(AccountID, AccountName, GroupID) VALUES (6101, 'Cash', 3), (6102, 'Asha Mehta', 6123), (6103, 'Shine Works', 8)")
        Put("CostCenterMaster", "CostCenterID = 61", "(CostCenterID, CostCenterName) VALUES (61, '[NONE]')")
        Put("VoucherMaster", "VoucherID IN (6175, 6176)", "(VoucherID, VoucherName, VoucherTypeID) VALUES (6175, 'Receipt', 5), (6176, 'Payment', 6)")
        ' Both vouchers fall on 5 March, as RV/5 and PV/6; the receipt prints its narration after
        ' Narration:, and the payment prints its narration inside the covering letter.
        Put("TransactionMaster", "SerialNumber IN (6105.0061, 6106.0061)", "(SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CreateLocationID, LocationID, StationID, UserID, Narration) VALUES " &
            "(6105.0061, 6175, '2026-03-05 11:00', 'RV', '', 5, 61, 61, 61, 61, 'Advance for order 9'), (6106.0061, 6176, '2026-03-05 12:00', 'PV', '', 6, 61, 61, 61, 61, 'Cheque 4411')")
        ' Each voucher balances: the receipt has 500 To Cash as debit and 500 By Asha Mehta as
        ' credit, and the payment has 800 To Shine Works as debit and 800 By Cash as credit. Each
        ' party has only this one line, which matches the expected balances, 500.00 Cr and 800.00
        ' Dr.
        Put("TransactionChild", "AccountID BETWEEN 6101 AND 6103", "(SerialNumber, AccountID, CostCenterID, ToBy, DebitAmount, CreditAmount, AssessableValue) VALUES " &
            "(6105.0061, 6101, 61, 6161, 500, 0, 0), (6105.0061, 6102, 61, 6162, 0, 500, 0), (6106.0061, 6103, 61, 6161, 800, 0, 0), (6106.0061, 6101, 61, 6162, 0, 800, 0)")
        ' These are bill references against each party, and RefType 6163 prints as Agst Ref: INV-9
        ' is credited 500 and INV-77 debited 800, printed as 500.00Cr and 800.00Dr.
        Put("RefMaster", "SerialNumber IN (6105.0061, 6106.0061)", "(SerialNumber, AccountID, RefName, RefDate, RefType, ToBy, DebitAmount, CreditAmount) VALUES " &
            "(6105.0061, 6102, 'INV-9', '2026-03-01', 6163, 6162, 0, 500), (6106.0061, 6103, 'INV-77', '2026-02-20', 6163, 6161, 800, 0)")
    End Sub

    <Fact>
    Public Sub ReceiptVoucherPrintsAccountsBalanceReferenceAndAmountInWords()
        PutVouchers()
        ' 5 matches the Receipt voucher's VoucherTypeID, and serial 6105.0061 spools as case
        ' RV6105.
        Run(Sub() p.VoucherPosPrint(6105.0061, 5, "61", con, Station, "dd/MM/yyyy", "HH:mm", ""))
        Dim text = Spool("RV6105")
        ' The receipt thanks the By party and adds the amount in words; the covering letter is
        ' kept for payments, as this test and the next one check from both sides.
        For Each s In {"Acme Traders", "Receipt Voucher", "Memo # RV/5", "05/03/2026", "To Cash", "500.00", "By Asha Mehta", "(Bal: 500.00 Cr)", "- 500.00 500.00 -",
                       "Recd with thanks from: Asha Mehta", "Agst Ref INV-9 500.00Cr", "The Sum of: 500.00", "Rupees Five Hundred Only", "Narration: Advance for order 9", "Prepared by: Clerk Rao"}
            Assert.Contains(s, text)
        Next
        Assert.DoesNotContain("Dear Sir/Madam", text)
    End Sub

    <Fact>
    Public Sub PaymentVoucherPrintsTheCoveringLetter()
        PutVouchers()
        Run(Sub() p.VoucherPosPrint(6106.0061, 6, "61", con, Station, "dd/MM/yyyy", "HH:mm", ""))
        Dim text = Spool("PV6106")
        ' The payment prints its narration in parentheses after as per, inside the covering
        ' letter.
        For Each s In {"Payment Voucher", "Memo # PV/6", "To Shine Works", "800.00", "(Bal: 800.00 Dr)", "Dear Sir/Madam", "as per (Cheque 4411)", "Agst Ref INV-77 800.00Dr",
                       "Kindly acknowledge the receipt of the same.", "Thanking you"}
            Assert.Contains(s, text)
        Next
        Assert.DoesNotContain("Recd with thanks", text)
    End Sub

    <Fact>
    Public Sub PrepaidSlipsShowRechargeTopUpAndRefund()
        PutCardAndSale()
        Run(Sub()
                For Each serial In {6111.0061, 6112.0061, 6113.0061}
                    ' The same 100 goes with each serial and prints as Security Deposit; the first
                    ' options string sets PrintAmountInWord, the second PrintOnRefund, and the
                    ' refund slip is the one expected to carry the card's statement.
                    p.PrintPrepaidTransaction(serial, 100, con, Station, Opt(OptionID.PrintAmountInWord, 1), Opt(OptionID.PrintOnRefund, 1), "dd/MM/yyyy", 61)
                Next
            End Sub)
        ' Case names are Pre plus the serial's whole part. Amount Activated 900.00 is the 1000
        ' fill less the 100 deposit, Available Amount 650.00 is the Old Balance of 150 plus the
        ' 500 refill, and Total Refund 650.00 is the Unused Amount of 550 plus the 100 deposit.
        For Each v In {({"Pre6111", "Fill", "Memo# PP/11", "1000.00", "Security Deposit", "100.00", "Amount Activated", "900.00", "(Rupees One Thousand Only)"}),
                       ({"Pre6112", "Refill", "Memo# PP/12", "500.00", "Old Balance", "150.00", "Available Amount", "650.00", "(Rupees Five Hundred Only)"}),
                       ({"Pre6113", "Refund", "Memo# PP/13", "Stmt of Asha Mehta(CARD61 - 1)", "-250.00 Sale", "Unused Amount", "550.00", "Total Refund", "650.00", "(Rupees Six Hundred Fifty Only)"})}
            Dim text = Spool(v(0))
            For Each s In v.Skip(1).Concat({"Acme Traders", "Card: CARD61(1)", "Ms. Asha Mehta", "User: clerk"})
                Assert.Contains(s, text)
            Next
        Next
        ' The fill slip names its mode of payment, MOPID 61.
        Assert.Contains("Cash", Spool("Pre6111"))
    End Sub

    <Fact>
    Public Sub ServiceTicketAndOrderSlipListTheCustomersItems()
        PutCardAndSale()
        Put("SaleOrderHeader", "SerialNumber = 6108.0061", "(SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, LocationID, CustomerID, DeliveryDate, BillAmount) VALUES (6108.0061, '2026-03-04 11:00', 'SO', '', 15, 61, 'C61', '2026-03-09 17:30', 900)")
        Put("SaleOrderDetail", "SerialNumber = 6108.0061", "(SerialNumber, SrlNo, ProductID, Quantity, FinalSaleAmount) VALUES (6108.0061, 1, 'P61', 2, 600), (6108.0061, 2, 'P62', 3, 300)")
        ' Two advance payments, 200 and 100, give Advance 300.00, so Balance is 900 - 300 =
        ' 600.00.
        Put("SaleOrderPayment", "SerialNumber = 6108.0061", "(SerialNumber, MOPID, Amount) VALUES (6108.0061, 61, 200), (6108.0061, 61, 100)")
        Dim order = ""
        Run(Sub()
                p.ServiceTicket("C61", con, Station, 61)
                ' With StringData the order text comes back through order, which is declared
                ' before Run, and not through the spool folder.
                p.OrderPrintPOSPrint(con, Station, "6108.0061", "dd/MM/yyyy", "HH:mm", WebServicePrintResultType.StringData, order)
            End Sub)
        ' The ticket is spooled under the customer's sale 6107, with that sale's date and items.
        Dim ticket = Spool("STicket6107")
        For Each s In {"Acme Traders", "Service Ticket", "Asha Mehta", "(CARD61)", "Date-02/03/2026", "Boots", "Belt"}
            Assert.Contains(s, ticket)
        Next
        order = Words(order)
        ' The delivery time is expected as 09-Mar-2026 05:30 PM, not in the dd/MM/yyyy and HH:mm
        ' formats passed.
        For Each s In {"Name: Asha Mehta(98200 61061)", "Order: SO/15", "Delivery: 09-Mar-2026 05:30 PM", "Boots", "600.00", "Belt", "300.00"}
            Assert.Contains(s, order)
        Next
        Assert.Contains("Total 900.00 Advance 300.00 Balance 600.00", order)
    End Sub

    <Fact>
    Public Sub InventoryVouchersPrintPurchaseAndStockTransfer()
        Put("TaxMaster", "TaxID = 61", "(TaxID, TaxName, TaxValue, IncludeInRate) VALUES (61, 'VAT 5%', 5, 0)")
        Put("WarehouseMaster", "WarehouseID IN (61, 62)", "(WarehouseID, WarehouseName) VALUES (61, 'Main Store'), (62, 'Back Room')")
        Put("AccountWithAdd", "AccountID = 62", "(AccountID, AccountName, Address1, Address2, Address3, CityName, StateName, CountryName, Pincode) VALUES (62, 'Leather Co', '3 Hide Street', '', '', 'Kanpur', 'Uttar Pradesh', 'India', '208001')")
        Put("ProductChildMaster", "ProductChildID = 'P61-1'", "(ProductChildID, ProductID, ChildID, PurchaseCost, SellingPrice, MRP) VALUES ('P61-1', 'P61', '1', 100, 150, 160)")
        Put("PurchaseHeader", "SerialNumber = 6114.0061", "(SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, LocationID, StationID, UserID, AccountID, SupplierRef, RoundOffAmt, BillAmount, Narration) VALUES " &
            "(6114.0061, 6177, '2026-03-05 12:00', 'PU', '', 21, 61, 61, 61, 62, 'LC-88', 0, 1050, 'First lot')")
        ' 10 boots at 100 make 1000, and 5 percent VAT adds 50, so ItemValue and BillAmount are
        ' both 1050.
        Put("PurchaseDetail", "SerialNumber = 6114.0061", "(SerialNumber, SrlNo, ProductID, ProductChildID, WarehouseID, Quantity, AlternateQty, AlternateUnitID, ConversionFactor, InputRate, InputRateUnitID, PurchaseCost, SellingRate, ItemValue, " &
            "ChargesPercent, ChargesAmount, DiscountPercent, DiscountAmount, IncludeInRate, TaxID, TaxRate, TaxAmount) VALUES (6114.0061, 1, 'P61', 'P61-1', 61, 10, 0, 61, 1, 100, 61, 100, 150, 1050, 0, 0, 0, 0, 0, 61, 5, 50)")
        Put("StockTransferHeader", "SerialNumber = 6115.0061", "(SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, FromLocationID, ToLocationID, FromWarehouseID, ToWarehouseID, StationID, UserID, Narration) VALUES " &
            "(6115.0061, 6178, '2026-03-06 09:00', 'ST', '', 22, 61, 62, 61, 62, 61, 61, 'For the branch')")
        Put("StockTransferDetail", "SerialNumber = 6115.0061", "(SerialNumber, SrlNo, ProductID, ProductChildID, Quantity, AlternateQty, AlternateUnitID, ConversionFactor) VALUES (6115.0061, 1, 'P61', 'P61-1', 4, 0, 61, 1)")
        ' PrintRate carries the number of OptionID.SellingPrice, and the transfer is expected at
        ' 150 a boot, the child product's SellingPrice, while the purchase still shows its rate of
        ' 100.
        Dim options = Opt(OptionID.PrintHeaderOption, 0, OptionID.PrintMemoID, 1, OptionID.Print_YMD_inMemoID, 0, OptionID.PrintUserName, 1, OptionID.PrintSerialNumber, 57, OptionID.PrintUnitPOS, 58,
                          OptionID.PrintDecimalPlaceQty, 115, OptionID.PrintQuantity, 1, OptionID.PrintItemRate, 1,
                          OptionID.PrintRate, CInt(OptionID.SellingPrice), OptionID.PrintAmount, 1, OptionID.PrintAmountInWord, 1, OptionID.PrintNarration, 1)
        p.InventoryVoucherPrint(6114.0061, TransactionEntry.Purchase, con, Station, options, "dd/MM/yyyy", 61)
        p.InventoryVoucherPrint(6115.0061, TransactionEntry.StockTransfer, con, Station, options, "dd/MM/yyyy", 61)
        Dim purchase = Spool("Pur6114")
        ' The item line gives serial, name, quantity, rate and value before tax; Total 1050.00
        ' adds the 50.00 shown in the VAT Analysis, and the supplier's city and pincode are joined
        ' as Kanpur-208001.
        For Each s In {"Acme Traders", "Memo# PU/21", "05/03/2026", "Op: clerk", "Leather Co", "3 Hide Street", "Kanpur-208001", "1 Boots 10.00 100.00 1000.00", "- 10.00 1000.00 -", "Total 1050.00",
                       "(Rupees One Thousand Fifty Only)", "VAT Analysis", "VAT 5%", "50.00", "Narration : First lot"}
            Assert.Contains(s, purchase)
        Next
        Dim transfer = Spool("St6115")
        ' 4 boots at 150 make 600.00, moved from Main Store at location 61 to Back Room at Acme
        ' Branch, location 62.
        For Each s In {"Acme Traders", "Warehouse: Main Store", "Memo# ST/22", "Acme Branch", "Warehouse: Back Room", "1 Boots 4.00 150.00 600.00", "- 4.00 600.00 -", "(Rupees Six Hundred Only)", "For the branch"}
            Assert.Contains(s, transfer)
        Next
    End Sub
End Class
