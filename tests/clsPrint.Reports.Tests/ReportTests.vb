''' <summary>
''' The POS reports on one day of one location: two bills (cash with change, card), a return paid back in cash,
''' stock, and a batch whose cash drawer was counted at opening and closing. A bill of the day before stays out.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Station is the StationName seeded for StationID 931, and Loc and User are that id, so each
    ''' report reads the seeded rows; Day, written year first, is the 15th of both bills, the return
    ''' and batch B931.
    ''' </summary>
    Private Const Station = "RPT1", Day = "2031/03/15", Loc = 931, User = 931
    ''' <summary>
    ''' OptID708 and OptID984 are the elements that MdlStandardTests reads as PrintDecimalPlaceQty
    ''' and PrintDecimalPlaceAmt.
    ''' </summary>
    Private Const Options = "<Options><OptID708>113</OptID708><OptID984>115</OptID984></Options>"
    ''' <summary>
    ''' A new folder for each test instance, named from a hyphen-free Guid, keeps tests from reading
    ''' each other's spool files; the trailing separator lets Spooled build paths by plain
    ''' concatenation.
    ''' </summary>
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), "reports" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly con As String = TestDb.ConnectionString
    Private ReadOnly printer As New Printing

    Public Sub New()
        ' Every key the inserts use is deleted first, so a rerun starts from the same rows. Bill
        ' 9311 is 95.50, paid with 100 cash and 4.50 change, and 9312 is 60 by card. Bill 9313
        ' lies on the 14th in another batch, return 9314 pays back one 20 tea in cash, and
        ' location 930's 50 teas must not count. The drawer SQL lists the notes counted at opening
        ' (100x1 + 50x2 = 200) and at closing (10x27 = 270).
        TestDb.Exec(
            "DELETE FROM OPOSMaster WHERE OPOSID = 931; DELETE FROM StationMaster WHERE StationID = 931; DELETE FROM LocationMaster WHERE LocationID IN (930, 931);" &
            " DELETE FROM StreetMaster WHERE StreetID = 931; DELETE FROM LocalityMaster WHERE LocalityID = 931; DELETE FROM UserMaster WHERE UserID = 931;" &
            " DELETE FROM ModeOfPayment WHERE MOPID IN (1, 932); DELETE FROM ProductMaster WHERE ProductID IN ('R1', 'R2'); DELETE FROM DepartmentMaster WHERE DepartmentID = 931;" &
            " DELETE FROM ProductGroupMaster WHERE ProductGroupID = 931; DELETE FROM Stock WHERE ProductID IN ('R1', 'R2'); DELETE FROM BatchMaster WHERE BatchID = 'B931';" &
            " DELETE FROM CashDrawerBalancing WHERE BatchID = 'B931'; DELETE FROM SaleHeader WHERE LocationID = 931; DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 9311 AND 9314;" &
            " DELETE FROM SalePayment WHERE SerialNumber BETWEEN 9311 AND 9314; DELETE FROM SaleReturnHeader WHERE LocationID = 931;" &
            " DELETE FROM SaleReturnDetail WHERE SerialNumber = 9314.0931; DELETE FROM SaleReturnPayment WHERE SerialNumber = 9314.0931;" &
            " INSERT INTO OPOSMaster (OPOSID, OPOSName, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, PCutPaperAfterPrint," &
            "  OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, DblWidthBold," &
            "  CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand) VALUES (931, 'RptPrinter', 0, 0, 40, 0, 1, 0, 0, 0, 0, 0, '', 0, 0, 0, '', '', '', '', '', '', '', '', '', '', '', '');" &
            " INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (931, 'RPT1', 931, 0, 0, 0); INSERT INTO StreetMaster VALUES (931, 'Mill Road'); INSERT INTO LocalityMaster VALUES (931, 'Riverside');" &
            " INSERT INTO LocationMaster (LocationID, LocationName, LocationCode, CompanyName, StreetID, LocalityID) VALUES (931, 'Rpt Store', 'RS', 'Rpt Company', 931, 931), (930, 'Rpt Other', 'RO', 'Rpt Other', 931, 931);" &
            " INSERT INTO UserMaster (UserID, UserName) VALUES (931, 'Reporter'); INSERT INTO ModeOfPayment VALUES (1, 'Cash', 1, 0), (932, 'Rpt Card', 2, 0);" &
            " INSERT INTO DepartmentMaster VALUES (931, 'Rpt Dept'); INSERT INTO ProductGroupMaster VALUES (931, 'Rpt Group');" &
            " INSERT INTO ProductMaster (ProductID, ProductName, PrintName, DepartmentID, ProductGroupID, GenerateProduction, StandardCostPrice) VALUES ('R1', 'Rpt Tea', 'Rpt Tea', 931, 931, 0, 8), ('R2', 'Rpt Cake', 'Rpt Cake', 931, 931, 0, 30);" &
            " INSERT INTO Stock VALUES (931, 'R1', 10, 2.5), (931, 'R2', 4, 10), (930, 'R1', 50, 2.5);" &
            " INSERT INTO BatchMaster VALUES ('B931', 931, '2031-03-15 09:00', '2031-03-15 22:00');" &
            " INSERT INTO CashDrawerBalancing VALUES ('2031-03-15 09:00', '2031-03-15 22:00', 'B931', 931, 931, 931, 931, 1, 200, 270," &
            "  'SELECT 100 AS Denomonation, 1 AS Number UNION ALL SELECT 50, 2', 'SELECT 10 AS Denomonation, 27 AS Number'), ('2031-03-15 09:00', '2031-03-15 22:00', 'B931', 931, 931, 931, 931, 932, 0, 60, '', '');" &
            " INSERT INTO SaleHeader (SerialNumber, VoucherDate, CreateLocationID, LocationID, StationID, UserID, BatchID, QtyTotal, RoundOffAmt, BillAmount, Status, NoOfPax, DateTimeOut) VALUES" &
            "  (9311.0931, '2031-03-15 10:15', 931, 931, 931, 931, 'B931', 3, 0, 95.5, 2, 2, '2031-03-15 10:15'), (9312.0931, '2031-03-15 11:40', 931, 931, 931, 931, 'B931', 3, 0, 60, 2, 1, '2031-03-15 11:40')," &
            "  (9313.0931, '2031-03-14 18:00', 931, 931, 931, 931, 'B930', 9, 0, 999, 2, 1, '2031-03-14 18:00');" &
            " INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, ProductChildID, Quantity, SaleRate, FinalSaleRate, FinalSaleAmount, IncludeInRate, TaxAmount, DiscountFinal, MenuID, CancellationReasonID) VALUES" &
            "  (9311.0931, 1, 0, 'R1', 'R1-01', 2, 20, 20, 40, 1, 0, 0, 0, 0), (9311.0931, 2, 0, 'R2', 'R2-01', 1, 55.5, 55.5, 55.5, 1, 0, 0, 0, 0)," &
            "  (9312.0931, 1, 0, 'R1', 'R1-01', 3, 20, 20, 60, 1, 0, 0, 0, 0), (9313.0931, 1, 0, 'R1', 'R1-01', 9, 111, 111, 999, 1, 0, 0, 0, 0);" &
            " INSERT INTO SalePayment (SerialNumber, MOPID, Amount, TenderAmount, ReturnAmount, IsTIP) VALUES (9311.0931, 1, 100, 100, 4.5, 0), (9312.0931, 932, 60, 60, 0, 0), (9313.0931, 1, 999, 999, 0, 0);" &
            " INSERT INTO SaleReturnHeader (SerialNumber, VoucherDate, CreateLocationID, LocationID, StationID, UserID, BatchID, BillAmount, RoundOffAmt, NoOfPax, DateTimeOut) VALUES" &
            "  (9314.0931, '2031-03-15 12:05', 931, 931, 931, 931, 'B931', 20, 0, 0, '2031-03-15 12:05');" &
            " INSERT INTO SaleReturnDetail (SerialNumber, SrlNo, ProductID, ProductChildID, Quantity, SaleRate, FinalSaleAmount, DiscountFinal, IncludeInRate, TaxAmount, CancellationReasonID) VALUES" &
            "  (9314.0931, 1, 'R1', 'R1-01', 1, 20, 20, 0, 1, 0, 0);" &
            " INSERT INTO SaleReturnPayment (SerialNumber, MOPID, Amount, TenderAmount, ReturnAmount) VALUES (9314.0931, 1, 20, 20, 0)")
        ' Spooled looks for every report's file under this folder.
        Printing.ServerLocation = spool
        printer.SetVariables(con, Station, Options, "")
    End Sub

    ''' <summary>Runs a report, closing (and failing on) any message box it shows; takes its spool file as the spooler does.</summary>
    Private Function Spooled(name As String, job As Action) As String
        Assert.Empty(FormsShownBy(job).Select(Function(f) CStr(f.Tag)))
        ' RptPrinter is the OPOSName of printer 931, the station's BillPrinter; for SR10 this
        ' reads spool\FR6RPT1\RptPrinter.SR10.1.txt.
        Dim file = spool & "FR6" & Station & "\RptPrinter." & name & ".1.txt"
        Dim text = IO.File.ReadAllText(file)
        ' Removing the folder after each read means a second report in one test, such as r after z
        ' under the same CDZ931 name, is read from the file it wrote itself.
        IO.Directory.Delete(spool, True)
        Return text
    End Function

    ''' <summary>Each label is followed on its line by the amounts given, in order.</summary>
    Private Sub Shows(text As String, ParamArray lines As String())
        For Each l In lines
            ' Pieces are escaped and joined by one or more spaces, so they must stand in order on
            ' one line. The lookahead ends the last amount at a space, carriage return,
            ' parenthesis or end of text, so 100.00 does not match inside 100.005. The label has
            ' no start anchor, so Total|135.50 is also met by Item Total 135.50.
            Assert.Matches(String.Join(" +", l.Split("|"c).Select(Function(s) System.Text.RegularExpressions.Regex.Escape(s))) & "(?= |\r|\(|$)", text)
        Next
    End Sub

    <Fact>
    Public Sub SaleReportTotalsTheDaysSaleLines()
        Dim text = Spooled("SR10", Sub() printer.SaleReportPosPrint(con, Station, User, Loc, 0, Day, "dd/MM/yyyy", "HH:mm"))
        ' Tea is 2 from bill 9311 plus 3 from 9312 at 20 each, 5 for 100.00; with the 55.50 cake
        ' the total is 6 for 155.50. The 9 teas of the 14th stay out, and the returned tea is not
        ' taken off.
        Shows(text, "Rpt Cake|1|55.50", "Rpt Tea|5|100.00", "Total Sale|6|155.50")
    End Sub

    <Fact>
    Public Sub StockReportTotalsTheLocationsStock()
        Dim text = Spooled("STK10", Sub() printer.StockReportPOSPrint(con, Station, Loc, "dd/MM/yyyy", "HH:mm"))
        ' Quantity times rate at location 931: tea 10 x 2.5 = 25.00 and cake 4 x 10 = 40.00,
        ' giving 14 for 65.00, without location 930's 50 teas.
        Shows(text, "Rpt Tea|10|25.00", "Rpt Cake|4|40.00", "Total Stock|14|65.00")
    End Sub

    <Fact>
    Public Sub MopSummaryNetsReturnsOutOfTheOperatorsPayments()
        Dim text = Spooled("MOP10", Sub() printer.MOPSummary(con, Station, Day, User, Loc, Loc, 0))
        ' Cash is 100 tendered, less 4.50 change, less the 20 paid back, which is 75.50; with the
        ' card's 60 that makes 135.50, the 155.50 of items less the returned 20.
        Shows(text, "MOP Summary: Reporter", "Cash|75.50", "Rpt Card|60.00", "Total|135.50", "Rpt Group|135.50", "Item Total|135.50", "Total Bills|2.00")
    End Sub

    <Fact>
    Public Sub XAndZReportsBalanceTheBatch()
        ' Gives bill 9311 voucher 931 and a 9.50 charge, so the report has the Svc Charge row
        ' checked below.
        TestDb.Exec("UPDATE SaleHeader SET VoucherID = 931 WHERE SerialNumber = 9311.0931; DELETE FROM ChargesMaster WHERE ChargesID = 931; DELETE FROM ChargesDetail WHERE SerialNumber = 9311.0931;" &
            " INSERT INTO ChargesMaster VALUES (931, 'Svc Charge'); INSERT INTO ChargesDetail (SerialNumber, VoucherID, ChargesID, ChargesType, ChargesAmount) VALUES (9311.0931, 931, 931, 0, 9.5)")
        ' The integer overload gives (CreateLocationId = 931), as MdlStandardTests shows; the
        ' batch filter names the header H.
        Dim where = CreateLocationWhereCondition("CreateLocationId", Loc) & " AND H.BatchID IN ('B931')"
        ' r prints the Z report again under a reprint banner and reuses its CDZ931 file name; all
        ' three kinds must show the same figures.
        For Each kind In {"x", "z", "r"}
            Dim text = Spooled(If(kind = "x", "CDX", "CDZ") & User, Sub() printer.XANDZReportPrint(con, where, Station, "dd/MM/yyyy", "HH:mm", 0, 2, 0, kind, Day, Loc, 931,
                "'B931'", User, "'932'", True, True, True, False, If(kind = "x", "Open", "Close"), Loc, 0, "", True))
            Assert.Contains(If(kind = "x", "X REPORT", If(kind = "z", "Z REPORT", "*** Re Printed ***  Z REPORT")), text)
            ' Total is 200 opening + 155.50 sales - 20 returns = 335.50, and Closing Total is 270
            ' cash + 60 card = 330.00, so Over/Short is -5.50, all of it on cash (270 - 200 -
            ' 75.50). Cost Of Goods is the 4 kept teas at cost 8 plus 1 cake at 30, which is
            ' 62.00; Total Change is bill 9311's 4.50.
            Shows(text, "Cash|200.00", "Cash|75.50", "Rpt Card|60.00", "Cash|270.00", "Cash|-5.50", "Opening Total|200.00", "Sales|155.50", "Returns|20.00",
                  "Total|335.50", "Closing Total|330.00", "Over/Short|-5.50", "Total Tendered|80.00", "Total Change|4.50", "Cost Of Goods|62.00", "Rpt Dept|135.50", "Svc Charge|9.50")
        Next
    End Sub

    <Fact>
    Public Sub CountingSlipsListTheCountedNotesAndModes()
        Dim open = Spooled("CDCS" & User, Sub() printer.PrintCountingSlip(con, Station, "dd/MM/yyyy", "HH:mm", 0, 2, Day, Loc, 931, "B931", User, "open"))
        ' The opening slip lists the notes from the opening SQL first, then the opening amount for
        ' each mode.
        Shows(open, "Opening Counting Slip", "100.00 X|1|:|100.00", "50.00 X|2|:|100.00", "Total:|200.00", "Cash|:|200.00", "Total|:|200.00")
        ' A count of one kind of note is still listed.
        Dim close = Spooled("CDCS" & User, Sub() printer.PrintCountingSlip(con, Station, "dd/MM/yyyy", "HH:mm", 0, 2, Day, Loc, 931, "B931", User, "close"))
        ' 27 tens make 270 cash, and with the card's counted 60 the closing slip totals 330.00;
        ' both slips share the file name CDCS931.
        Shows(close, "Closing Counting Slip", "10.00 X|27|:|270.00", "Total:|270.00", "Cash|:|270.00", "Rpt Card|:|60.00", "Total|:|330.00")
    End Sub
End Class
