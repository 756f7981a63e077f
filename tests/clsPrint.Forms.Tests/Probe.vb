Public Class Probe
    <Fact>
    Public Sub ProbeMono()
        Dim log As New List(Of String)
        L(log, "printers=" & Drawing.Printing.PrinterSettings.InstalledPrinters.Count)
        L(log, "dir=" & Microsoft.VisualBasic.ApplicationServices.ApplicationBase.ReferenceEquals(Nothing, Nothing))
        Try
            Dim doc As New Drawing.Printing.PrintDocument
            AddHandler doc.PrintPage, Sub(s, e) L(log, "page " & e.MarginBounds.ToString & " g=" & (e.Graphics IsNot Nothing))
            doc.PrintController = New Drawing.Printing.PreviewPrintController
            doc.Print()
            L(log, "preview ok")
        Catch ex As Exception
            L(log, "preview: " & ex.ToString)
        End Try
        Try
            Dim t As New Timer With {.Interval = 500}
            AddHandler t.Tick, Sub(s, e)
                                   For Each f As Form In Application.OpenForms
                                       L(log, "open " & f.GetType.Name & " " & f.Text)
                                   Next
                                   SendKeys.SendWait("abc{ENTER}")
                                   t.Stop()
                               End Sub
            t.Start()
            Dim r = Microsoft.VisualBasic.Interaction.InputBox("Enter Column No", "Merge Column", "0")
            L(log, "inputbox=" & r)
        Catch ex As Exception
            L(log, "inputbox: " & ex.ToString)
        End Try
        Try
            Dim wb As New WebBrowser
            L(log, "wb ax=" & (wb.ActiveXInstance Is Nothing))
        Catch ex As Exception
            L(log, "wb: " & ex.ToString)
        End Try
    End Sub
    Sub L(log As List(Of String), s As String)
        File.AppendAllText("/tmp/probe.txt", s & vbLf)
    End Sub
End Class
