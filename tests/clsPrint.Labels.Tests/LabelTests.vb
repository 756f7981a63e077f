''' <summary>Barcode, purchase-ticket, customer and food-tag labels, called as a POS application calls them.</summary>
Public Class LabelTests
    Private ReadOnly con As String = TestDb.ConnectionString
    ''' <summary>
    ''' A fresh temporary folder for each instance, ending in a separator because paths such as
    ''' "FormatFiles/Label.txt" and "FR6LPOS/..." are concatenated straight onto it; because the
    ''' name is unique, runs don't read each other's spool files.
    ''' </summary>
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), "labels" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly printer As New Printing

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test first deletes and then reinserts
    ''' the same fixed keys (88, 8801/8802, L101–L105, serials 41.0001 and 92.0001); the data is
    ''' therefore the same whatever order tests run in.
    ''' </summary>
    Public Sub New()
        Dim pm = "INSERT INTO ProductMaster (ProductID, ProductName, PrintName, PrintNameOther, UserDefinedCode, UPCEAN, UPCEAN1, UPCEAN2, UPCEAN3, UPCEAN4, DepartmentID, ProductGroupID, " &
            "SubGroupName, BrandName, UnitID, AlternateUnitName, MatrixID, ItemType, TaxIDSale, BarcodeRatio, PrintBarcode, PMField1, PMField2, PMField3, PMField4, PMField5, PMField6, PMField7, PMField8, PMField9, PMField10) VALUES "
        ' Shared tail of each ProductMaster row: it closes the quoted PrintName, then fills the
        ' remaining columns in order. That puts department, group, unit and matrix at 88, ItemType
        ' at 8802 and sale tax at 88, with BarcodeRatio and PrintBarcode both 1.
        Dim pmRest = "', '', '', '', '', '', '', '', 88, 88, '', '', 88, '', 88, 8802, 88, 1, 1, '', '', '', '', '', '', '', '', '', '')"
        ' Only L101 and L102 get child rows, so only they carry barcodes, prices and MRP;
        ' L103–L105 serve the food-tag sale.
        Dim pc = "INSERT INTO ProductChildMaster (ProductChildID, ProductID, ChildID, LocationCode, AccountID, Field1, Field2, Field3, MfgDate, ExpDate, List1, List2, List3, PurchaseCost, SellingPrice, MRP, Markup, Margin) VALUES "
        ' Builds the eleven OptID895..OptID905 elements, the k-th holding the k-th character of
        ' "ZABCDEFGHI-". For example, k=0 gives <OptID895>Z</OptID895> and k=10 gives
        ' <OptID905>-</OptID905>.
        Dim codes = String.Join("", Enumerable.Range(0, 11).Select(Function(k) "<OptID" & (895 + k) & ">" & "ZABCDEFGHI-"(k) & "</OptID" & (895 + k) & ">"))
        TestDb.Exec("DELETE FROM FormatMaster WHERE FormatID IN (8801, 8802); DELETE FROM StationMaster WHERE StationID = 88; DELETE FROM BarcodePrinterMaster WHERE BCPrinterID = 88; " &
            "DELETE FROM TaxMaster WHERE TaxID = 88; DELETE FROM DepartmentMaster WHERE DepartmentID = 88; DELETE FROM ProductGroupMaster WHERE ProductGroupID = 88; " &
            "DELETE FROM UnitMaster WHERE UnitID = 88; DELETE FROM MatrixMaster WHERE MatrixID = 88; DELETE FROM OptionChild WHERE OptionTypeID = 145; " &
            "DELETE FROM ProductMaster WHERE ProductID LIKE 'L10_'; DELETE FROM ProductChildMaster WHERE ProductID LIKE 'L10_'; DELETE FROM AccountMaster WHERE AccountID = 88; " &
            "DELETE FROM UserMaster WHERE UserID = 88; DELETE FROM PurchaseHeader WHERE SerialNumber = 41.0001; DELETE FROM PurchaseDetail WHERE SerialNumber = 41.0001; " &
            "DELETE FROM CustomerDetail WHERE CustomerID = 'LC1'; DELETE FROM ServiceModeMaster WHERE ServiceModeID = 88; DELETE FROM RestMenuChild WHERE MenuID = 88; " &
            "DELETE FROM SaleHeader WHERE SerialNumber = 92.0001; DELETE FROM SaleDetail WHERE SerialNumber = 92.0001; " &
            "INSERT INTO FormatMaster VALUES (8801, 'LPT1'), (8802, 'Goods'); INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (88, 'LPOS', 0, 0, 88, 0); " &
            "INSERT INTO BarcodePrinterMaster VALUES (88, 'LabelPrn', 88, 8801, 'Label.txt'); INSERT INTO TaxMaster VALUES (88, 'GST 5', 5, 0); " &
            "INSERT INTO DepartmentMaster VALUES (88, 'Grocery'); INSERT INTO ProductGroupMaster VALUES (88, 'Staples'); INSERT INTO UnitMaster VALUES (88, 'Pkt'); " &
            "INSERT INTO MatrixMaster VALUES (88, 'Plain', '', '', '', '', '', ''); INSERT INTO OptionChild VALUES (145, '<Options>" & codes & "</Options>'); " &
            pm & "('L101', 'Basmati Rice', 'Basmati Rice 1kg" & pmRest & ", ('L102', 'Green Tea', 'Green Tea 100g" & pmRest & ", ('L103', 'Veg Burger', 'Veg Burger" & pmRest &
            ", ('L104', 'Cheese', 'Cheese" & pmRest & ", ('L105', 'Cold Coffee', 'Cold Coffee" & pmRest & "; " &
            pc & "('L1010001', 'L101', '0001', '', 88, '', '', '', '2024-05-01', '2025-05-01', 'None', 'None', 'None', 80, 120.5, 130, 50, 30), " &
            "('L1020001', 'L102', '0001', '', 88, '', '', '', '2024-05-01', '2025-05-01', 'None', 'None', 'None', 45, 65, 70, 40, 20); " &
            "INSERT INTO AccountMaster VALUES (88, 'Sunrise Traders', 0); INSERT INTO UserMaster (UserID, UserName, PrintName) VALUES (88, 'ravi', 'Ravi'); " &
            "INSERT INTO PurchaseHeader (SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, UserID, AccountID, SupplierRef, QtyTotal, SubTotal, BillAmount, " &
            "UDFField1, UDFField2, UDFField3, UDFField4, UDFField5, UDFField6, UDFField7, UDFField8, UDFField9, UDFField10) VALUES (41.0001, '2024-05-02', 'PU', '', 41, 88, 88, 'INV-77', 5, 330, 346.5, '', '', '', '', '', '', '', '', '', ''); " &
            "INSERT INTO PurchaseDetail (SerialNumber, SrlNo, ProductID, ChildID, ProductChildID, Quantity, AlternateQty, PurchaseCost) VALUES " &
            "(41.0001, 1, 'L101', '0001', 'L1010001', 3, 3, 80), (41.0001, 2, 'L102', '0001', 'L1020001', 2, 2, 45); " &
            "INSERT INTO CustomerDetail (CustomerID, CardID, Salutation, CustomerName, CityName, StateName, CountryName, Pincode, Mobile, Phone, EMail, Address1, Address2, Address3, " &
            "BirthDate, AnniversaryDate, Remarks) VALUES ('LC1', 'CARD501', 'Ms', 'Meera Rao', 'Pune', '[NONE]', '[NONE]', '411001', '98100', '', '', '', '', '', '1900-01-01', '1990-06-15', ''); " &
            "INSERT INTO ServiceModeMaster VALUES (88, 'Dine In'); INSERT INTO RestMenuChild (MenuID, ProductID, CounterID, PrintTag) VALUES (88, 'L103', 0, 57), (88, 'L105', 0, 661); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, UserID, HDSerial, DeliveryType, TableName, ServiceModeID) VALUES (92.0001, '2024-05-01 12:30', 'KT', '', 92, 88, 0, 0, 'T5', 88); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, ModifierProductID, Quantity, Remarks, MenuID, KOTNumber, IsPrinted) VALUES " &
            "(92.0001, 1, 4, 'L103', 'L103', 2, 'no onion', 88, 5.0001, 0), (92.0001, 2, 5, 'L104', 'L103', 2, '', 88, 5.0001, 0), (92.0001, 3, 4, 'L105', 'L105', 3, '', 88, 5.0001, 0)")
        ' Label.txt is copied from the test output into this instance's folder, so the four-across
        ' test can rewrite its copy without touching other tests.
        Directory.CreateDirectory(spool & "FormatFiles")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FormatFiles", "Label.txt"), spool & "FormatFiles/Label.txt")
        ' These are Shared settings set through the type name, so they apply to every Printing
        ' instance in the process and are reset by each constructor.
        Printing.ServerLocation = spool
        ' Two digits give displayed amounts such as 120.50 and 65.00 in the expected text.
        Printing.MainDigitAfterDecimalRateANDAmount = 2
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Printing.MainTimeDisplayFormat = "HH:mm"
    End Sub

    ''' <summary>
    ''' Takes the spool file the label printer LabelPrn of station LPOS got for one job (file name after the printer name),
    ''' as the spooler does, and gives its lines joined by |.
    ''' </summary>
    Private Function Spooled(job As String) As String
        ' Station LPOS's folder FR6LPOS holds one file per job, named printer.job.1.txt; each test
        ' passes the job name its print call writes.
        Dim name = spool & "FR6LPOS/LabelPrn." & job & ".1.txt"
        ' Blank lines are dropped, so the expectations don't depend on spacing lines in the
        ' format.
        Dim text = String.Join("|", File.ReadAllLines(name).Where(Function(l) l <> ""))
        ' The file is deleted after reading, so a later call with the same job name (as in the
        ' four-across test) is read from a fresh file. If no job was written, File.ReadAllLines
        ' throws and the test fails.
        File.Delete(name)
        Return text
    End Function

    <Fact>
    Public Sub PurchaseLabelsCarryEachLineWithItsCodedPrices()
        ' Each line prints with its quantity as the copy count (3 → PRINT 0003). The coded prices
        ' use three decimals: sale price 120.5 becomes 120.500 → ABZ-EZZ, and cost 80 becomes
        ' 80.000 → HZ-ZZZ.
        printer.PrintBarcodeLabelInDOS("2~41.0001~~~~291", con, "LPOS")
        ' Cost and sale prices are coded digit by digit (0-9 and the point as Z, A-I and -), as OptionChild 145 gives.
        Assert.Equal("PRINT 0003|L1010001 Basmati Rice 1kg|MRP 130.00 PRICE 120.50 ABZ-EZZ/HZ-ZZZ|QTY 3 PU/41|" &
                     "PRINT 0002|L1020001 Green Tea 100g|MRP 70.00 PRICE 65.00 FE-ZZZ/DE-ZZZ|QTY 2 PU/41", Spooled("B41P"))
    End Sub

    <Fact>
    Public Sub SelectedBarcodesComeInTheOrderPicked()
        ' Row 0 of the array holds ProductChildIDs and row 1 their copy counts, matched by column.
        ' L1020001 therefore prints once and L1010001 twice, in column order. No purchase
        ' reference follows QTY.
        printer.PrintBarcodeLabelInDOS("21~~Label.txt~", con, "LPOS", "", New String(,) {{"L1020001", "L1010001"}, {"1", "2"}})
        Assert.Equal("PRINT 0001|L1020001 Green Tea 100g|MRP 70.00 PRICE 65.00 FE-ZZZ/DE-ZZZ|QTY 1 |" &
                     "PRINT 0002|L1010001 Basmati Rice 1kg|MRP 130.00 PRICE 120.50 ABZ-EZZ/HZ-ZZZ|QTY 2 ", Spooled("B0SB"))
    End Sub

    <Fact>
    Public Sub PurchaseTicketCarriesTheBillTotals()
        ' Request type 40 prints from the purchase header rather than its lines: QTY 5 is QtyTotal
        ' and 346.50 is BillAmount.
        printer.PrintBarcodeLabelInDOS("40~41.0001~", con, "LPOS")
        ' One ticket, then a second one so the roll is cut after the first.
        Dim ticket = "PRINT 0001|PU/41 02/05/2024 Sunrise Traders INV-77|QTY 5 AMOUNT 346.50"
        Assert.Equal(ticket & "|" & ticket, Spooled("B41PT"))
    End Sub

    <Fact>
    Public Sub CustomerTicketCarriesCardNameAndCopies()
        ' Customer IDs and copy counts are parallel arrays, so LC1 gets 2 copies (PRINT 0002).
        mdlBarcode.NewCustomerTicket(con, "LPOS", {"LC1"}, {2})
        ' StateName and CountryName hold [NONE], and neither appears on the ticket.
        Assert.Equal("PRINT 0002|CARD501 Ms Meera Rao|98100 Pune", Spooled("BLC110Cu"))
    End Sub

    <Fact>
    Public Sub FoodTagsComeOnePerUnitWithTheirAddOns()
        ' Burger line quantity 2 yields two tags of quantity 1, and its cheese add-on (quantity 2)
        ' gives 1 per tag along with the line's remark. The coffee line, quantity 3, yields a
        ' single tag reading 3 Pkt, using unit 88's name.
        printer.PrintFoodTagBarcodeInDOS(92.0001, 0, con, "LPOS", "", "")
        ' The burger's menu entry prints a tag per unit (its cheese shared out), the coffee's one tag for the item.
        Dim burger = "PRINT 0001|KT/92 T5 01/05/2024 12:30|1 Pkt Veg Burger|Cheese 1 no onion|"
        Assert.Equal(burger & burger & "PRINT 0001|KT/92 T5 01/05/2024 12:30|3 Pkt Cold Coffee| 0 ", Spooled("B92FT"))
    End Sub

    <Fact>
    Public Sub LabelsFourAcrossGiveOneLabelPerUnitAndFillTheRowWithWaste()
        ' Four labels per row; the regex below repeats the layout's label block so each slot has
        ' its own block.
        Dim fmt = File.ReadAllText(spool & "FormatFiles/Label.txt").Replace("PAGELABELSQTY=1", "PAGELABELSQTY=4")
        ' Singleline lets .*? span lines. The lazy match takes each START_LABEL..END_LABEL block
        ' plus its line end and replaces it with four copies.
        File.WriteAllText(spool & "FormatFiles/Label.txt", Regex.Replace(fmt, "<START_LABEL>.*?<END_LABEL>\r?\n", Function(m) String.Concat(Enumerable.Repeat(m.Value, 4)), RegexOptions.Singleline))
        ' Counts occurrences by length lost: two hits of an 8-character code shorten the text by
        ' 16, and 16 \ 8 = 2.
        Dim count = Function(text As String, code As String) (text.Length - text.Replace(code, "").Length) \ code.Length
        ' An error would show the library's Abort/Retry/Ignore dialog: Abort it, so the test fails rather than waits.
        Using abort As New Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
            ' Every 200 ms the handler clicks cmdButton1 on any open frmMessageBox. A Windows
            ' Forms timer ticks only while a message loop runs, which a modal dialog supplies.
            AddHandler abort.Tick, Sub() Windows.Forms.Application.OpenForms.OfType(Of frmMessageBox).ToList().ForEach(Sub(f) CType(f.Controls("cmdButton1"), Windows.Forms.Button).PerformClick())
            ' 1 + 2 = 3 labels fill three of the four slots, so one Waste Label completes the row.
            printer.PrintBarcodeLabelInDOS("21~~Label.txt~", con, "LPOS", "", New String(,) {{"L1010001", "L1020001"}, {"1", "2"}})
            Dim text = Spooled("B0SB")
            Assert.Equal({1, 2, 1}, {count(text, "L1010001"), count(text, "L1020001"), count(text, "Waste Label")})
            ' Two entries for the same customer, with 1 and 2 copies, give 3 labels and one waste
            ' slot.
            mdlBarcode.NewCustomerTicket(con, "LPOS", {"LC1", "LC1"}, {1, 2})
            text = Spooled("BLC110Cu")
            Assert.Equal({3, 1}, {count(text, "Meera Rao"), count(text, "Waste Label")})
            ' A single label leaves three waste slots in its row of four.
            mdlBarcode.NewCustomerTicket(con, "LPOS", {"LC1"}, {1})
            text = Spooled("BLC110Cu")
            Assert.Equal({1, 3}, {count(text, "Meera Rao"), count(text, "Waste Label")})
        End Using
    End Sub
End Class
