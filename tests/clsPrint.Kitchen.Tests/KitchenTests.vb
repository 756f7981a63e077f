''' <summary>
''' Kitchen jobs called as a POS application calls them: a bill of station KPOS (bill printer KBillPrn) whose KOT 77 goes to
''' GrillPrn and KOT 78 to BarPrn, both at station KChef.
''' </summary>
Public Class KitchenTests
    Implements IDisposable
    ''' <summary>
    ''' The bill's serial as text, so it can be pasted into SQL unchanged, while CDbl gives the
    ''' Double the print calls take. Its whole part, 9101, is the printed bill number.
    ''' </summary>
    Private Const Bill As String = "9101.0001"
    ' KOT number, memo, unit, table and memo on coupon, user on tag, coupon grouped by counter (262)
    Private Const PosOptions As String = "<Options><OptID2377>57</OptID2377><OptID725>57</OptID725><OptID918>57</OptID918><OptID946>57</OptID946>" &
        "<OptID2361>57</OptID2361><OptID2176>57</OptID2176><OptID727>262</OptID727></Options>"
    ' KOT, coupon, food tag, delivery coupon and package coupons on
    Private Const VoucherOptions As String = "<Options><OptID472>57</OptID472><OptID466>57</OptID466><OptID2189>57</OptID2189><OptID1694>57</OptID1694><OptID2146>57</OptID2146></Options>"
    Private ReadOnly con As String = TestDb.ConnectionString
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), "kitchen" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    ''' <summary>
    ''' One Printing per test. The print calls cache station and printer settings in it.
    ''' </summary>
    Private ReadOnly printer As New Printing
    ' Closes any message box the library shows (it would block the test) and keeps its text.
    Private ReadOnly shown As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while the creating thread pumps messages, such as inside a
    ''' modal dialog's loop, so it can answer dialogs the library shows. Enabled at construction, it
    ''' runs for the whole test.
    ''' </summary>
    Private ReadOnly closer As New Windows.Forms.Timer With {.Interval = 1000, .Enabled = True}

    Public Sub New()
        ' Each tick records the text of every visible message box, then clicks its first visible
        ' button. Dispose then fails the test if anything was recorded.
        AddHandler closer.Tick, Sub()
                                    For Each f In Windows.Forms.Application.OpenForms.OfType(Of frmMessageBox).Where(Function(x) x.Visible).ToList()
                                        shown.Add(f.Controls("lblMessage").Text)
                                        f.Controls.OfType(Of Windows.Forms.Button).First(Function(b) b.Visible).PerformClick()
                                    Next
                                End Sub
        ' Column list shared by the three printer rows below.
        Dim opos = "INSERT INTO OPOSMaster (OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, " &
            "PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, " &
            "DblWidthNormal, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) VALUES "
        ' Values from PNoOfLinesBeforePrint to the end. The values before it run from ID to
        ' NumberOfCopy, so the printers differ only in name, column count (40, 32, 48) and copies.
        ' KBillPrn has 2 copies, which yields two test-page files.
        Dim blanks = ", 0, 0, 0, 58, 0, '', 0, 2, 20, '', '', '', '', '', '', '', '', '', '', '', '', '')"
        ' The bill is made at station 1 (KPOS). Its lines name station 72 (KChef): KP1 ×2 with
        ' modifier KM1 and KP2 ×3 "well done" go to printer 72 under KOT 77, and KD1 ×4 goes to
        ' printer 73 under KOT 78. Only KP1 and KP2 have a counter (Tandoor). Rows with ID 0 in
        ' the master tables let joins on zero keys find a row. The header's Packages 3 gives three
        ' package coupons.
        TestDb.Exec("DELETE FROM OPOSMaster WHERE OPOSID IN (71, 72, 73); DELETE FROM StationMaster WHERE StationID IN (1, 72); DELETE FROM UserMaster WHERE UserID = 71; " &
            "DELETE FROM SaleHeader WHERE SerialNumber = " & Bill & "; DELETE FROM SaleDetail WHERE SerialNumber = " & Bill & "; DELETE FROM RestKOT WHERE SerialNumber IN (77.0001, 78.0001); " &
            "DELETE FROM RestMenuChild WHERE MenuID = 71; DELETE FROM ProductMaster WHERE ProductID IN ('KP1', 'KP2', 'KM1', 'KD1'); DELETE FROM CounterMaster WHERE CounterID = 72; " &
            "DELETE FROM CustomerDetail WHERE CustomerID = 'K71'; DELETE FROM LocationMaster WHERE LocationID = 1; DELETE FROM ServiceModeMaster WHERE ServiceModeID = 0; " &
            "DELETE FROM SalesPersonMaster WHERE SalesPersonID = 0; DELETE FROM SeatMaster WHERE SeatID = 0; DELETE FROM SchemeMaster WHERE SchemeID = 0; DELETE FROM TaxMaster WHERE TaxID = 0; " &
            "DELETE FROM MatrixMaster WHERE MatrixID = 0; DELETE FROM CityMaster WHERE CityID = 0; DELETE FROM StateMaster WHERE StateID = 0; DELETE FROM CountryMaster WHERE CountryID = 0; " &
            "DELETE FROM StreetMaster WHERE StreetID = 0; DELETE FROM LocalityMaster WHERE LocalityID = 0; " &
            opos & "(71, 'KBillPrn', 1, 211, 0, 40, 0, 2" & blanks & ", (72, 'GrillPrn', 1, 211, 0, 32, 0, 1" & blanks & ", (73, 'BarPrn', 1, 211, 0, 48, 0, 1" & blanks & "; " &
            "INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (1, 'KPOS', 71, 0, 0, 0), (72, 'KChef', 72, 0, 0, 0); " &
            "INSERT INTO UserMaster (UserID, UserName, PrintName) VALUES (71, 'anna', 'Anna'); INSERT INTO CounterMaster VALUES (72, 'Tandoor'); " &
            "INSERT INTO ProductMaster (ProductID, ProductName, PrintName, PrintNameOther, UserDefinedCode, CouponFile, MatrixID) VALUES ('KP1', 'Paneer Tikka', 'Paneer Tikka', '', 'PT', 'Coupon.txt', 0), " &
            "('KP2', 'Butter Naan', 'Butter Naan', '', 'BN', '', 0), ('KM1', 'Extra Spicy', 'Extra Spicy', '', 'XS', '', 0), ('KD1', 'Lime Soda', 'Lime Soda', '', 'LS', '', 0); " &
            "INSERT INTO RestMenuChild (MenuID, ProductID, CounterID, PrintTag) VALUES (71, 'KP1', 72, 361), (71, 'KP2', 72, 361); " &
            "INSERT INTO RestKOT (SerialNumber, NewKOTNumber, KOTIDPrefix, KOTIDYMD, KOTDateTime, DeliveryDateTime) VALUES " &
            "(77.0001, 77, '', '', '2024-05-01 12:30', '2024-05-01 12:30'), (78.0001, 78, '', '', '2024-05-01 12:31', '2024-05-01 13:15'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherID, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CreateLocationID, LocationID, StationID, UserID, CustomerID, HDSerial, DeliveryType, " &
            "TableName, TagOfTable, NoOfPax, ServiceModeID, IsPrinted, Packages, CityID, StreetID, LocalityID) VALUES (" & Bill & ", 1, '2024-05-01 12:30', '', '', 9101, 1, 1, 1, 71, 'K71', 0, 0, 'T5', '', 2, 0, 0, 3, 0, 0, 0); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, ModifierProductID, Quantity, SaleRate, FinalSaleAmount, Remarks, MenuID, PrinterID, StationID, UserID, " &
            "SalesPersonID, SeatID, OrderNumber, KOTNumber, CancellationReasonID, IsPrinted, SchemeID, TaxID, UserStationID) VALUES " &
            "(" & Bill & ", 1, 4, 'KP1', 'KP1', 2, 180, 360, '', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0, 1), (" & Bill & ", 2, 5, 'KM1', 'KP1', 1, 0, 0, '', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0, 1), " &
            "(" & Bill & ", 3, 4, 'KP2', 'KP2', 3, 40, 120, 'well done', 71, 72, 72, 71, 0, 0, 1, 77.0001, 0, 0, 0, 0, 1), (" & Bill & ", 4, 4, 'KD1', 'KD1', 4, 30, 120, '', 71, 73, 72, 71, 0, 0, 1, 78.0001, 0, 0, 0, 0, 1); " &
            "INSERT INTO ServiceModeMaster VALUES (0, '[NONE]'); INSERT INTO SalesPersonMaster VALUES (0, '[None]', ''); INSERT INTO SeatMaster VALUES (0, ''); INSERT INTO SchemeMaster VALUES (0, '[NONE]'); " &
            "INSERT INTO TaxMaster VALUES (0, 'Nil', 0, 0); INSERT INTO MatrixMaster (MatrixID, MatrixName) VALUES (0, ''); INSERT INTO CityMaster VALUES (0, '[NONE]', 0); " &
            "INSERT INTO StateMaster VALUES (0, '[NONE]', 0); INSERT INTO CountryMaster VALUES (0, '[NONE]'); INSERT INTO StreetMaster VALUES (0, ''); INSERT INTO LocalityMaster VALUES (0, ''); " &
            "INSERT INTO LocationMaster (LocationID, LocationName, CompanyName, CityID, CurrencyID) VALUES (1, 'Main', 'Spice Route', 0, 0); " &
            "INSERT INTO CustomerDetail (CustomerID, CardID, Salutation, CustomerName, Mobile, Phone, BalancePoint) VALUES ('K71', 'C71', 'Mr', 'Ravi', '98450', '', 12)")
        ' Created here because ServerLocation must exist before the jobs spool into it.
        Directory.CreateDirectory(spool)
        Printing.ServerLocation = spool
        ' Shared display formats, so printed times appear as in "01/05/2024 12:30".
        Printing.MainDateDisplayFormat = "dd/MM/yyyy"
        Printing.MainTimeDisplayFormat = "HH:mm"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped first so no tick runs while the folder is deleted.
        closer.Dispose()
        Directory.Delete(spool, True)
        ' Checked last: any message box shown during the test fails it, after cleanup has run.
        Assert.Empty(shown)
    End Sub

    ''' <summary>Every spool file under ServerLocation by its path below it (forward slashes), with printer commands removed.</summary>
    Private Function Spooled() As Dictionary(Of String, String)
        ' FormatFiles is skipped: the coupon test copies a template there, and it is not spooled
        ' output.
        Return Directory.GetFiles(spool, "*", SearchOption.AllDirectories).Where(Function(f) Not f.Contains("FormatFiles")).
            ToDictionary(Function(f) f.Substring(spool.Length).Replace("\", "/"), Function(f) Plain(File.ReadAllText(f)))
    End Function

    ''' <summary>Drops the OPOS escape commands (ESC|N, ESC|bC, ESC|2C, ESC|fP ...).</summary>
    Private Shared Function Plain(s As String) As String
        ' For example, ESC|cA followed by text leaves only the text. Text without ESC is
        ' untouched.
        Return Regex.Replace(s, ChrW(27) & "\|\d*[a-z]?[A-Z]", "")
    End Function

    <Fact>
    Public Sub SettingsFollowTheStationAndTheDevice()
        printer.SetVariables(con, "KPOS", PosOptions, VoucherOptions)
        ' rsStation is shared, so both stations loaded by SetVariables can be read here, filtered
        ' to IDs 1 and 72 and sorted by name.
        Assert.Equal({"KChef", "KPOS"}, Printing.rsStation.Tables(0).Select("StationID IN (1, 72)", "StationName").Select(Function(r) r("StationName")))
        ' The caption length follows the current printer's column count: 34, 27 and 41 for 40, 32
        ' and 48 columns.
        Assert.Equal(34, printer.KOTCouponCaption().Length)     ' KBillPrn: 40 columns
        ' KBillPrn has NumberOfCopy 2, so two files appear, numbered .1 and .2.
        printer.PrintTestPage("KPOS", "KBillPrn", "Bill printer ", 211)
        Assert.Equal({"FR6KPOS/KBillPrn.T0.1.txt", "FR6KPOS/KBillPrn.T0.2.txt"}, Spooled().Keys.OrderBy(Function(k) k))   ' two copies
        ' With the station alone, the settings switch to KChef and its printer, GrillPrn.
        printer.SetVariables(con, "KChef")
        Assert.Equal(27, printer.KOTCouponCaption().Length)     ' GrillPrn: 32 columns
        ' Switches to a printer's settings without changing the station.
        printer.SetDeviceVariable("BarPrn", con)
        Assert.Equal(41, printer.KOTCouponCaption().Length)     ' BarPrn: 48 columns
        printer.SetDeviceVariable("NoSuchPrn", con)             ' unknown: settings stay
        Assert.Equal(41, printer.KOTCouponCaption().Length)
    End Sub

    <Fact>
    Public Sub KotGoesToEachKitchenPrinterWithFoodTagsAndComesBackAsText()
        ' Lines are split by printer: KOT 77 goes to GrillPrn and KOT 78 to BarPrn. Both files sit
        ' under KChef because every line names station 72. bPrintTag adds the food-tag file for
        ' KOT 77.
        Assert.True(printer.PrintKOT(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, 1, 1, 1, 1, bPrintTag:=True))
        Dim files = Spooled()
        ' Only BarPrn gets a .dxt file, for KOT 78, whose delivery time differs from its KOT time.
        Assert.Equal({"FR6KChef/BarPrn.K78.1.dxt", "FR6KChef/BarPrn.K78.1.txt", "FR6KChef/GrillPrn.FT77.1.txt", "FR6KChef/GrillPrn.K77.1.txt"}, files.Keys.OrderBy(Function(k) k))
        Dim grill = files("FR6KChef/GrillPrn.K77.1.txt")
        For Each part In {"Table# T5 | KOT# 77", "Order By: Anna", "2   Paneer Tikka", "  Extra Spicy", "3   Butter Naan", "well done", "5           Bill# 9101"}
            Assert.Contains(part, grill)
        Next
        Assert.DoesNotContain("Lime Soda", grill)
        Assert.Contains("4   Lime Soda", files("FR6KChef/BarPrn.K78.1.txt"))
        Assert.Matches("2024.*:15", files("FR6KChef/BarPrn.K78.1.dxt"))          ' delivery time (13:15) after the KOT time
        Dim tags = files("FR6KChef/GrillPrn.FT77.1.txt")                         ' one tag per unit of KOT 77
        ' One tag per unit: 2 + 3 = 5 tags, the last reading "5 of 5". The modifier gets none.
        Assert.Equal(2, Regex.Matches(tags, "1 Paneer Tikka").Count)
        Assert.Equal(3, Regex.Matches(tags, "1 Butter Naan").Count)
        Assert.Contains("TP# 5          5 of 5", tags)
        ' After printing, every line of the bill is flagged IsPrinted in the database.
        Assert.Equal(0, TestDb.Query("SELECT COUNT(*) FROM SaleDetail WHERE IsPrinted = 0 AND SerialNumber = " & Bill).Rows(0)(0))

        Dim returned As String = ""
        ' 77.0001 limits the job to KOT 77. With the reprint flag and return type 1, the text
        ' comes back in returned instead of being spooled.
        Assert.True(printer.PrintKOT(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, 1, 1, 1, 1, 77.0001, bIsRePrint:=True, iReturnType:=1, strReturnString:=returned))
        For Each part In {"Re-Print", "KOT# 77", "2   Paneer Tikka", "3   Butter Naan"}
            Assert.Contains(part, Plain(returned))
        Next
        ' Still four files, so the reprint wrote nothing.
        Assert.Equal(4, Spooled().Count)
    End Sub

    <Fact>
    Public Sub CouponsCarryTheItemsOrdersPackagesAndProductCoupons()
        ' Each coupon call takes the text built so far and returns it with its part added. The
        ' final text holds all three.
        Dim text = printer.PrintKOTCoupon(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, "dd/MM/yyyy", "HH:mm")
        text = printer.PrintDeliveryCoupon(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, text, "9101")
        text = printer.PrintCoupon4Packages(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, "Packages", text, "9101")
        Assert.Matches("^Product +Qt$", printer.KOTCouponCaption())
        ' KP1's CouponFile names Coupon.txt, which is read from FormatFiles under ServerLocation.
        Directory.CreateDirectory(spool & "FormatFiles")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FormatFiles", "Coupon.txt"), spool & "FormatFiles/Coupon.txt")
        ' PrintingQuery returns the select with no WHERE, so the test adds its own filter and
        ' order.
        Dim billRows = clsDataAccess.ExecuteDataSet(con, printer.PrintingQuery("", "Sale", True, CDbl(Bill)) & " WHERE D.SerialNumber = " & Bill & " ORDER BY D.SrlNo")
        ' The product coupon is made once per unit of KP1, the only product with a coupon file.
        text = Plain(printer.ProductCoupon(billRows, CDbl(Bill), "KBillPrn", "KPOS", 211, text))
        ' Total Qty 9 is 2 + 3 + 4, without the modifier's 1. Amount 600.00 is 360 + 120 + 120.
        For Each part In {" Tandoor", "Anna                 Spice Route", "2  Paneer Tikka", "  Extra Spicy", "3  Butter Naan", "Bill# 9101", "Table# T5",
                          "Memo No : 9101", "Order#         1 Qty: 9 Amount: 600.00", "Total Qty: 9 Amount: 600.00", "Pkt: 1 of 3", "Pkt: 3 of 3"}
            Assert.Contains(part, text)
        Next
        Assert.DoesNotContain("Lime Soda", text)                                 ' no counter, no coupon line
        ' Twice because KP1's quantity is 2. The 12.000 points come from the customer's
        ' BalancePoint of 12.
        Assert.Equal(2, Regex.Matches(text, "Memo# 9101  01/05/2024 12:30\r?\nFor Ravi \(12.000 points\)").Count)   ' product coupon per unit
    End Sub

    <Fact>
    Public Sub PrintingQueryReadsTheBillAndTheKotLines()
        printer.SetVariables(con, "KPOS", PosOptions, VoucherOptions)
        Dim billRows = clsDataAccess.ExecuteDataSet(con, printer.PrintingQuery("", "Sale", True, CDbl(Bill)) & " WHERE D.SerialNumber = " & Bill & " ORDER BY D.SrlNo")
        ' Each bill row carries the company name from LocationMaster and the customer name.
        ' Quantity is cast with CInt because it comes back as a decimal number.
        Assert.Equal({"Paneer Tikka 2 9101 Spice Route Ravi", "Extra Spicy 1 9101 Spice Route Ravi", "Butter Naan 3 9101 Spice Route Ravi", "Lime Soda 4 9101 Spice Route Ravi"},
                     billRows.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("ProductName"), CInt(r("Quantity")), r("VchNumber"), r("Comp_Name"), r("Cu_Name"))))
        ' With the extra column and the last flag set, rows carry the KOT printer, station KChef,
        ' the KOT number from RestKOT and the counter as Group. Lime Soda has no counter, so its
        ' Group is empty.
        Dim kot = clsDataAccess.ExecuteDataSet(con, printer.PrintingQuery(", CM1.CounterName", "Sale", False, CDbl(Bill), False, True) & " WHERE D.SerialNumber = " & Bill & " ORDER BY D.SrlNo")
        Assert.Equal({"Paneer Tikka 2 GrillPrn KChef 77 Tandoor", "Extra Spicy 1 GrillPrn KChef 77 Tandoor", "Butter Naan 3 GrillPrn KChef 77 Tandoor", "Lime Soda 4 BarPrn KChef 78 "},
                     kot.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("ProductName"), CInt(r("Quantity")), r("PrinterName"), r("StationName"), r("KOT1"), r("Group"))))
        ' Without those flags, the same lines carry the bill's station KPOS and its bill printer
        ' instead.
        Dim plain = clsDataAccess.ExecuteDataSet(con, printer.PrintingQuery(", CM1.CounterName", "Sale", False, CDbl(Bill)) & " WHERE D.SerialNumber = " & Bill & " ORDER BY D.SrlNo")
        Assert.Equal({"Paneer Tikka GrillPrn KPOS KBillPrn", "Extra Spicy GrillPrn KPOS KBillPrn", "Butter Naan GrillPrn KPOS KBillPrn", "Lime Soda BarPrn KPOS KBillPrn"},
                     plain.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("ProductName"), r("PrinterName"), r("VchStationName"), r("LocalBillPrinter"))))
    End Sub

    <Fact>
    Public Sub ProductionSlipsGoToEachPrinter()
        ' The test supplies the query itself. SaleType 4 leaves out the modifier row (type 5),
        ' names come from ProductDetail, and Group is left empty.
        Dim query = "SELECT X.*, PD.PrintName AS ProductName, PD.UnitName, PD.UserDefinedCode, '' AS [Group] FROM (SELECT D.PrinterID, D.StationID, D.ProductID, D.Quantity, " &
            "CASE WHEN D.ProductID = D.ModifierProductID THEN 0 ELSE 1 END AS IsModifier, U.UserName, SM.StationName AS VchStationName, H.VchNumber, SP.SalesPersonName " &
            "FROM SaleDetail AS D INNER JOIN SaleHeader AS H ON H.SerialNumber = D.SerialNumber INNER JOIN UserMaster AS U ON U.UserID = D.UserID " &
            "INNER JOIN StationMaster AS SM ON SM.StationID = H.StationID INNER JOIN SalesPersonMaster AS SP ON SP.SalesPersonID = D.SalesPersonID " &
            "WHERE D.SerialNumber = " & Bill & " AND D.SaleType = 4) AS X INNER JOIN ProductDetail AS PD ON PD.ProductID = X.ProductID"
        ' Writes one production slip per printer in the lines, each named with bill number 9101.
        printer.PrintKOTProduction(CDbl(Bill), query, con, "KPOS", "dd/MM/yyyy", "HH:mm", PosOptions, VoucherOptions, 1)
        Dim files = Spooled()
        Assert.Equal({"FR6KChef/BarPrn.K29101.1.txt", "FR6KChef/GrillPrn.K19101.1.txt"}, files.Keys.OrderBy(Function(k) k))
        Dim grill = files("FR6KChef/GrillPrn.K19101.1.txt")
        ' The user name here is the lowercase UserName the test's query selects, not the PrintName
        ' the KOT prints.
        For Each part In {"Production# 9101", "Order By: anna", "2   Paneer Tikka", "3   Butter Naan"}
            Assert.Contains(part, grill)
        Next
        Assert.DoesNotContain("Lime Soda", grill)
        Assert.Contains("4   Lime Soda", files("FR6KChef/BarPrn.K29101.1.txt"))
    End Sub

    <Fact>
    Public Sub SpoolFilesComeFromTextTablesAndCompressedRows()
        Dim kotData As DataTable = Nothing
        ' With direct access, the slips come back as rows of KOTData instead of being spooled.
        Assert.True(printer.PrintKOT(CDbl(Bill), con, "KPOS", PosOptions, VoucherOptions, 1, 1, 1, 1, 1, bDirectAccess:=True, KOTData:=kotData))
        Assert.Empty(Spooled())                                                  ' a table instead of files
        ' Each row gives printer, station, KOT number, print case "K", and printData holding that
        ' slip's text.
        Assert.Equal({"GrillPrn KChef 77 K 2   Paneer Tikka", "BarPrn KChef 78 K 4   Lime Soda"}, kotData.Rows.Cast(Of DataRow).
                     Select(Function(r) String.Join(" ", r("PrinterName"), r("StationName"), r("KotNumber"), r("PrintCase"), Regex.Match(Plain(r("printData")), "\d   \w+ \w+").Value)))
        Dim returned As String = ""
        ' StringData hands the text back unchanged. No spool file results, as the file list at the
        ' end shows.
        Assert.True(printer.MakePrintingFile("KPOS", "Total 600", "KBillPrn", 9101, "B", 0, "", "", Nothing, WebServicePrintResultType.StringData, returned))
        Assert.Equal("Total 600", returned)
        ' This call leaves one test-page file, T0.1.
        printer.PrintTestPage("KPOS", "KBillPrn", "Bill printer ", 212)
        Using ms As New MemoryStream
            Using zip As New Compression.GZipStream(ms, Compression.CompressionMode.Compress)
                Dim data As New DataSet
                data.Tables.Add(kotData)
                ' GZip over a binary-serialized DataSet: the form DeCompressDataSet and
                ' MakePrintingFileLocal read.
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(zip, data)
            End Using
            ' Read only after the GZipStream is disposed, which writes its final block. Reading
            ' inside the inner Using would give incomplete data.
            Dim bytes = ms.ToArray()
            Assert.Equal(2, Printing.DeCompressDataSet(bytes).Tables(0).Rows.Count)
            ' Writes each row of the table as a spool file: the KOT 77 and 78 files listed below.
            Assert.True(printer.MakePrintingFileLocal(bytes))
        End Using
        ' Compressed bytes that hold no data set are refused before any object in them is built.
        Using ms As New MemoryStream
            Using zip As New Compression.GZipStream(ms, Compression.CompressionMode.Compress)
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(zip, New List(Of String) From {"KChef"})
            End Using
            Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() printer.MakePrintingFileLocal(ms.ToArray()))
        End Using
        Dim files = Spooled()
        ' The .dxt for KOT 78 is written again from the rows. No food-tag file appears, because no
        ' tags were asked for.
        Assert.Equal({"FR6KChef/BarPrn.K78.1.dxt", "FR6KChef/BarPrn.K78.1.txt", "FR6KChef/GrillPrn.K77.1.txt", "FR6KPOS/KBillPrn.T0.1.txt"}, files.Keys.OrderBy(Function(k) k))
        For Each row As DataRow In kotData.Rows
            ' Each file, named from its row's station, printer and "K" plus the KOT number, begins
            ' with that row's printData.
            Assert.StartsWith(Plain(row("printData")), files("FR6" & row("StationName") & "/" & row("PrinterName") & ".K" & row("KotNumber") & ".1.txt"))
        Next
        Assert.Contains("3   Butter Naan", files("FR6KChef/GrillPrn.K77.1.txt"))
        Assert.Contains("4   Lime Soda", files("FR6KChef/BarPrn.K78.1.txt"))
        Assert.Contains("Check Bill printer KBillPrn on KPOS", files("FR6KPOS/KBillPrn.T0.1.txt"))
    End Sub
End Class
