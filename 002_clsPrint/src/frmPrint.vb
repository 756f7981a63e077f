''' <summary>
''' The report preview window: the print control shows the report bound by ShowPrintPreview and
''' the bar manager carries its preview tool bar.
''' </summary>
Public Class frmPrint
    Inherits System.Windows.Forms.Form

    Friend WithEvents PrintControl1 As DevExpress.XtraPrinting.Control.PrintControl
    Friend WithEvents PrintBarManager1 As DevExpress.XtraPrinting.Preview.PrintBarManager

    Public Sub New()
        Me.PrintControl1 = New DevExpress.XtraPrinting.Control.PrintControl()
        Me.PrintControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrintControl1.Name = "PrintControl1"
        Me.PrintBarManager1 = New DevExpress.XtraPrinting.Preview.PrintBarManager()
        Me.PrintBarManager1.Form = Me
        Me.PrintBarManager1.PrintControl = Me.PrintControl1
        Me.Controls.Add(Me.PrintControl1)
        Me.Name = "frmPrint"
        Me.Text = "Print Preview"
    End Sub
End Class
