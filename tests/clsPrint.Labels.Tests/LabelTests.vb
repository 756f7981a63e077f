''' <summary>Barcode, purchase-ticket, customer and food-tag labels, called as a POS application calls them.</summary>
Public Class LabelTests
    Private ReadOnly con As String = TestDb.ConnectionString
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), "labels" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly printer As New Printing

    Public Sub New()
        Dim pm = "INSERT INTO ProductMaster (ProductID, ProductName, PrintName, PrintNameOther, UserDefinedCode, UPCEAN, UPCEAN1, UPCEAN2, UPCEAN3, UPCEAN4, DepartmentID, ProductGroupID, " &
            "SubGroupName, BrandName, UnitID, AlternateUnitName, MatrixID, ItemType, TaxIDSale, BarcodeRatio, PrintBarcode, PMField1, PMField2, PMField3, PMField4, PMField5, PMField6, PMField7, PMField8, PMField9, PMField10) VALUES "
        Dim pmRest = "', '', '', '', '', '', '', '', 88, 88, '', '', 88, '', 88, 8802, 88, 1, 1, '', '', '', '', '', '', '', '', '', '')"
        Dim pc = "INSERT INTO ProductChildMaster (ProductChildID, ProductID, ChildID, LocationCode, AccountID, Field1, Field2, Field3, MfgDate, ExpDate, List1, List2, List3, PurchaseCost, SellingPrice, MRP) VALUES "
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
            pc & "('L1010001', 'L101', '0001', '', 88, '', '', '', '2024-05-01', '2025-05-01', 'None', 'None', 'None', 80, 120.5, 130), " &
            "('L1020001', 'L102', '0001', '', 88, '', '', '', '2024-05-01', '2025-05-01', 'None', 'None', 'None', 45, 65, 70); " &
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
        Directory.CreateDirectory(spool & "FormatFiles")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FormatFiles", "Label.txt"), spool & "FormatFiles/Label.txt")
        Printing.ServerLocation = spool
        Printing.MainDigitAfterDecimalRateANDAmount = 2
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Printing.MainTimeDisplayFormat = "HH:mm"
    End Sub

    ''' <summary>The spool file the label printer LabelPrn of station LPOS got for one job (file name after the printer name).</summary>
    Private Function Spooled(job As String) As String
        Return File.ReadAllText(spool & "FR6LPOS/LabelPrn." & job & ".1.txt")
    End Function

    <Fact>
    Public Sub PurchaseLabels()
        printer.PrintBarcodeLabelInDOS("2~41.0001~~~~291", con, "LPOS")
        Dim text = Spooled("B41P")
        Console.WriteLine(text)
    End Sub

    <Fact>
    Public Sub SelectedBarcodes()
        printer.PrintBarcodeLabelInDOS("21~~Label.txt~~~291", con, "LPOS", "", New String(,) {{"L1020001", "L1010001"}, {"1", "2"}})
        Dim text = Spooled("B0SB")
        Console.WriteLine(text)
    End Sub

    <Fact>
    Public Sub PurchaseTicket()
        Dim t As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                   Console.WriteLine("DIALOG: " & CStr(f.Tag))
                                   f.Controls("cmdButton1").PerformClick() : t.Dispose() : Exit For
                               Next
                           End Sub
        t.Start()
        printer.PrintBarcodeLabelInDOS("40~41.0001~", con, "LPOS")
        Dim text = Spooled("B41PT")
        Console.WriteLine(text)
    End Sub

    <Fact>
    Public Sub CustomerTicket()
        mdlBarcode.NewCustomerTicket(con, "LPOS", {"LC1"}, {2})
        Dim text = Spooled("BLC110Cu")
        Console.WriteLine(text)
    End Sub

    <Fact>
    Public Sub FoodTags()
        printer.PrintFoodTagBarcodeInDOS(92.0001, 0, con, "LPOS", "", "")
        Dim text = Spooled("B92FT")
        Console.WriteLine(text)
    End Sub
End Class
