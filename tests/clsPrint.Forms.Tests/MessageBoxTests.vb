''' <summary>The message dialog: DisplayMessage and CheckConnection showing frmMessageBox.</summary>
Public Class MessageBoxTests
    <Fact>
    Public Sub DisplayMessageShowsTheLaidOutDialogAndReturnsTheButtonPressed()
        Dim seen As New List(Of String)
        Dim page As Bitmap = Nothing
        ' Shown ends by setting the form's Text, so a non-empty Text means it is laid out.
        WhenShown(Function(f) TypeOf f Is frmMessageBox AndAlso f.Text <> "",
                  Sub(f)
                      Dim pic = CType(f.Controls("picDisplay"), PictureBox)
                      seen.Add(f.Controls("lblMessage").Text)
                      seen.Add((pic.Image IsNot Nothing AndAlso f.Icon IsNot Nothing).ToString)
                      For Each b In f.Controls.OfType(Of Button).Where(Function(x) x.Visible).OrderBy(Function(x) x.Left)
                          seen.Add(b.Text & If(f.ClientRectangle.Contains(b.Bounds) AndAlso Not b.Bounds.IntersectsWith(pic.Bounds), " inside", " outside") & If(f.ActiveControl Is b, " focused", ""))
                      Next
                      page = New Bitmap(f.ClientSize.Width, f.ClientSize.Height)
                      f.DrawToBitmap(page, f.ClientRectangle)
                      CType(f.Controls("cmdButton1"), Button).PerformClick()
                  End Sub)
        ' Called as the data access code calls it when the server stays busy, its texts from the library's resources.
        Dim texts As New Resources.ResourceManager("clsPrint.clsPrint", GetType(Printing).Assembly)
        Dim result = DisplayMessage(texts.GetString("Information"), " ", texts.GetString("ServerBusy"), MessageBoxType.fusRetryCancel, "", True, 0, MessageFocusButton.fus2stButton)
        Assert.Equal(fusMessageBoxResult.fusRetry, result)
        Assert.Equal({texts.GetString("ServerBusy"), "True", "&Retry inside", "&Cancel inside focused"}, seen)
        ' The 1-pixel gray outline runs along every edge of the borderless form.
        Dim gray = Color.FromArgb(166, 166, 166).ToArgb()
        Assert.Equal({gray, gray, gray, gray}, {page.GetPixel(0, 100).ToArgb(), page.GetPixel(page.Width - 1, 100).ToArgb(),
                                                page.GetPixel(200, 0).ToArgb(), page.GetPixel(200, page.Height - 1).ToArgb()})
    End Sub
End Class
