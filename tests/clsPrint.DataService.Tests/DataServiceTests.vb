''' <summary>
''' clsDataAccess through the data service stand-in (stubs/DataService) at the address of this project's App.config:
''' set-up and checks go straight to the database (TestDb), the job itself through the service.
''' </summary>
Public Class DataServiceTests
    ''' <summary>
    ''' The address of the data service, read from this project's App.config. It is copied into
    ''' Printing's shared service paths at the start of every test, because those paths are shared
    ''' state and each test must set them before calling clsDataAccess.
    ''' </summary>
    Private Shared ReadOnly Service As String = ConfigurationManager.AppSettings("DataService")
    ''' <summary>
    ''' Connection string for the test database. The ExecuteDataSet test passes an empty string
    ''' instead and still gets its rows, which shows the rows come back through the service.
    ''' </summary>
    Private ReadOnly con As String = TestDb.ConnectionString

    ' Under Mono a service call made on a thread that holds WinForms' synchronization context (installed by the
    ' first form or control, e.g. mdlStandard's) now and then never sees its answer and waits out the timeout.
    Shared Sub New()
        ' Runs once, before any test of this class creates a control. With AutoInstall off, later
        ' forms and controls leave the thread's synchronization context alone, so service calls
        ' wait on no message loop.
        WindowsFormsSynchronizationContext.AutoInstall = False
    End Sub

    ''' <summary>
    ''' Turns each row into its first two columns joined by a space. For example, row (951, "Crème
    ''' box") becomes "951 Crème box". Only columns 0 and 1 are read, so every query passed here
    ''' must select the ID first.
    ''' </summary>
    Private Shared Function Lines(t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString() & " " & r(1).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' The where text is pasted into the SQL unchanged. ORDER BY UnitID keeps the array order
    ''' fixed, so it can be compared with Assert.Equal.
    ''' </summary>
    Private Shared Function Units(where As String) As String()
        Return Lines(TestDb.Query("SELECT UnitID, UnitName FROM UnitMaster WHERE " & where & " ORDER BY UnitID"))
    End Function

    <Fact>
    Public Sub ExecuteNonQuerySendsTheCompressedSqlToTheService()
        ' The delete runs before the insert, so a row left by an earlier run cannot break the
        ' insert. IDs from 951 keep these rows apart from other tests' rows.
        TestDb.Exec("DELETE FROM UnitMaster WHERE UnitID = 951; INSERT INTO UnitMaster (UnitID, UnitName) VALUES (951, N'Box')")
        Printing.DirectServicePath = Service
        ' The accented N'' literal checks that non-ASCII text survives the compressed trip. The
        ' expected 1 is the affected-row count passed back from the server.
        Assert.Equal(1, clsDataAccess.ExecuteNonQuery(con, "UPDATE UnitMaster SET UnitName = N'Crème box' WHERE UnitID = 951"))
        ' Read back directly through TestDb, not through the service, so the check does not depend
        ' on the path under test.
        Assert.Equal({"951 Crème box"}, Units("UnitID = 951"))
    End Sub

    <Fact>
    Public Sub ExecuteDataSetBringsTheRowsBackFromTheService()
        TestDb.Exec("DELETE FROM UnitMaster WHERE UnitID IN (952, 953); INSERT INTO UnitMaster (UnitID, UnitName) VALUES (952, N'Pallet'), (953, N'Sack')")
        Printing.DirectServicePath = Service
        ' The connection string is empty here, yet the two rows arrive: the service side supplies
        ' the database.
        Dim t = clsDataAccess.ExecuteDataSet("", "SELECT UnitID, UnitName FROM UnitMaster WHERE UnitID IN (952, 953) ORDER BY UnitID").Tables(0)
        Assert.Equal({"952 Pallet", "953 Sack"}, Lines(t))
        ' The column keeps its Integer type, so the data set arrives typed, not as text.
        Assert.Equal(GetType(Integer), t.Columns("UnitID").DataType)
        ' A statement that fails on the server: the service reports it and ExecuteDataSet gives Nothing.
        Assert.Null(clsDataAccess.ExecuteDataSet(con, "SELECT * FROM NoSuchTable"))
    End Sub

    <Fact>
    Public Sub InsertUpdateDeleteAppliesTheChangeSetInOneTransaction()
        ' The UserMaster and Server rows are added only when missing (WHERE NOT EXISTS). Reruns
        ' and rows from other tests therefore never create duplicates.
        TestDb.Exec("DELETE FROM UnitMaster WHERE UnitID IN (954, 955);" &
            " INSERT INTO UserMaster (UserID, UserName, Password) SELECT 1, N'admin', N'pw' WHERE NOT EXISTS (SELECT 1 FROM UserMaster WHERE UserID = 1);" &
            " INSERT INTO Server (LocationID, DatabaseVersion, MLGUID) SELECT 1, 1, N'guid' WHERE NOT EXISTS (SELECT 1 FROM Server)")
        Printing.DirectServicePath = Service
        ' Both shared paths point at the service, so the change-set call and the ExecuteDataSet
        ' check after it reach the same service whichever path each one reads.
        Printing.ServicePath = Service
        ' x starts as Nothing and is built up by the AddXml calls. These must receive it by
        ' reference, because the same variable is then passed whole to InsertUpdateDelete.
        Dim x As XElement = Nothing
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "954"), New ColumnNameValue("UnitName", "Tray")})
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "955"), New ColumnNameValue("UnitName", "Tub")})
        ' The update and the delete act on rows inserted earlier in the same set, so the order of
        ' entries matters. 954 is inserted and then renamed; 955 is inserted and then deleted.
        ' Only "954 Tray of 6" is left.
        clsXmlUtility.AddXmlForUpdate(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitName", "Tray of 6")}, "UnitID = 954", "")
        clsXmlUtility.AddXmlForDelete(x, "UnitMaster", "UnitID = 955")
        Assert.True(clsDataAccess.InsertUpdateDelete(x, con))
        Assert.Equal({"954 Tray of 6"}, Lines(clsDataAccess.ExecuteDataSet(con, "SELECT UnitID, UnitName FROM UnitMaster WHERE UnitID IN (954, 955)").Tables(0)))

        ' A failed statement: the service answers False and keeps none of the change set.
        clsXmlUtility.AddXmlForInsert(x, "UnitMaster", New List(Of ColumnNameValue) From {New ColumnNameValue("UnitID", "955"), New ColumnNameValue("UnitName", "Tub")})
        ' This raw statement fails on the server. The 955 insert queued before it in the same set
        ' must therefore be rolled back with it.
        clsXmlUtility.AddXmlForQuery(x, "UPDATE NoSuchTable SET UnitName = 'x'")
        Assert.False(clsDataAccess.InsertUpdateDelete(x, con))
        ' Checked straight in the database: with no 955 row, the earlier insert from the failed
        ' set was not kept.
        Assert.Empty(Units("UnitID = 955"))
    End Sub

    <Fact>
    Public Sub StockReportReadsItsRowsThroughTheService()
        ' Builds the chain the report reads: station DS1, bill printer 951 (DsPrinter, 40
        ' columns), location 951 with its company name, and two stock lines of quantity and rate.
        ' 12 × 2.5 = 30.00 and 3 × 40 = 120.00, for totals of 15 and 150.00 as checked below.
        TestDb.Exec("DELETE FROM OPOSMaster WHERE OPOSID = 951; DELETE FROM StationMaster WHERE StationID = 951; DELETE FROM LocationMaster WHERE LocationID = 951;" &
            " DELETE FROM StreetMaster WHERE StreetID = 951; DELETE FROM LocalityMaster WHERE LocalityID = 951; DELETE FROM ProductMaster WHERE ProductID IN ('DS1', 'DS2'); DELETE FROM Stock WHERE LocationID = 951;" &
            " INSERT INTO OPOSMaster (OPOSID, OPOSName, DriverType, DevicePort, PNoOfCols, NoOfColsCondense, NumberOfCopy, PNoOfLinesBeforePrint, PNoOfLinesAfterPrint, PCutPaperAfterPrint, OpenDrawer, PrintLogo, LDDisplayMode," &
            "  LDBlinkRate, LDNoOfLine, LDNoOfCharacter, HTMLCSSStyle, StandardNormal, StandardBold, CondenseNormal, CondenseBold, DblWidthBold, CenterAlign, LeftAlign, CutCommand, BuzzerCommand, CashDrawerCommand, BarcodeCommand)" &
            "  VALUES (951, 'DsPrinter', 0, 0, 40, 0, 1, 0, 0, 0, 0, 0, '', 0, 0, 0, '', '', '', '', '', '', '', '', '', '', '', ''); INSERT INTO StationMaster (StationID, StationName, BillPrinter, CashDrawer, BCPrinterID, LocalKOT) VALUES (951, 'DS1', 951, 0, 0, 0);" &
            " INSERT INTO StreetMaster VALUES (951, 'Quay Street'); INSERT INTO LocalityMaster VALUES (951, 'Harbour');" &
            " INSERT INTO LocationMaster (LocationID, LocationName, LocationCode, CompanyName, StreetID, LocalityID) VALUES (951, 'Depot', 'DP', 'Harbour Stores', 951, 951);" &
            " INSERT INTO ProductMaster (ProductID, ProductName, PrintName) VALUES ('DS1', 'Rope', 'Rope'), ('DS2', 'Net', 'Net'); INSERT INTO Stock VALUES (951, 'DS1', 12, 2.5), (951, 'DS2', 3, 40)")
        ' A unique temporary folder per run. It ends in a separator because spool paths are built
        ' by plain concatenation onto ServerLocation.
        Dim spool = Path.Combine(Path.GetTempPath(), "dataservice" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Printing.ServerLocation = spool
        Printing.DirectServicePath = Service
        Dim printer As New Printing
        ' The job runs while the forms it shows are gathered. An empty result means no dialog
        ' (such as an error message) appeared. The tags are projected so that a failure lists
        ' them.
        Assert.Empty(FormsShownBy(Sub()
                                      ' SetVariables loads station DS1's printer settings before
                                      ' the report for location 951 is printed.
                                      printer.SetVariables(con, "DS1", "", "")
                                      printer.StockReportPOSPrint(con, "DS1", 951, "dd/MM/yyyy", "HH:mm")
                                  End Sub).Select(Function(f) CStr(f.Tag)))
        ' The spool file sits in the station's FR6DS1 folder and is named after printer DsPrinter.
        ' It is read before the folder is deleted.
        Dim text = File.ReadAllText(spool & "FR6DS1\DsPrinter.STK10.1.txt")
        Directory.Delete(spool, True)
        ' Each entry is a regular expression: " +" allows any padding between columns, and "\."
        ' matches the decimal point.
        For Each line In {"Harbour Stores", "Stock Report", "Rope +12 +30\.00", "Net +3 +120\.00", "Total Stock +15 +150\.00"}
            Assert.Matches(line, text)
        Next
    End Sub
End Class
