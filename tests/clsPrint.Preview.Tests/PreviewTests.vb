''' <summary>Report preview, print, e-mail export and designer through Printing.ShowPreview, on a two-line bill.</summary>
Public Class PreviewTests
    ''' <summary>
    ''' Kept as text because it is concatenated into both the SQL and ShowPreview's request string.
    ''' </summary>
    Private Const Bill As String = "9001.0001"
    ''' <summary>
    ''' Read from the test assembly's AppSettings and passed to every clsDataAccess call and
    ''' preview.
    ''' </summary>
    Private ReadOnly conString As String = ConfigurationManager.AppSettings("ConnectionString")

    ''' <summary>
    ''' The bill holds 2 × 60 = 120 plus 1 × 50, giving BillAmount 170. IsPrinted starts at 0 so the
    ''' print-count asserts can count up from there.
    ''' </summary>
    Public Sub New()
        ' CodeBase is a URI, so it goes through Uri.LocalPath before its directory is taken; the
        ' trailing "/" is added by hand.
        Printing.ServerLocation = Path.GetDirectoryName(New Uri(Me.GetType().Assembly.CodeBase).LocalPath) & "/"
        clsDataAccess.ExecuteNonQuery(conString,
            "DELETE FROM SaleHeader WHERE SerialNumber = " & Bill & "; DELETE FROM SaleDetail WHERE SerialNumber = " & Bill & "; " &
            "DELETE FROM ProductMaster WHERE ProductID IN ('PV1', 'PV2'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherID, VchNumber, LocationID, UserID, CustomerID, BillAmount, IsPrinted) VALUES (" & Bill & ", 1, 9001, 1, 1, '', 170, 0); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, ProductID, ProductChildID, Quantity, SaleRate, FinalSaleAmount, CancellationReasonID) VALUES " &
            "(" & Bill & ", 1, 'PV1', 'PV1-01', 2, 60, 120, 0), (" & Bill & ", 2, 'PV2', 'PV2-01', 1, 50, 50, 0); " &
            "INSERT INTO ProductMaster (ProductID, ProductName, PrintName) VALUES ('PV1', 'Masala Tea', 'Masala Tea'), ('PV2', 'Veg Sandwich', 'Veg Sandwich')")
    End Sub

    ''' <summary>
    ''' Held in a field so a test can inspect what the last preview left, such as XRPreview's data
    ''' source in the reservation test.
    ''' </summary>
    Private printer As Printing

    ''' <summary>Runs ShowPreview for the report while a timer closes every window it opens; returns those windows.</summary>
    Private Function Preview(report As Integer, Optional attachment As EmailAttachmentType = EmailAttachmentType.None, Optional fastPrint As Boolean = False,
                             Optional directPrint As Boolean = False, Optional design As String = "", Optional serial As String = Bill,
                             Optional layout As String = "POSInvoice.repx", Optional ids As String = "", Optional dateFrom As String = "", Optional dateTo As String = "",
                             Optional locations As String = "1", Optional printInvoice As Boolean = False) As List(Of Form)
        printer = New Printing ' made on the thread that shows its windows
        ' The request is report~serial~layout~design~ids~. The arguments after the two formats are
        ' fixed for all tests; only the attachment type, the print flags, dates, locations and
        ' bPrintInvoice vary, and strFile repeats the layout.
        Return FormsShownBy(Sub() printer.ShowPreview(report & "~" & serial & "~" & layout & "~" & design & "~" & ids & "~", conString, "POS1", "dd/MM/yyyy", "HH:mm", "", "", 2, 3, 2, 2, dateFrom, "", dateTo, 1, locations,
                                                      False, attachment, fastPrint, directPrint, bPrintInvoice:=printInvoice, strFile:=layout), 300)
    End Function

    ''' <summary>The data set the designer opens with for a report of the listed IDs (no serial number), in June 2026 unless told.</summary>
    Private Function Designed(report As Integer, ids As String, Optional dateFrom As String = "06/01/2026", Optional dateTo As String = "06/30/2026", Optional locations As String = "1") As DataSet
        ' Serial 0 with design mode opens the designer. Single fails unless exactly one
        ' XRDesignFormEx appeared, and CType fails if its report's source isn't a DataSet.
        Return CType(Preview(report, design:="Design", serial:="0", layout:="Standard.repx", ids:=ids, dateFrom:=dateFrom, dateTo:=dateTo, locations:=locations).
                     OfType(Of DevExpress.XtraReports.UserDesigner.XRDesignFormEx).Single().Report.DataSource, DataSet)
    End Function

    ''' <summary>Each row of the table as its name column, then for each relation named its child rows' chosen columns (amounts as whole numbers).</summary>
    Private Function Tree(table As DataTable, name As String, relations As String(), ParamArray columns As String()) As String()
        ' Columns are joined with spaces, children with ", " and relations with " | ". Decimals
        ' use "0", so 180.000 becomes 180; other values use default text, so DBNull becomes empty.
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name)) & ": " & String.Join(" | ", relations.Select(Function(rel) String.Join(", ", r.GetChildRows(rel).Select(
            Function(c) String.Join(" ", columns.Select(Function(col) If(TypeOf c(col) Is Decimal, CDec(c(col)).ToString("0"), c(col))))))))).ToArray()
    End Function

    Private Function Lines(table As DataTable) As String
        ' Rows are space-joined and separated by line feeds, so Contains can find a name anywhere
        ' in the table.
        Return String.Join(vbLf, table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    <Fact>
    Public Sub PreviewWindowShowsTheBillLinesOfTheKotReceipt()
        ' Report 37 with the default POSInvoice.repx layout must open exactly one frmPrint.
        Dim window = Preview(37).OfType(Of frmPrint).Single()
        ' Flattens the control's rows cell by cell into text lines, so each bill line can be found
        ' by product name.
        Dim shown = String.Join(vbLf, window.Controls.OfType(Of DevExpress.XtraPrinting.Control.PrintControl).Single().Rows.Cast(Of DataGridViewRow).
                                Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
        Assert.Contains("Masala Tea", shown)
        Assert.Contains("Veg Sandwich", shown)
        Assert.False(window.Visible)
    End Sub

    <Fact>
    Public Sub CsvAttachmentHoldsTheLinesAndLeavesThePrintCount()
        ' A CSV attachment opens no window; the file goes to the shared AttachmentFilePath
        ' instead.
        Assert.Empty(Preview(10, EmailAttachmentType.CSV))
        Dim csv = File.ReadAllLines(Printing.AttachmentFilePath)
        Assert.Contains("Cont_ProductChildID", csv(0)) ' the layout's DataMember: ShowPreview's "Data With Container" table
        ' Quantities and amounts appear in the export with three decimals (2.000, 120.000).
        Assert.Contains(csv, Function(l) l.Contains("Masala Tea") AndAlso l.Contains("2.000") AndAlso l.Contains("120.000"))
        Assert.Contains(csv, Function(l) l.Contains("Veg Sandwich") AndAlso l.Contains("50.000"))
        ' Exporting leaves IsPrinted at 0, whereas the fast and direct prints below raise it.
        Assert.Equal(0, IsPrinted())
    End Sub

    <Fact>
    Public Sub FastAndDirectPrintCountThePrints()
        ' IsPrinted rises by one per print: 0 → 1 after the fast print, then 1 → 2 after the
        ' direct print.
        Assert.Empty(Preview(10, fastPrint:=True))
        Assert.Equal(1, IsPrinted())
        Assert.Single(Preview(10, directPrint:=True)) ' the print dialog, closed without printing
        Assert.Equal(2, IsPrinted())
    End Sub

    <Fact>
    Public Sub DesignerOpensWithTheReportAndItsLayout()
        ' The designer's file name ends with the layout passed, and the first table of its data
        ' set holds the bill lines.
        Dim designer = Preview(10, design:="Design").OfType(Of DevExpress.XtraReports.UserDesigner.XRDesignFormEx).Single()
        Assert.EndsWith("POSInvoice.repx", designer.DesignPanel.FileName)
        Assert.Contains("Veg Sandwich", Lines(CType(designer.Report.DataSource, DataSet).Tables(0)))
    End Sub

    ''' <summary>The CSV e-mail attachment of a report printed through the plain layout (its first result set).</summary>
    Private Function Csv(report As Integer, serial As String, Optional ids As String = "") As String()
        ' Uses the plain Standard.repx layout, asserts that no window opened, then reads the file
        ' named by AttachmentFilePath.
        Assert.Empty(Preview(report, EmailAttachmentType.CSV, serial:=serial, layout:="Standard.repx", ids:=ids))
        Return File.ReadAllLines(Printing.AttachmentFilePath)
    End Function

    <Fact>
    Public Sub ReceiptVoucherAttachmentHoldsOneLinePerAccount()
        ' Voucher 9002.0001 balances: account 9101 is debited 75, and account 9102 is credited 50
        ' and 25 in cost centres 1 and 2.
        clsDataAccess.ExecuteNonQuery(conString,
            "DELETE FROM TransactionMaster WHERE SerialNumber = 9002.0001; DELETE FROM TransactionChild WHERE SerialNumber = 9002.0001; " &
            "DELETE FROM RefMaster WHERE SerialNumber = 9002.0001; DELETE FROM AccountMaster WHERE AccountID IN (9101, 9102); " &
            "INSERT INTO TransactionMaster (SerialNumber, VoucherID, VchNumber, UserID) VALUES (9002.0001, 25, 9002, 1); " &
            "INSERT INTO TransactionChild (SerialNumber, AccountID, CostCenterID, ToBy, DebitAmount, CreditAmount) VALUES " &
            "(9002.0001, 9101, 1, 1, 75, 0), (9002.0001, 9102, 1, 2, 0, 50), (9002.0001, 9102, 2, 2, 0, 25); " &
            "INSERT INTO RefMaster (SerialNumber, AccountID, RefName, ToBy, CreditAmount) VALUES (9002.0001, 9102, 'B/9001', 2, 75); " &
            "INSERT INTO AccountMaster (AccountID, AccountName) VALUES (9101, 'Cash'), (9102, 'Meera Traders')")
        Dim lines = Csv(25, "9002.0001")
        ' 9102's two credit lines (50 + 25) merge into a single 0.000,75.000 row, so the file
        ' holds just three lines.
        Assert.Equal(3, lines.Length) ' the column names, then the two accounts: cost centre splits add up
        Assert.Contains(lines, Function(l) l.Contains("Cash") AndAlso l.Contains("75.000"))
        Assert.Contains(lines, Function(l) l.Contains("Meera Traders") AndAlso l.Contains("0.000,75.000"))
    End Sub

    <Fact>
    Public Sub CustomerCardsComeFromTheListedIDs()
        ' In SQL, 'PV''C2' stores the ID PV'C2; PVC3 is inserted but not listed.
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM CustomerDetail WHERE CustomerID IN ('PVC1', 'PV''C2', 'PVC3'); " &
            "INSERT INTO CustomerDetail (CustomerID, CustomerName) VALUES ('PVC1', 'Anil Rao'), ('PV''C2', 'Sara Dsouza'), ('PVC3', 'Not Listed')")
        ' the list as ShowPreview quotes reservation IDs, one ID holding a quote
        Dim lines = Csv(28, "0", "'PVC1', 'PV'C2'")
        ' A header plus the two listed IDs: PVC3 is left out, and PV'C2 matches even though its
        ' quote is unescaped in the list.
        Assert.Equal(3, lines.Length)
        Assert.Contains(lines, Function(l) l.Contains("Anil Rao"))
        Assert.Contains(lines, Function(l) l.Contains("Sara Dsouza"))
    End Sub

    <Fact>
    Public Sub LedgersShowEachAccountsOpeningAndPostingsOfThePeriod()
        ' Entries before April form the opening: journal 9201.0001 and sale 9206.0001. Voucher
        ' 9207.0001 is at location 2 and sale 9208.0001 falls in May.
        Dim sql = "INSERT INTO AccountMaster (AccountID, AccountName) VALUES (9201, 'Ravi Stores'), (9202, 'Sunil Foods'); " &
            "INSERT INTO AccountWithAdd (AccountID, AccountName, Email) VALUES (9201, 'Ravi Stores', 'accounts@ravi.in'); " &
            "INSERT INTO CustomerDetail (CustomerID, CustomerName, AccountID, EMail, EMailA) VALUES ('PVL1', 'Ravi', 9201, 'ravi@mail.in', 'ravi@home.in'), ('PVL2', 'Sunil', 9202, '', ''); " &
            "INSERT INTO VoucherMaster (VoucherID, VoucherName, VoucherTypeID) VALUES (9201, 'Journal', 4), (9202, 'Receipt', 5); " &
            "INSERT INTO TransactionMaster (SerialNumber, VoucherID, VoucherDate, VchNumber, LocationID) VALUES (9201.0001, 9201, '2024-03-15', 1, 1), " &
            "(9202.0001, 9201, '2024-04-05', 2, 1), (9203.0001, 9202, '2024-04-10', 3, 1), (9207.0001, 9201, '2024-04-11', 4, 2); " &
            "INSERT INTO TransactionChild (SerialNumber, AccountID, CostCenterID, ToBy, DebitAmount, CreditAmount) VALUES (9201.0001, 9201, 1, 1, 100, 0), (9201.0001, 9202, 1, 2, 0, 100), " &
            "(9202.0001, 9201, 1, 1, 40, 0), (9202.0001, 9202, 1, 2, 0, 40), (9203.0001, 9202, 1, 1, 30, 0), (9203.0001, 9201, 1, 2, 0, 30), (9207.0001, 9201, 1, 1, 7, 0); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherDate, VchNumber, LocationID, CustomerID, BillAmount) VALUES (9204.0001, '2024-04-12', 4, 1, 'PVL1', 250), " &
            "(9206.0001, '2024-03-20', 6, 1, 'PVL2', 500), (9208.0001, '2024-05-02', 8, 1, 'PVL1', 900); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, ProductID, Quantity, FinalSaleAmount) VALUES (9204.0001, 1, 'PV1', 5, 250); " &
            "INSERT INTO SaleReturnHeader (SerialNumber, VoucherDate, VchNumber, LocationID, CustomerID, BillAmount) VALUES (9205.0001, '2024-04-20', 5, 1, 'PVL2', 60)"
        ' Deletes cover the whole 9201–9208 serial range before the inserts run in the same batch.
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM AccountMaster WHERE AccountID IN (9201, 9202); DELETE FROM AccountWithAdd WHERE AccountID = 9201; " &
            "DELETE FROM CustomerDetail WHERE CustomerID IN ('PVL1', 'PVL2'); DELETE FROM VoucherMaster WHERE VoucherID IN (9201, 9202); " &
            "DELETE FROM TransactionMaster WHERE SerialNumber BETWEEN 9201 AND 9208; DELETE FROM TransactionChild WHERE SerialNumber BETWEEN 9201 AND 9208; " &
            "DELETE FROM SaleHeader WHERE SerialNumber BETWEEN 9201 AND 9208; DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 9201 AND 9208; " &
            "DELETE FROM SaleReturnHeader WHERE SerialNumber BETWEEN 9201 AND 9208; " & sql)
        ' April at location 1: the opening is what was posted before, May and location 2 are left out.
        Dim ledger = Function(report As Integer) Designed(report, "9201, 9202", "04/01/2024", "04/30/2024")
        ' Net of a row as a whole number; for example, a credit of 30 gives -30.
        Dim amount = Function(r As DataRow) CDec(r("DebitAmount") - r("CreditAmount")).ToString("0")
        ' Report 80 for account 9201 gives opening 100, then the April journal 40, sale 250 and
        ' receipt -30. For 9202, the opening is 500 − 100 = 400, then journal -40, return -60 and
        ' receipt 30. The second part follows each header's first child relation, showing
        ' ProductName where the detail has one and AccountName otherwise.
        Dim ds = ledger(80)
        Assert.Equal({"Ravi Stores: 100 40 250 -30 | Sunil Foods Masala Tea Sunil Foods", "Sunil Foods: 400 -40 -60 30 | Ravi Stores Ravi Stores"},
                     ds.Tables("Account").Rows.Cast(Of DataRow).Select(Function(a) a("AccountName") & ": " &
                        String.Join(" ", {"Opening", "JournalHeader", "SaleHeader", "SaleReturnHeader", "RectPmntHeader"}.SelectMany(Function(rel) a.GetChildRows(rel)).Select(amount)) & " | " &
                        String.Join(" ", {"JournalHeader", "SaleHeader", "RectPmntHeader"}.SelectMany(Function(rel) a.GetChildRows(rel)).SelectMany(Function(h) h.GetChildRows(h.Table.ChildRelations(0))).
                            Select(Function(d) d(If(d.Table.Columns.Contains("ProductName"), "ProductName", "AccountName"))))))
        ' EmailID holds the two e-mail columns of account 9201's customer joined with "; ", not
        ' the AccountWithAdd address.
        Assert.Equal("ravi@mail.in; ravi@home.in", Printing.EmailID) ' the first account's customer addresses
        ' Report 22 keeps the opening alone under "OS Summary". The April postings go under
        ' "MasterDetail" in the order journal, receipt, then sale or return.
        ds = ledger(22)
        Assert.Equal({"Ravi Stores: 100 | 40 -30 250", "Sunil Foods: 400 | -40 30 -60"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(a) a("AccountName") & ": " &
                     String.Join(" ", a.GetChildRows("OS Summary").Select(amount)) & " | " & String.Join(" ", a.GetChildRows("MasterDetail").Select(amount))))
    End Sub

    <Fact>
    Public Sub EmailedReportsGiveEachLocationsRowsUnderItsLinkLoc()
        ' For report 64, location 95 gives Masala Tea 2 + 1 = 3 and 120 + 60 = 180. The SaleType 5
        ' sandwich line counts quantity 0 but amount 50. Location 97 and the May bill 9405.0095
        ' are excluded.
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM LocationMaster WHERE LocationID IN (95, 96, 97); DELETE FROM SaleHeader WHERE SerialNumber BETWEEN 9401 AND 9406; " &
            "DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 9401 AND 9406; INSERT INTO LocationMaster (LocationID, LocationName) VALUES (95, 'Church Street'), (96, 'MG Road'), (97, 'Airport'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherDate, VchNumber, LocationID, BillAmount) VALUES (9401.0095, '2026-06-05', 1, 95, 170), (9402.0095, '2026-06-06', 2, 95, 60), " &
            "(9403.0096, '2026-06-07', 3, 96, 150), (9404.0097, '2026-06-07', 4, 97, 60), (9405.0095, '2026-05-31', 5, 95, 60); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, SaleType, ProductID, Quantity, FinalSaleAmount) VALUES (9401.0095, 1, 1, 'PV1', 2, 120), (9401.0095, 2, 5, 'PV2', 1, 50), " &
            "(9402.0095, 1, 1, 'PV1', 1, 60), (9403.0096, 1, 1, 'PV2', 3, 150), (9404.0097, 1, 1, 'PV1', 1, 60), (9405.0095, 1, 1, 'PV1', 1, 60)")
        ' June at locations 95 and 96: the sale report (its text twin's rows: sale type 5 sells no quantity), and the day end by product
        Assert.Equal({"Church Street: Masala Tea 3 180, Veg Sandwich 0 50", "MG Road: Veg Sandwich 3 150"},
                     Tree(Designed(64, "", locations:="95~96~").Tables(0), "LocationName", {"EmailReport1"}, "ProductName", "Quantity", "SaleAmt"))
        ' Report 68 adds a bill count per product: Masala Tea appears on 9401 and 9402, so Bills
        ' is 2.
        Assert.Equal({"Church Street: Masala Tea 2 3 180, Veg Sandwich 1 1 50", "MG Road: Veg Sandwich 1 3 150"},
                     Tree(Designed(68, "", locations:="95~96~").Tables(0), "LocationName", {"EmailReport1"}, "ProductName", "Bills", "Quantity", "Amount"))
    End Sub

    <Fact>
    Public Sub ReservationLabelsPrintTheirInvoiceAndDueServiceKeepsReservedOrderLinesApart()
        ' R9 also has a bill but isn't listed. For report 78, the NULL-child order line is
        ' unreserved (Veg Sandwich 2) and the PV1-07 line is reserved. Order 9505 is billed, so
        ' its line is not pending, and the latest bill 9504 supplies Last_Done_Services.
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM RoomReservationDetail WHERE ReservationID IN ('R7', 'R8', 'R9'); DELETE FROM RoomMaster WHERE RoomID IN (71, 81); " &
            "DELETE FROM SaleHeader WHERE SerialNumber BETWEEN 9501 AND 9506; DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 9501 AND 9506; " &
            "DELETE FROM SaleOrderHeader WHERE SerialNumber BETWEEN 9501 AND 9506; DELETE FROM SaleOrderDetail WHERE SerialNumber BETWEEN 9501 AND 9506; " &
            "DELETE FROM CustomerDetail WHERE CustomerID = 'PVS1'; INSERT INTO CustomerDetail (CustomerID, CustomerName) VALUES ('PVS1', 'Neha'); " &
            "INSERT INTO RoomReservationDetail (ReservationID, RoomID) VALUES ('R7', 71), ('R8', 81), ('R9', 71); INSERT INTO RoomMaster (RoomID, PrintName) VALUES (71, 'Room 71'), (81, 'Room 81'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherDate, VchNumber, ReservationID, CustomerID, BillReference) VALUES (9501.0001, '2026-06-01', 1, 'R7', '', ''), " &
            "(9502.0001, '2026-06-02', 2, 'R8', '', ''), (9503.0001, '2026-06-02', 3, 'R9', '', ''), (9504.0001, '2026-06-03', 4, '', 'PVS1', '9505.0001'), (9506.0001, '2026-06-01', 6, '', 'PVS1', ''); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, ProductID, Quantity, FinalSaleAmount) VALUES (9501.0001, 1, 'PV1', 2, 120), (9502.0001, 1, 'PV2', 1, 50), (9503.0001, 1, 'PV1', 1, 60), " &
            "(9504.0001, 1, 'PV1', 1, 60), (9506.0001, 1, 'PV2', 1, 50); " &
            "INSERT INTO SaleOrderHeader (SerialNumber, VoucherDate, VchNumber, CustomerID) VALUES (9501.0001, '2026-06-01', 1, 'PVS1'), (9505.0001, '2026-06-02', 5, 'PVS1'); " &
            "INSERT INTO SaleOrderDetail (SerialNumber, SrlNo, ProductID, ProductChildID, Quantity) VALUES (9501.0001, 1, 'PV1', 'PV1-07', 1), (9501.0001, 2, 'PV2', NULL, 2), (9505.0001, 1, 'PV1', '', 1)")
        ' The label print of R7 and R8 prints their invoice next: each reservation's bills, each bill's lines.
        Assert.Empty(Preview(75, EmailAttachmentType.CSV, serial:="0", layout:="Standard.repx", ids:="R7, R8", printInvoice:=True))
        ' After the invoice print, the printer field's XRPreview source is a DataSet. Table 0 maps
        ' reservations to bills, and table 1 maps bill serials (GroupOn) to their lines.
        Dim invoice = CType(printer.XRPreview.DataSource, DataSet)
        Assert.Equal({"R7: 1", "R8: 2"}, Tree(invoice.Tables(0), "ReservationID", {"ResHeaderDetail"}, "VchNumber"))
        Assert.Equal({"9501.0001: Masala Tea 2 120", "9502.0001: Veg Sandwich 1 50"}, Tree(invoice.Tables(1), "GroupOn", {"ResSubDetail"}, "ProductName", "Quantity", "FinalSaleAmount"))
        ' Order 9505 is billed by 9504, the customer's latest bill.
        Assert.Equal({"PVS1: Veg Sandwich 2 | Masala Tea 1 | Masala Tea 1"},
                     Tree(Designed(78, "PVS1").Tables(0), "CustomerID", {"Pending_Order_UnReserved", "Pending_Order_Reserved", "Last_Done_Services"}, "ProductName", "Quantity"))
    End Sub

    <Fact>
    Public Sub PaySlipsShowEachEmployeesDaysEarningsAndDeductions()
        ' E3 is not listed, and E1's attendance day and pay row from the prior month don't count.
        ' PayTypeID 461 rows appear under Earning, 462 and 463 under Deduction, and the 464 row
        ' appears nowhere.
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM EmployeeMaster WHERE EmpID IN ('E1', 'E2', 'E3'); DELETE FROM EmployeeAttendance WHERE EmpID IN ('E1', 'E2', 'E3'); " &
            "DELETE FROM EmployeePay WHERE EmpID IN ('E1', 'E2', 'E3'); INSERT INTO EmployeeMaster (EmpID, EmpName) VALUES ('E1', 'Asha'), ('E2', 'Bala'), ('E3', 'Not Listed'); " &
            "INSERT INTO EmployeeAttendance (EmpID, AttendanceDate) VALUES ('E1', '2026-06-01'), ('E1', '2026-06-02'), ('E1', '2026-05-30'), ('E2', '2026-06-01'), ('E3', '2026-06-01'); " &
            "INSERT INTO EmployeePay (EmpID, PayDate, PayTypeID, PayName, Amount) VALUES ('E1', '2026-06-30', 461, 'Basic', 10000), ('E1', '2026-06-30', 461, 'HRA', 2000), " &
            "('E1', '2026-06-30', 463, 'PF', 1200), ('E1', '2026-06-30', 462, 'Advance', 500), ('E1', '2026-06-30', 464, 'Employer PF', 1200), ('E1', '2026-05-31', 461, 'Basic', 9000), " &
            "('E2', '2026-06-30', 461, 'Basic', 8000), ('E3', '2026-06-30', 461, 'Basic', 7000)")
        ' June: days attended, earnings, then deductions (statutory ones too, not the employer's share)
        Dim employees = Designed(56, "E1, E2").Tables("Employee")
        ' E2 has no deductions, so nothing follows " | "; E1's deductions come as Advance, then
        ' PF.
        Assert.Equal({"Asha: Basic 10000, HRA 2000 | Advance 500, PF 1200", "Bala: Basic 8000 | "}, Tree(employees, "EmpName", {"Earning", "Deduction"}, "PayName", "Amount"))
        ' E1 has two June attendance days and E2 has one.
        Assert.Equal({2, 1}, employees.Rows.Cast(Of DataRow).Select(Function(e) e.GetChildRows("Attendance").Length))
    End Sub

    Private Function IsPrinted() As Integer
        ' Rows(0) throws if bill 9001.0001 is missing; CInt converts the stored flag into the
        ' count the asserts compare.
        Return CInt(clsDataAccess.ExecuteDataSet(conString, "SELECT IsPrinted FROM SaleHeader WHERE SerialNumber = " & Bill).Tables(0).Rows(0)(0))
    End Function
End Class
