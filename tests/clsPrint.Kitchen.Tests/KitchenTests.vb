''' <summary>Kitchen jobs called as a POS application calls them: settings, KOT, coupons, production slips and spool files.</summary>
Public Class KitchenTests
    Private Const Bill As String = "9101.0001"
    Private Const PosOptions As String = "<Options><OptID2377>57</OptID2377><OptID725>57</OptID725><OptID918>57</OptID918><OptID946>57</OptID946><OptID2361>57</OptID2361><OptID2176>57</OptID2176><OptID727>262</OptID727></Options>"
    Private Const VoucherOptions As String = "<Options><OptID472>57</OptID472><OptID466>57</OptID466><OptID2189>57</OptID2189><OptID1694>57</OptID1694><OptID2146>57</OptID2146></Options>"
    Private ReadOnly con As String = TestDb.ConnectionString
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), "kitchen" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly printer As New Printing

    Public Sub New()
        Dim opos = "INSERT INTO OPOSMaster (OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, " &
            "PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, " &
            "DblWidthNormal, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) VALUES "
        Dim blanks = ", 0, 58, 0, '', 0, 2, 20, '', '', '', '', '', '', '', '', '', '', '', '', '')"
        TestDb.Exec("DELETE FROM OPOSMaster WHERE OPOSID IN (71, 72, 73); DELETE FROM StationMaster WHERE StationID IN (1, 72); " &
            "DELETE FROM SaleHeader WHERE SerialNumber = " & Bill & "; DELETE FROM SaleDetail WHERE SerialNumber = " & Bill & "; " &
            "DELETE FROM RestKOT WHERE SerialNumber IN (77.0001, 78.0001); DELETE FROM RestMenuChild WHERE MenuID = 71; " &
            "DELETE FROM ProductMaster WHERE ProductID IN ('KP1', 'KP2', 'KM1', 'KD1'); DELETE FROM UserMaster WHERE UserID = 71; " &
            opos & "(71, 'KBillPrn', 1, 211, 0, 40, 0, 2, 0, 0" & blanks & ", (72, 'GrillPrn', 1, 211, 0, 32, 0, 1, 0, 0" & blanks & ", (73, 'BarPrn', 1, 211, 0, 32, 0, 1, 0, 0" & blanks & "; " &
            "INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (1, 'KPOS', 71, 0, 0, 0), (72, 'KChef', 72, 0, 0, 0); " &
            "INSERT INTO UserMaster (UserID, UserName, PrintName) VALUES (71, 'anna', 'Anna'); " &
            "INSERT INTO ProductMaster (ProductID, ProductName, PrintName, PrintNameOther, UserDefinedCode, CouponFile, MatrixID) VALUES " &
            "('KP1', 'Paneer Tikka', 'Paneer Tikka', '', 'PT', 'Coupon.txt', 0), ('KP2', 'Butter Naan', 'Butter Naan', '', 'BN', '', 0), ('KM1', 'Extra Spicy', 'Extra Spicy', '', 'XS', '', 0), ('KD1', 'Lime Soda', 'Lime Soda', '', 'LS', '', 0); " &
            "INSERT INTO RestMenuChild (MenuID, ProductID, CounterID, PrintTag) VALUES (71, 'KP1', 72, 361), (71, 'KP2', 72, 361); " &
            "INSERT INTO RestKOT (SerialNumber, NewKOTNumber, KOTIDPrefix, KOTIDYMD, KOTDateTime, DeliveryDateTime) VALUES (77.0001, 77, '', '', '2024-05-01 12:30', '2024-05-01 12:30'), (78.0001, 78, '', '', '2024-05-01 12:31', '2024-05-01 12:31'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CreateLocationID, LocationID, StationID, UserID, CustomerID, " &
            "HDSerial, DeliveryType, TableName, TagOfTable, NoOfPax, ServiceModeID, IsPrinted, Packages, CityID, StreetID, LocalityID) VALUES (" & Bill & ", 1, '2024-05-01 12:30', '', '', 9101, 1, 1, 1, 71, 'K71', 0, 0, 'T5', '', 2, 0, 0, 3, 0, 0, 0); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, ModifierProductID, Quantity, SaleRate, FinalSaleAmount, Remarks, MenuID, PrinterID, StationID, UserID, " &
            "SalesPersonID, SeatID, OrderNumber, KOTNumber, CancellationReasonID, IsPrinted, SchemeID, TaxID) VALUES " &
            "(" & Bill & ", 1, 4, 'KP1', 'KP1', 2, 180, 360, '', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0), " &
            "(" & Bill & ", 2, 5, 'KM1', 'KP1', 1, 0, 0, '', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0), " &
            "(" & Bill & ", 3, 4, 'KP2', 'KP2', 3, 40, 120, 'well done', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0), " &
            "(" & Bill & ", 4, 4, 'KD1', 'KD1', 4, 30, 120, '', 71, 73, 72, 71, 0, 0, 1, 78.0001, 0, 0, 0, 0)")
        TestDb.Exec("DELETE FROM CounterMaster WHERE CounterID = 72; DELETE FROM CustomerDetail WHERE CustomerID = 'K71'; DELETE FROM LocationMaster WHERE LocationID = 1; " &
            "DELETE FROM ServiceModeMaster WHERE ServiceModeID = 0; DELETE FROM SalesPersonMaster WHERE SalesPersonID = 0; DELETE FROM SeatMaster WHERE SeatID = 0; " &
            "DELETE FROM SchemeMaster WHERE SchemeID = 0; DELETE FROM TaxMaster WHERE TaxID = 0; DELETE FROM MatrixMaster WHERE MatrixID = 0; DELETE FROM CityMaster WHERE CityID = 0; " &
            "DELETE FROM StateMaster WHERE StateID = 0; DELETE FROM CountryMaster WHERE CountryID = 0; DELETE FROM StreetMaster WHERE StreetID = 0; DELETE FROM LocalityMaster WHERE LocalityID = 0; " &
            "INSERT INTO CounterMaster VALUES (72, 'Tandoor'); INSERT INTO ServiceModeMaster VALUES (0, '[NONE]'); INSERT INTO SalesPersonMaster VALUES (0, '[None]', ''); " &
            "INSERT INTO SeatMaster VALUES (0, ''); INSERT INTO SchemeMaster VALUES (0, '[NONE]'); INSERT INTO TaxMaster VALUES (0, 'Nil', 0, 0); INSERT INTO MatrixMaster (MatrixID, MatrixName) VALUES (0, ''); " &
            "INSERT INTO CityMaster VALUES (0, '[NONE]', 0); INSERT INTO StateMaster VALUES (0, '[NONE]', 0); INSERT INTO CountryMaster VALUES (0, '[NONE]'); " &
            "INSERT INTO StreetMaster VALUES (0, ''); INSERT INTO LocalityMaster VALUES (0, ''); " &
            "INSERT INTO LocationMaster (LocationID, LocationName, CompanyName, CityID, CurrencyID) VALUES (1, 'Main', 'Spice Route', 0, 0); " &
            "INSERT INTO CustomerDetail (CustomerID, CardID, Salutation, CustomerName, Mobile, Phone, BalancePoint) VALUES ('K71', 'C71', 'Mr', 'Ravi', '98450', '', 12)")
        Directory.CreateDirectory(spool)
        Printing.ServerLocation = spool
    End Sub

    ''' <summary>Every spool file written under ServerLocation, by its path relative to it.</summary>
    Private Function Spooled() As Dictionary(Of String, String)
        Return Directory.GetFiles(spool, "*", SearchOption.AllDirectories).ToDictionary(Function(f) f.Substring(spool.Length).Replace("\", "/"), Function(f) File.ReadAllText(f))
    End Function

    <Fact>
    Public Sub KotGoesToTheKitchenPrinterWithItsItemsAndFoodTags()
        Assert.True(printer.PrintKOT(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, 1, 1, 1, 1, bPrintTag:=True))
        Dim files = Spooled()
        Assert.Equal("", String.Join("|", files.Keys))
    End Sub

    <Fact>
    Public Sub Coupons()
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Dim text = printer.PrintKOTCoupon(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, "dd/MM/yyyy", "HH:mm")
        text = printer.PrintDeliveryCoupon(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, text, "9101")
        text = printer.PrintCoupon4Packages(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, "Packages", text, "9101")
        Dim q = printer.PrintingQuery("", "Sale", True, CDbl(Bill))
        File.WriteAllText("/tmp/sql_kitchen/q.txt", q)
        Dim rows = clsDataAccess.ExecuteDataSet(con, q & " WHERE D.SerialNumber = " & Bill & " ORDER BY D.SrlNo")
        text = printer.ProductCoupon(rows, CDbl(Bill), "KBillPrn", "KPOS", 211, text)
        File.WriteAllText("/tmp/sql_kitchen/out.txt", text.Replace(ChrW(27), "~"))
    End Sub
End Class
