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

    <Fact>
    Public Sub PrintErrorAndDisconnectionDialogsReturnTheButtonPressed()
        ' The second button: 1 Min in the print error dialog, Exit in the disconnection dialog.
        Dim results As New List(Of Integer)
        For Each mode In {MessageType.PrintingError, MessageType.ServerDisconnect}
            GLOBAL_iMsgBoxResult = -1
            Dim retry As Timer = Nothing
            Dim waiting = WhenShown(Function(f) TypeOf f Is frmMessageBox AndAlso f.Text <> "",
                                    Sub(f)
                                        CType(f.Controls("cmdButton2"), Button).PerformClick()
                                        ' Should the dialog stay open, its first button closes it, so the test fails rather than waits.
                                        retry = WhenShown(Function(g) g Is f AndAlso g.Visible, Sub(g) CType(g.Controls("cmdButton1"), Button).PerformClick())
                                    End Sub)
            Call New frmMessageBox With {.OpenType = mode, .Tag = "GrillPrinter~3"}.ShowDialog()
            waiting.Dispose()
            retry?.Dispose()
            results.Add(GLOBAL_iMsgBoxResult)
        Next
        Assert.Equal({1, fusMessageBoxResult.fusExit}, results)
    End Sub

    <Fact>
    Public Sub CheckConnectionShowsTheRetryDialogUntilTheServerIsBack()
        ' A SQL Server stand-in of its own, on a free port, so stopping it disturbs nothing else.
        Dim bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/SqlServer/bin/Debug/net48"))
        Dim copy = Path.Combine(Path.GetTempPath(), "sqlserver" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(copy)
        For Each f In Directory.GetFiles(bin)
            File.Copy(f, Path.Combine(copy, Path.GetFileName(f)))
        Next
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim config = Path.Combine(copy, "SqlServer.exe.config")
        File.WriteAllText(config, Regex.Replace(File.ReadAllText(config), "key=""Port"" value=""\d+""", "key=""Port"" value=""" & port & """"))
        Dim con As New SqlClient.SqlConnectionStringBuilder(TestDb.ConnectionString) With {.DataSource = "127.0.0.1," & port, .ConnectTimeout = 2}
        Dim server As Process = Nothing
        Dim shown As New List(Of frmMessageBox)
        Dim texts As New List(Of String)
        Dim waiting As Timer = Nothing
        ' Retry while the server is stopped brings the dialog back. At the second dialog the server is started; from then on
        ' Retry is pressed a second after each dialog shows (a failed connection keeps failing for a few seconds).
        Dim answer As Action(Of Form) =
            Sub(f)
                shown.Add(f)
                texts.Add(f.Controls("lblMessage").Text)
                If shown.Count = 2 Then
                    server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(copy, "SqlServer.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    server.StandardOutput.ReadLine() ' "listening on ..."
                End If
                If shown.Count >= 2 Then Threading.Thread.Sleep(1000)
                waiting = WhenShown(Function(g) TypeOf g Is frmMessageBox AndAlso g.Text <> "" AndAlso Not shown.Contains(g), answer)
                CType(f.Controls("cmdButton1"), Button).PerformClick()
            End Sub
        waiting = WhenShown(Function(g) TypeOf g Is frmMessageBox AndAlso g.Text <> "", answer)
        Try
            CheckConnection(con.ConnectionString)
            Assert.InRange(shown.Count, 2, 12)
            Assert.All(texts, Sub(t) Assert.Equal("Unable to Connect with Database Server at this moment", t))
            Assert.True(CheckDatabaseConnection(con.ConnectionString))
        Finally
            waiting.Dispose()
            If server IsNot Nothing Then server.Kill()
            Directory.Delete(copy, True)
        End Try
    End Sub
End Class
