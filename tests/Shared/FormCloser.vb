' Shared by the test projects whose jobs may show a form (linked into each of them).
Public Module FormCloser
    ''' <summary>Runs a job while a timer closes each form it shows, and gives those forms. A message box
    ''' closes only through its buttons, so once laid out (its Text is set at the end of Shown) its first
    ''' visible button is clicked; any other form is closed.</summary>
    Public Function FormsShownBy(job As Action, Optional interval As Integer = 200) As List(Of Form)
        Dim shown As New List(Of Form)
        Using t As New Timer With {.Interval = interval}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                       If TypeOf f Is frmMessageBox Then
                                           If f.Text = "" Then Continue For
                                           shown.Add(f)
                                           f.Controls.OfType(Of Button).First(Function(b) b.Visible).PerformClick()
                                       Else
                                           shown.Add(f)
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            job()
        End Using
        Return shown
    End Function
End Module
