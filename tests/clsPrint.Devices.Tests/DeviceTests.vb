''' <summary>
''' The cash drawer and the pole display through POS for .NET. A station's drawer is named by its row
''' (StationMaster.CashDrawer -> OPOSMaster.OPOSName); the devices file lists the devices there are, and the
''' devices' log shows what each job did to them.
''' </summary>
Public Class DeviceTests
    Implements IDisposable
    ''' <summary>
    ''' Connection string used for both the set-up SQL and the device jobs.
    ''' </summary>
    Private ReadOnly con As String = TestDb.ConnectionString
    ''' <summary>
    ''' A new folder for each test, since xUnit builds a new instance per test. It ends in "/"
    ''' because file paths are formed by concatenation.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "devices" & Guid.NewGuid().ToString("N")) & "/"
    ''' <summary>
    ''' One Printing shared by the constructor and the test, so settings cached by SetVariables
    ''' below carry into each test.
    ''' </summary>
    Private ReadOnly p As New Printing

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Lists drawers Till161 and Till164 and display BCD. Ghost163 is left out on purpose, so
        ' DEV2's drawer cannot be found.
        File.WriteAllLines(folder & "PosDevices.config", {"CashDrawer,Till161", "CashDrawer,Till164", "LineDisplay,BCD"})
        ' These variables tell the device layer which device list to read and where to write its
        ' log. Both point into this test's folder.
        Environment.SetEnvironmentVariable("POS_DEVICES_CONFIG", folder & "PosDevices.config")
        Environment.SetEnvironmentVariable("POS_DEVICES_LOG", folder & "PosDevices.log")
        ' ServerLocation is shared state. Spooled slips land in this folder and are removed with
        ' it in Dispose.
        Printing.ServerLocation = folder
        ' Row 161 is the slip printer, with OpenDrawer 653 and a drawer command; rows 162–164 are
        ' named devices only. DEV1 uses drawer 162 (Till161) and DEV2 uses 163 (Ghost163). Station
        ' 163 is deleted here but inserted only by one test, so every run starts without it.
        TestDb.Exec("DELETE FROM OPOSMaster WHERE OPOSID BETWEEN 161 AND 164; DELETE FROM StationMaster WHERE StationID BETWEEN 161 AND 163;" &
            " INSERT INTO OPOSMaster (OPOSID, OPOSName, OPOSType, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint," &
            "  PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode, LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold," &
            "  DblWidthNormal, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand)" &
            "  VALUES (161, 'Slip161', 1, 212, 0, 40, 0, 1, 0, 0, 0, 653, 0, '', 0, 0, 0, '', '', '', '', '', '', '', '', '', '', '', '27,112,48,55,121,', '');" &
            " INSERT INTO OPOSMaster (OPOSID, OPOSName) VALUES (162, 'Till161'), (163, 'Ghost163'), (164, 'Till164');" &
            " INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (161, 'DEV1', 161, 162, 0, 0), (162, 'DEV2', 161, 163, 0, 0)")
        ' Caches DEV1's settings at construction. The drawer test relies on DEV3 being absent from
        ' this cache.
        p.SetVariables(con, "DEV1", "", "", True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes the folder recursively, which removes the device list, the log and any spooled
        ' slips.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>The devices' log without its time stamps.</summary>
    Private Function Logged() As String()
        ' A missing log means no device was touched. An empty array lets Assert.Equal and
        ' Assert.Empty compare directly.
        If Not File.Exists(folder & "PosDevices.log") Then Return {}
        ' Every log line is taken to begin with a 20-character time stamp, which is cut off.
        Return File.ReadAllLines(folder & "PosDevices.log").Select(Function(l) l.Substring(20)).ToArray()
    End Function

    ''' <summary>
    ''' Expected log of one drawer kick. The first use of a drawer adds Open and Claim 100 before
    ''' enabling it. For example, Kicked("Till161", False) gives the three lines "CashDrawer
    ''' Till161: DeviceEnabled True", "…: OpenDrawer" and "…: DeviceEnabled False".
    ''' </summary>
    Private Shared Function Kicked(drawer As String, Optional first As Boolean = True) As String()
        Dim kick = {"DeviceEnabled True", "OpenDrawer", "DeviceEnabled False"}
        Return If(first, {"Open", "Claim 100"}.Concat(kick), kick).Select(Function(s) "CashDrawer " & drawer & ": " & s).ToArray()
    End Function

    <Fact>
    Public Sub OpenCashDrawerKicksTheStationsDrawerUntilClosed()
        p.OpenCashDrawer(con, "DEV1", True)
        ' The three calls leave only two kicks in the log, and only the first kick opens and
        ' claims, so the drawer stays open between calls.
        p.OpenCashDrawer(con, "DEV1", True)
        p.OpenCashDrawer(con, "DEV1", False)
        ' Logs Close for the open drawer, so the later DEV3 kick begins again with Open and Claim.
        p.CloseCashDrawer()
        ' A station added after the settings were cached is looked up in the database.
        TestDb.Exec("INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (163, 'DEV3', 161, 164, 0, 0)")
        ' DEV3's drawer 164 (Till164) is found through the database although it is missing from
        ' the cached settings. It is a fresh device, so the full kick is logged.
        p.OpenCashDrawer(con, "DEV3", True)
        Assert.Equal(Kicked("Till161").Concat(Kicked("Till161", False)).Concat({"CashDrawer Till161: Close"}).Concat(Kicked("Till164")), Logged())
    End Sub

    <Fact>
    Public Sub OpenTestCashDrawerKicksTheNamedDrawer()
        ' "[None]" as the drawer name logs nothing. The expected log holds only the Till164 kick.
        p.OpenTestCashDrawer("DEV1", "[None]")
        p.OpenTestCashDrawer("DEV1", "Till164")
        Assert.Equal(Kicked("Till164"), Logged())
    End Sub

    <Fact>
    Public Sub PrepaidSlipOpensTheDrawerBeforeOrAfterPrinting()
        ' Seeds prepaid transaction 1601.0161. Its customer's salutation ID 1616 maps to
        ' FormatMaster text 'Mr.', and transaction type 264 maps to 'Fill'. Location and user 161
        ' supply the company and the user the slip reads.
        TestDb.Exec("DELETE FROM PrepaidTransaction WHERE CustomerID = 'C161'; DELETE FROM CustomerMaster WHERE CustomerID = 'C161'; DELETE FROM FormatMaster WHERE FormatID IN (264, 1616);" &
            " DELETE FROM ModeOfPayment WHERE MOPID = 161; DELETE FROM LocationMaster WHERE LocationID = 161; DELETE FROM UserMaster WHERE UserID = 161;" &
            " INSERT INTO PrepaidTransaction (SerialNumber, VoucherDate, VchIDPrefix, VchIDYMD, VchNumber, CustomerID, CardSerial, TransactionType, MOPID, Amount, ExchangeRate, LocationID, UserID)" &
            "  VALUES (1601.0161, '2026-03-01 09:00', 'PP', '', 16, 'C161', 1, 264, 161, 300, 0, 161, 161);" &
            " INSERT INTO CustomerMaster (CustomerID, CustomerName, FirstName, SalutationID, CardID, CardSerial, [Limit], Spent, Deposit) VALUES ('C161', 'Ravi Nair', 'Ravi', 1616, 'CARD161', 1, 300, 0, 50);" &
            " INSERT INTO FormatMaster (FormatID, FormatType) VALUES (264, 'Fill'), (1616, 'Mr.'); INSERT INTO ModeOfPayment (MOPID, MOPName) VALUES (161, 'Cash');" &
            " INSERT INTO LocationMaster (LocationID, CompanyName) VALUES (161, 'Drawer Stores'); INSERT INTO UserMaster (UserID, UserName) VALUES (161, 'till')")
        ' The slip is spooled in DEV1's folder under printer Slip161, with 1601 from the serial
        ' and copy 1.
        Dim slip = folder & "FR6DEV1/Slip161.Pre1601.1.txt"
        ' OpenDrawer 653 (before print): the drawer is kicked through the device, then the slip is spooled.
        Assert.Empty(FormsShownBy(Sub() p.PrintPrepaidTransaction(1601.0161, 0, con, "DEV1", "", "", "dd/MM/yyyy", 161)))
        ' Till161 is DEV1's CashDrawer row, so the kick happens through the device before the slip
        ' is written.
        Assert.Equal(Kicked("Till161"), Logged())
        ' The salutation reaches the slip through the FormatMaster lookup.
        Assert.Contains("Mr. Ravi Nair", File.ReadAllText(slip))
        ' OpenDrawer 654 (after print): no device call; the printer's drawer command ends the slip.
        File.Delete(folder & "PosDevices.log")
        ' p cached OpenDrawer 653 when it was constructed, so the changed row needs a new Printing
        ' with its own SetVariables.
        TestDb.Exec("UPDATE OPOSMaster SET OpenDrawer = 654 WHERE OPOSID = 161")
        Dim after As New Printing
        after.SetVariables(con, "DEV1", "", "", True)
        Assert.Empty(FormsShownBy(Sub() after.PrintPrepaidTransaction(1601.0161, 0, con, "DEV1", "", "", "dd/MM/yyyy", 161)))
        ' The log was deleted above and no device call recreated it.
        Assert.Empty(Logged())
        ' TrimEnd drops trailing line breaks. The slip must end with the drawer command stored in
        ' row 161's CashDrawerCommand.
        Assert.EndsWith(Chr(27) & "p07y", File.ReadAllText(slip).TrimEnd())
    End Sub

    <Fact>
    Public Sub LoadPoleDisplayClearsTheDisplay()
        ' The blink rate is set straight in the cached display settings. The log below shows it
        ' reaching the device as BlinkRate 250.
        p.LD_HashTable(Printing.LDKey.iCDBlinkRate) = 250
        ' Exactly one form is shown while the display loads.
        Assert.Single(FormsShownBy(Sub() p.LoadPoleDisplay()))
        ' The order is open, claim, enable, blink rate, clear. No disable follows, because the
        ' display is left enabled.
        Assert.Equal({"Open", "Claim 100", "DeviceEnabled True", "BlinkRate 250", "ClearText"}.Select(Function(s) "LineDisplay BCD: " & s), Logged())
    End Sub

    <Fact>
    Public Sub UnknownDevicesAreNotOpened()
        ' DEV2's drawer Ghost163 is not among the devices: GetDevice gives Nothing and the jobs end quietly.
        Assert.Empty(FormsShownBy(Sub()
                             ' DEV2's drawer row is Ghost163, which is not in the device list.
                             p.OpenCashDrawer(con, "DEV2", True)
                             p.OpenTestCashDrawer("DEV2", "Ghost163")
                             ' Closing with no drawer open raises no dialog and logs nothing.
                             p.CloseCashDrawer()
                         End Sub))
        ' Without the display, LoadPoleDisplay fails on the missing device.
        File.WriteAllLines(folder & "PosDevices.config", {"CashDrawer,Till161"})
        ' The list is rewritten after construction, yet the load fails. The device list is
        ' therefore read when the display is loaded, not when settings are cached.
        Assert.ThrowsAny(Of Exception)(Sub() FormsShownBy(Sub() p.LoadPoleDisplay()))
        ' The failure happened before any device was opened, so nothing was logged.
        Assert.Empty(Logged())
    End Sub
End Class
