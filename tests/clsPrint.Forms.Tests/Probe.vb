Public Class Probe
    <Fact>
    Public Sub ProbeMono()
        Dim log As New List(Of String)
        log.Add("printers=" & Drawing.Printing.PrinterSettings.InstalledPrinters.Count)
        log.Add("dir=" & Microsoft.VisualBasic.ApplicationServices.ApplicationBase.ReferenceEquals(Nothing, Nothing))
        Try
            Dim doc As New Drawing.Printing.PrintDocument
            AddHandler doc.PrintPage, Sub(s, e) log.Add("page " & e.MarginBounds.ToString & " g=" & (e.Graphics IsNot Nothing))
            doc.PrintController = New Drawing.Printing.PreviewPrintController
            doc.Print()
            log.Add("preview ok")
        Catch ex As Exception
            log.Add("preview: " & ex.ToString)
        End Try
        Try
            Dim t As New Timer With {.Interval = 500}
            AddHandler t.Tick, Sub(s, e)
                                   For Each f As Form In Application.OpenForms
                                       log.Add("open " & f.GetType.Name & " " & f.Text)
                                   Next
                                   SendKeys.SendWait("abc{ENTER}")
                                   t.Stop()
                               End Sub
            t.Start()
            Dim r = Microsoft.VisualBasic.Interaction.InputBox("Enter Column No", "Merge Column", "0")
            log.Add("inputbox=" & r)
        Catch ex As Exception
            log.Add("inputbox: " & ex.ToString)
        End Try
        Try
            Dim wb As New WebBrowser
            log.Add("wb ax=" & (wb.ActiveXInstance Is Nothing))
        Catch ex As Exception
            log.Add("wb: " & ex.ToString)
        End Try
        File.WriteAllLines("/tmp/probe.txt", log)
    End Sub
End Class
