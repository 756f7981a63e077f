''' <summary>Report preview, print, e-mail export and designer through Printing.ShowPreview, on a two-line bill.</summary>
Public Class PreviewTests
    Private Const Bill As String = "9001.0001"
    Private ReadOnly conString As String = ConfigurationManager.AppSettings("ConnectionString")

    Public Sub New()
        Printing.ServerLocation = Path.GetDirectoryName(New Uri(Me.GetType().Assembly.CodeBase).LocalPath) & "/"
        clsDataAccess.ExecuteNonQuery(conString,
            "DELETE FROM SaleHeader WHERE SerialNumber = " & Bill & "; DELETE FROM SaleDetail WHERE SerialNumber = " & Bill & "; " &
            "DELETE FROM ProductMaster WHERE ProductID IN ('PV1', 'PV2'); " &
            "INSERT INTO SaleHeader (SerialNumber, VoucherID, VchNumber, LocationID, UserID, CustomerID, BillAmount, IsPrinted) VALUES (" & Bill & ", 1, 9001, 1, 1, '', 170, 0); " &
            "INSERT INTO SaleDetail (SerialNumber, SrlNo, ProductID, ProductChildID, Quantity, SaleRate, FinalSaleAmount, CancellationReasonID) VALUES " &
            "(" & Bill & ", 1, 'PV1', 'PV1-01', 2, 60, 120, 0), (" & Bill & ", 2, 'PV2', 'PV2-01', 1, 50, 50, 0); " &
            "INSERT INTO ProductMaster (ProductID, ProductName, PrintName) VALUES ('PV1', 'Masala Tea', 'Masala Tea'), ('PV2', 'Veg Sandwich', 'Veg Sandwich')")
    End Sub

    ''' <summary>Runs ShowPreview for the report while a timer closes every window it opens; returns those windows.</summary>
    Private Function Preview(report As Integer, Optional attachment As EmailAttachmentType = EmailAttachmentType.None, Optional fastPrint As Boolean = False,
                             Optional directPrint As Boolean = False, Optional design As String = "", Optional serial As String = Bill,
                             Optional layout As String = "POSInvoice.repx", Optional ids As String = "", Optional dateFrom As String = "", Optional dateTo As String = "") As List(Of Form)
        Dim printer As New Printing ' made on the thread that shows its windows
        Return FormsShownBy(Sub() printer.ShowPreview(report & "~" & serial & "~" & layout & "~" & design & "~" & ids & "~", conString, "POS1", "dd/MM/yyyy", "HH:mm", "", "", 2, 3, 2, 2, dateFrom, "", dateTo, 1, "1",
                                                      False, attachment, fastPrint, directPrint), 300)
    End Function

    Private Function Lines(table As DataTable) As String
        Return String.Join(vbLf, table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    <Fact>
    Public Sub PreviewWindowShowsTheBillLinesOfTheKotReceipt()
        Dim window = Preview(37).OfType(Of frmPrint).Single()
        Dim shown = String.Join(vbLf, window.Controls.OfType(Of DevExpress.XtraPrinting.Control.PrintControl).Single().Rows.Cast(Of DataGridViewRow).
                                Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
        Assert.Contains("Masala Tea", shown)
        Assert.Contains("Veg Sandwich", shown)
        Assert.False(window.Visible)
    End Sub

    <Fact>
    Public Sub CsvAttachmentHoldsTheLinesAndLeavesThePrintCount()
        Assert.Empty(Preview(10, EmailAttachmentType.CSV))
        Dim csv = File.ReadAllLines(Printing.AttachmentFilePath)
        Assert.Contains("Cont_ProductChildID", csv(0)) ' the layout's DataMember: ShowPreview's "Data With Container" table
        Assert.Contains(csv, Function(l) l.Contains("Masala Tea") AndAlso l.Contains("2.000") AndAlso l.Contains("120.000"))
        Assert.Contains(csv, Function(l) l.Contains("Veg Sandwich") AndAlso l.Contains("50.000"))
        Assert.Equal(0, IsPrinted())
    End Sub

    <Fact>
    Public Sub FastAndDirectPrintCountThePrints()
        Assert.Empty(Preview(10, fastPrint:=True))
        Assert.Equal(1, IsPrinted())
        Assert.Single(Preview(10, directPrint:=True)) ' the print dialog, closed without printing
        Assert.Equal(2, IsPrinted())
    End Sub

    <Fact>
    Public Sub DesignerOpensWithTheReportAndItsLayout()
        Dim designer = Preview(10, design:="Design").OfType(Of DevExpress.XtraReports.UserDesigner.XRDesignFormEx).Single()
        Assert.EndsWith("POSInvoice.repx", designer.DesignPanel.FileName)
        Assert.Contains("Veg Sandwich", Lines(CType(designer.Report.DataSource, DataSet).Tables(0)))
    End Sub

    ''' <summary>The CSV e-mail attachment of a report printed through the plain layout (its first result set).</summary>
    Private Function Csv(report As Integer, serial As String, Optional ids As String = "") As String()
        Assert.Empty(Preview(report, EmailAttachmentType.CSV, serial:=serial, layout:="Standard.repx", ids:=ids))
        Return File.ReadAllLines(Printing.AttachmentFilePath)
    End Function

    <Fact>
    Public Sub ReceiptVoucherAttachmentHoldsOneLinePerAccount()
        clsDataAccess.ExecuteNonQuery(conString,
            "DELETE FROM TransactionMaster WHERE SerialNumber = 9002.0001; DELETE FROM TransactionChild WHERE SerialNumber = 9002.0001; " &
            "DELETE FROM RefMaster WHERE SerialNumber = 9002.0001; DELETE FROM AccountMaster WHERE AccountID IN (9101, 9102); " &
            "INSERT INTO TransactionMaster (SerialNumber, VoucherID, VchNumber, UserID) VALUES (9002.0001, 25, 9002, 1); " &
            "INSERT INTO TransactionChild (SerialNumber, AccountID, CostCenterID, ToBy, DebitAmount, CreditAmount) VALUES " &
            "(9002.0001, 9101, 1, 1, 75, 0), (9002.0001, 9102, 1, 2, 0, 50), (9002.0001, 9102, 2, 2, 0, 25); " &
            "INSERT INTO RefMaster (SerialNumber, AccountID, RefName, ToBy, CreditAmount) VALUES (9002.0001, 9102, 'B/9001', 2, 75); " &
            "INSERT INTO AccountMaster (AccountID, AccountName) VALUES (9101, 'Cash'), (9102, 'Meera Traders')")
        Dim lines = Csv(25, "9002.0001")
        Assert.Equal(3, lines.Length) ' the column names, then the two accounts: cost centre splits add up
        Assert.Contains(lines, Function(l) l.Contains("Cash") AndAlso l.Contains("75.000"))
        Assert.Contains(lines, Function(l) l.Contains("Meera Traders") AndAlso l.Contains("0.000,75.000"))
    End Sub

    <Fact>
    Public Sub CustomerCardsComeFromTheListedIDs()
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM CustomerDetail WHERE CustomerID IN ('PVC1', 'PV''C2', 'PVC3'); " &
            "INSERT INTO CustomerDetail (CustomerID, CustomerName) VALUES ('PVC1', 'Anil Rao'), ('PV''C2', 'Sara Dsouza'), ('PVC3', 'Not Listed')")
        ' the list as ShowPreview quotes reservation IDs, one ID holding a quote
        Dim lines = Csv(28, "0", "'PVC1', 'PV'C2'")
        Assert.Equal(3, lines.Length)
        Assert.Contains(lines, Function(l) l.Contains("Anil Rao"))
        Assert.Contains(lines, Function(l) l.Contains("Sara Dsouza"))
    End Sub

    <Fact>
    Public Sub LedgersShowEachAccountsOpeningAndPostingsOfThePeriod()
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
        clsDataAccess.ExecuteNonQuery(conString, "DELETE FROM AccountMaster WHERE AccountID IN (9201, 9202); DELETE FROM AccountWithAdd WHERE AccountID = 9201; " &
            "DELETE FROM CustomerDetail WHERE CustomerID IN ('PVL1', 'PVL2'); DELETE FROM VoucherMaster WHERE VoucherID IN (9201, 9202); " &
            "DELETE FROM TransactionMaster WHERE SerialNumber BETWEEN 9201 AND 9208; DELETE FROM TransactionChild WHERE SerialNumber BETWEEN 9201 AND 9208; " &
            "DELETE FROM SaleHeader WHERE SerialNumber BETWEEN 9201 AND 9208; DELETE FROM SaleDetail WHERE SerialNumber BETWEEN 9201 AND 9208; " &
            "DELETE FROM SaleReturnHeader WHERE SerialNumber BETWEEN 9201 AND 9208; " & sql)
        ' April at location 1: the opening is what was posted before, May and location 2 are left out.
        Dim ledger = Function(report As Integer) CType(Preview(report, design:="Design", serial:="0", layout:="Standard.repx", ids:="9201, 9202", dateFrom:="04/01/2024",
                                                               dateTo:="04/30/2024").OfType(Of DevExpress.XtraReports.UserDesigner.XRDesignFormEx).Single().Report.DataSource, DataSet)
        Dim amount = Function(r As DataRow) CDec(r("DebitAmount") - r("CreditAmount")).ToString("0")
        Dim ds = ledger(80)
        Assert.Equal({"Ravi Stores: 100 40 250 -30 | Sunil Foods Masala Tea Sunil Foods", "Sunil Foods: 400 -40 -60 30 | Ravi Stores Ravi Stores"},
                     ds.Tables("Account").Rows.Cast(Of DataRow).Select(Function(a) a("AccountName") & ": " &
                        String.Join(" ", {"Opening", "JournalHeader", "SaleHeader", "SaleReturnHeader", "RectPmntHeader"}.SelectMany(Function(rel) a.GetChildRows(rel)).Select(amount)) & " | " &
                        String.Join(" ", {"JournalHeader", "SaleHeader", "RectPmntHeader"}.SelectMany(Function(rel) a.GetChildRows(rel)).SelectMany(Function(h) h.GetChildRows(h.Table.ChildRelations(0))).
                            Select(Function(d) d(If(d.Table.Columns.Contains("ProductName"), "ProductName", "AccountName"))))))
        Assert.Equal("ravi@mail.in; ravi@home.in", Printing.EmailID) ' the first account's customer addresses
        ds = ledger(22)
        Assert.Equal({"Ravi Stores: 100 | 40 -30 250", "Sunil Foods: 400 | -40 30 -60"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(a) a("AccountName") & ": " &
                     String.Join(" ", a.GetChildRows("OS Summary").Select(amount)) & " | " & String.Join(" ", a.GetChildRows("MasterDetail").Select(amount))))
    End Sub

    Private Function IsPrinted() As Integer
        Return CInt(clsDataAccess.ExecuteDataSet(conString, "SELECT IsPrinted FROM SaleHeader WHERE SerialNumber = " & Bill).Tables(0).Rows(0)(0))
    End Function
End Class
