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
                             Optional layout As String = "POSInvoice.repx", Optional ids As String = "") As List(Of Form)
        Dim printer As New Printing ' made on the thread that shows its windows
        Return FormsShownBy(Sub() printer.ShowPreview(report & "~" & serial & "~" & layout & "~" & design & "~" & ids & "~", conString, "POS1", "dd/MM/yyyy", "HH:mm", "", "", 2, 3, 2, 2, "", "", "", 1, "1",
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

    Private Function IsPrinted() As Integer
        Return CInt(clsDataAccess.ExecuteDataSet(conString, "SELECT IsPrinted FROM SaleHeader WHERE SerialNumber = " & Bill).Tables(0).Rows(0)(0))
    End Function
End Class
