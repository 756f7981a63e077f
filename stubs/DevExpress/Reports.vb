' Stand-in for the DevExpress reporting library (XtraReport, ReportPrintTool and the report designer form):
' a report here is its DataSource's rows, exported as text and printed through PrintDocument.
Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Inherits System.ComponentModel.Component

        Public Property DataSource As Object
        Public ReadOnly Property PrintingSystem As New DevExpress.XtraPrinting.PrintingSystem
        Public ReadOnly Property ExportOptions As New DevExpress.XtraPrinting.ExportOptions
        Public ReadOnly Property DesignerOptions As New DesignerOptions
        ''' <summary>The layout file last loaded; the stand-in lays every report out as plain rows.</summary>
        Public Property LayoutFile As String
        Private dataMember As String = ""

        ''' <summary>Reads the layout, an XML file whose root may name the DataSource table to print (DataMember).</summary>
        Public Sub LoadLayout(fileName As String)
            Dim layout As New System.Xml.XmlDocument
            layout.Load(fileName)
            LayoutFile = fileName
            dataMember = layout.DocumentElement.GetAttribute("DataMember")
        End Sub

        ''' <summary>The rows the report prints: the DataMember table of the DataSource, or its first table.</summary>
        Friend ReadOnly Property Rows As DataTable
            Get
                Return ReportRows.Table(DataSource, dataMember)
            End Get
        End Property

        ''' <summary>Builds the document: the report's rows, handed to the printing system.</summary>
        Public Sub CreateDocument(buildPagesInBackground As Boolean)
            PrintingSystem.SetDocument(Rows)
        End Sub

        Public Sub ExportToCsv(path As String)
            ReportRows.WriteFile(Rows, path, ",")
        End Sub
        Public Sub ExportToXls(path As String)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
        Public Sub ExportToImage(path As String, format As System.Drawing.Imaging.ImageFormat)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
        Public Sub ExportToMht(path As String)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
        Public Sub ExportToPdf(path As String)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
        Public Sub ExportToRtf(path As String)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
        Public Sub ExportToText(path As String)
            ReportRows.WriteFile(Rows, path, vbTab)
        End Sub
    End Class

    Public Class DesignerOptions
        Public Property ShowDesignerHints As Boolean
        Public Property ShowExportWarnings As Boolean
        Public Property ShowPrintingWarnings As Boolean
    End Class

    ''' <summary>Prints a report's rows through a PrintDocument.</summary>
    Public Class ReportPrintTool
        Implements IDisposable

        Private ReadOnly report As XtraReport
        Private ReadOnly settings As New PrinterSettings

        Public Sub New(report As XtraReport)
            Me.report = report
        End Sub

        Public ReadOnly Property PrintingSystem As DevExpress.XtraPrinting.PrintingSystem
            Get
                Return report.PrintingSystem
            End Get
        End Property

        ''' <summary>The settings file holds the printer name on its first line.</summary>
        Public Sub LoadPrinterSettings(path As String)
            settings.PrinterName = File.ReadAllLines(path)(0)
        End Sub

        Public Sub SavePrinterSettings(path As String)
            File.WriteAllText(path, settings.PrinterName & vbCrLf)
        End Sub

        Public Sub Print()
            Using doc = ReportRows.Document(report.Rows, settings)
                If Not PrintingSystem.ShowPrintStatusDialog Then doc.PrintController = New StandardPrintController
                doc.PrintPages()
            End Using
        End Sub

        Public Sub PrintDialog()
            Using doc = ReportRows.Document(report.Rows, settings), dlg As New System.Windows.Forms.PrintDialog
                dlg.Document = doc
                If dlg.ShowDialog() = DialogResult.OK Then doc.PrintPages()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The rows of a report's DataSource (a DataSet's named or first table, a DataTable or a DataView) as text.</summary>
    Friend Module ReportRows
        Function Table(source As Object, Optional member As String = "") As DataTable
            If TypeOf source Is DataSet AndAlso DirectCast(source, DataSet).Tables.Contains(member) Then Return DirectCast(source, DataSet).Tables(member)
            If TypeOf source Is DataSet Then Return If(DirectCast(source, DataSet).Tables.Count > 0, DirectCast(source, DataSet).Tables(0), New DataTable)
            If TypeOf source Is DataView Then Return DirectCast(source, DataView).ToTable()
            Return If(TryCast(source, DataTable), New DataTable)
        End Function

        ''' <summary>A header line of column names, then one line per row.</summary>
        Function Lines(source As Object, separator As String) As List(Of String)
            Dim t = Table(source)
            Dim result As New List(Of String)
            result.Add(String.Join(separator, t.Columns.Cast(Of DataColumn).Select(Function(c) Field(c.ColumnName, separator))))
            For Each r As DataRow In t.Rows
                result.Add(String.Join(separator, r.ItemArray.Select(Function(v) Field(Convert.ToString(v), separator))))
            Next
            Return result
        End Function

        Private Function Field(value As String, separator As String) As String
            If separator = "," AndAlso (value.Contains(",") OrElse value.Contains("""") OrElse value.Contains(vbLf) OrElse value.Contains(vbCr)) Then
                Return """" & value.Replace("""", """""") & """"
            End If
            Return If(separator = vbTab, value.Replace(vbTab, " "), value)
        End Function

        Sub WriteFile(source As Object, path As String, separator As String)
            File.WriteAllLines(path, Lines(source, separator))
        End Sub

        ''' <summary>A PrintDocument that prints the tab-separated lines, as many to a page as fit.</summary>
        Function Document(source As Object, settings As PrinterSettings) As RowsDocument
            Dim pending = Lines(source, vbTab)
            Dim doc As New RowsDocument With {.PrinterSettings = settings}
            AddHandler doc.PrintPage,
                Sub(sender, e)
                    Using font As New Font(FontFamily.GenericMonospace, 9)
                        Dim y As Single = e.MarginBounds.Top
                        While pending.Count > 0 AndAlso y + font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                            e.Graphics.DrawString(pending(0), font, Brushes.Black, e.MarginBounds.Left, y)
                            pending.RemoveAt(0)
                            y += font.GetHeight(e.Graphics)
                        End While
                    End Using
                    e.HasMorePages = pending.Count > 0
                End Sub
            Return doc
        End Function
    End Module

    ''' <summary>
    ''' A PrintDocument that prints to the printer, or, with no printer installed (Mono's printing then
    ''' refuses to start), draws its pages on a page-sized bitmap as a print preview would.
    ''' </summary>
    Friend Class RowsDocument
        Inherits PrintDocument

        Sub PrintPages()
            If PrinterSettings.IsValid Then
                Print()
                Return
            End If
            Using page As New Bitmap(850, 1100), g = Graphics.FromImage(page)
                Dim e As PrintPageEventArgs
                Do
                    g.Clear(Color.White)
                    e = New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), DefaultPageSettings)
                    OnPrintPage(e)
                Loop While e.HasMorePages AndAlso Not e.Cancel
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraReports.UserDesigner

    ''' <summary>The report designer, opened as a plain form holding the report.</summary>
    Public Class XRDesignFormEx
        Inherits DevExpress.XtraEditors.XtraForm

        Public ReadOnly Property DesignBarManager As New DevExpress.XtraBars.BarManager
        Public ReadOnly Property DesignPanel As New XRDesignPanel
        Public Property Report As DevExpress.XtraReports.UI.XtraReport

        Public Sub OpenReport(report As DevExpress.XtraReports.UI.XtraReport)
            Me.Report = report
        End Sub
    End Class

    Public Class XRDesignPanel
        Public Property FileName As String
    End Class

End Namespace
