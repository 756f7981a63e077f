' Prints HTML silently with a WinForms WebBrowser hosted on its own STA thread, and turns OPOS
' receipt files into HTML through Opos2Html. PrintHtmlSource creates a WebThread, runs its Print
' on a new thread, polls until that thread ends and then reports IsSuccess. The browser's
' page-setup values under the current user are saved and overwritten by clearPageSetup.
' restorePageSetup writes them back in the teardown handler, which also ends the message loop. The
' Convert methods split Opos2Html output on "&&" into separate documents, then print or save each
' one that is not blank.
Imports Microsoft.Win32
Imports SHDocVw
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

Public Class HtmlPrintUtils
    ''' <summary>
    ''' A source ending with this text counts as a blank document; ConvertAndPrint and
    ''' ConvertAndSaveHtml skip it.
    ''' </summary>
    Const EMPTY_DOC = "<body><div><div class=""text-left "" ></div><div class=""text-center padder"" ><br /><br />_</div></div></body></html>"
    Const HWND_BROADCAST As Long = &HFFFF&
    Const WM_WININICHANGE As Long = &H1A

    Partial Private Class WebThread
        ''' <summary>
        ''' Holds the user's page-setup values captured by clearPageSetup. restorePageSetup writes
        ''' them back, so clearPageSetup must run first on the same instance.
        ''' </summary>
        Private actualSetup As PageSetup
        Private html As String
        Private printer As String
        ''' <summary>
        ''' Holds the default printer to put back at teardown; an empty string means there is
        ''' nothing to restore. The constructor starts it as "".
        ''' </summary>
        Private defPrinter As String
        Private shrinkToFit As Boolean
        Private _isSuccess As Boolean

        Public Property IsSuccess As Boolean
            Get
                Return _isSuccess
            End Get
            Private Set(value As Boolean)
                _isSuccess = value
            End Set
        End Property

        Public Sub New(html As String, shrinkToFit As Boolean)
            Me.New(html, shrinkToFit, "")
        End Sub

        ''' <summary>
        ''' An empty printer name means the current default printer is used.
        ''' </summary>
        Public Sub New(html As String, shrinkToFit As Boolean, printer As String)
            Me.html = html
            Me.printer = printer
            Me.IsSuccess = False
            Me.defPrinter = ""
            Me.shrinkToFit = shrinkToFit
        End Sub

        ''' <summary>
        ''' Opens the key for writing. OpenSubKey returns Nothing when the key is absent, and the
        ''' next line then throws.
        ''' </summary>
        Private Sub clearPageSetup()
            Dim akey As String = "Software\Microsoft\Internet Explorer\PageSetup"
            Dim oKey As RegistryKey = Registry.CurrentUser.OpenSubKey(akey, True)
            ' Takes the snapshot before overwriting the key, so the restore step has the original
            ' values.
            Me.actualSetup = CType(PageSetup.GetSetup(oKey), PageSetup)
            Dim desiredSetup As PageSetup = PageSetup.GetClearSetup(Me.shrinkToFit)
            desiredSetup.SetupKey(oKey)
            oKey.Close()
        End Sub

        Private Sub restorePageSetup()
            Dim aKey As String = "Software\Microsoft\Internet Explorer\PageSetup"
            Dim oKey As RegistryKey = Registry.CurrentUser.OpenSubKey(aKey, True)
            Me.actualSetup.SetupKey(oKey)
            oKey.Close()
        End Sub

        Public Class PageSetup
            Private MarginTop As String
            Private MarginRight As String
            Private MarginBottom As String
            Private MarginLeft As String
            Private Header As String
            Private Footer As String
            Private PrintBackground As String
            Private ShrinkToFit As String

            Public Shared Function GetClearSetup(shrinkToFit As Boolean) As PageSetup
                ' Sets zero margins, an empty header and footer, and no background printing.
                ' Shrink-to-fit becomes "yes" or "no" from the flag; IIf returns Object, hence the
                ' CStr.
                Return New PageSetup("0.0", "0.0", "0.0", "0.0", "", "", "no", CStr(IIf(shrinkToFit, "yes", "no")))
            End Function

            ''' <summary>
            ''' Reads all eight values as strings and returns them as Object, so callers cast back
            ''' to PageSetup.
            ''' </summary>
            Public Shared Function GetSetup(oKey As RegistryKey) As Object
                Return New PageSetup(CStr(oKey.GetValue("margin_top")), CStr(oKey.GetValue("margin_right")), CStr(oKey.GetValue("margin_bottom")), CStr(oKey.GetValue("margin_left")), CStr(oKey.GetValue("header")), CStr(oKey.GetValue("footer")), CStr(oKey.GetValue("Print_Background")), CStr(oKey.GetValue("Shrink_To_Fit")))
            End Function

            Public Sub New(MarginTop As String, MarginRight As String, MarginBottom As String, MarginLeft As String, Header As String, Footer As String, PrintBackground As String, ShrinkToFit As String)
                Me.MarginTop = MarginTop
                Me.MarginRight = MarginRight
                Me.MarginBottom = MarginBottom
                Me.MarginLeft = MarginLeft
                Me.Header = Header
                Me.Footer = Footer
                Me.PrintBackground = PrintBackground
                Me.ShrinkToFit = ShrinkToFit
            End Sub

            ''' <summary>
            ''' Writes all eight fields as string registry values under the same names GetSetup
            ''' reads.
            ''' </summary>
            Sub SetupKey(ByRef oKey As RegistryKey)
                oKey.SetValue("margin_top", Me.MarginTop)
                oKey.SetValue("margin_right", Me.MarginRight)
                oKey.SetValue("margin_bottom", Me.MarginBottom)
                oKey.SetValue("margin_left", Me.MarginLeft)
                oKey.SetValue("header", Me.Header)
                oKey.SetValue("footer", Me.Footer)
                oKey.SetValue("Print_Background", Me.PrintBackground)
                oKey.SetValue("Shrink_To_Fit", Me.ShrinkToFit)
            End Sub
        End Class

        ''' <summary>
        ''' Loads html through DocumentText, which finishes asynchronously and raises
        ''' DocumentCompleted. Application.Run then pumps messages on this thread until ExitThread
        ''' is called, which keeps PrintHtmlSource waiting.
        ''' </summary>
        Public Sub Print()
            Dim browser As New WebBrowser()
            browser.Visible = True
            AddHandler browser.DocumentCompleted, AddressOf browser_DocumentCompleted
            ' Turns off script error dialogs, drag-drop, the context menu and shortcuts, so
            ' nothing interactive can stall the unattended print.
            browser.ScriptErrorsSuppressed = True
            browser.AllowWebBrowserDrop = False
            browser.IsWebBrowserContextMenuEnabled = False
            browser.WebBrowserShortcutsEnabled = False
            browser.DocumentText = html
            Application.Run()
        End Sub

        ''' <summary>
        ''' Puts the default printer back only when one was recorded and it differs from the target
        ''' printer, then restores the page setup. IsSuccess is set before Quit and Dispose, whose
        ''' failures are swallowed, so cleanup errors do not change the result.
        ''' </summary>
        Private Sub IE_OnPrintTemplateTeardown(pDisp As Object)
            If Not Me.defPrinter.Equals("") AndAlso Not Me.defPrinter = Me.printer Then
                SetDefaultPrinter(Me.defPrinter)
            End If
            Me.restorePageSetup()
            Dim documentInstance As IWebBrowser2 = TryCast(pDisp, IWebBrowser2)
            Dim browser As WebBrowser = CType(documentInstance.GetProperty("WebBrowserControl"), WebBrowser)
            Me.IsSuccess = True
            Try
                documentInstance.Quit()
            Catch
                'do nth
            End Try
            Try
                browser.Dispose()
            Catch
                'do nth
            End Try
            ' Stops the Application.Run loop started in Print, letting the thread end so
            ' PrintHtmlSource's wait returns.
            Application.ExitThread()
        End Sub

    End Class

    ''<summary>Convert Html string to its equivelent document and print</summary>
    Public Function PrintHtmlSource(htmlSource As String, Optional ShrinkToFit As Boolean = True, Optional printer As String = "") As Boolean
        ' A named printer that is not installed returns False before any thread starts. And
        ' evaluates both sides, but for an empty name the first side is False, so the test fails
        ' either way.
        If Not printer = "" And Not PrinterExists(printer) Then Return False
        Dim start As New HtmlPrintUtils.WebThread(htmlSource, ShrinkToFit, printer)
        Dim aThread As New Thread(New ThreadStart(AddressOf start.Print))
        ' The WebBrowser control must live on a single-threaded apartment thread.
        aThread.SetApartmentState(ApartmentState.STA)
        aThread.Name = "PrintThread"
        aThread.Start()
        ' Blocks the caller, checking every 200 ms, until the print thread has ended.
        While (aThread.IsAlive)
            Thread.Sleep(200)
        End While
        Return start.IsSuccess
    End Function

    ''<summary>Read html fils and print it</summary>
    Public Function PrintHtmlFile(htmlFileName As String, Optional ShrinkToFit As Boolean = True, Optional printer As String = "") As Boolean
        ' Reads the whole file into a string and prints it like any other HTML source.
        Return Me.PrintHtmlSource(File.ReadAllText(htmlFileName), ShrinkToFit, printer)
    End Function

    ''<summary>Convert Opos file to its equivelent documents and print each one</summary>
    Public Function ConvertAndPrint(oposFileName As String, Optional ShrinkToFit As Boolean = True, Optional printer As String = "", Optional css As String = "") As Boolean
        Dim orreader As New Opos2Html(css)
        Dim html As String = orreader.GetHtml(oposFileName)

        ' Opos2Html appends "&&" after each cut, so each piece is one receipt. RemoveEmptyEntries
        ' drops the empty piece after a trailing "&&": "A&&B&&" gives {"A","B"}.
        Dim souces As String() = html.Split(New String() {"&&"}, StringSplitOptions.RemoveEmptyEntries)

        Dim res As Boolean = True
        For Each source As String In souces
            If Not source.EndsWith(EMPTY_DOC) Then res = res And (PrintHtmlSource(source, ShrinkToFit, printer))
        Next

        Return res
    End Function

    ''<summary>Convert Opos file to its equivelent documents and save each one to a sperate html file
    ''The htmlFileName is the base name for all the html documents the each html will have a suffix _doc_[number]</summary>
    Public Sub ConvertAndSaveHtml(oposFileName As String, htmlFileName As String, Optional css As String = "")
        Dim orreader As New Opos2Html(css)
        Dim html As String = orreader.GetHtml(oposFileName)
        Dim souces As String() = html.Split(New String() {"&&"}, StringSplitOptions.RemoveEmptyEntries)

        Dim res As Boolean = True
        ' htmlFileName must contain a "."; otherwise LastIndexOf gives -1 and Substring throws.
        ' Example: "out.html" yields "out_doc_0.html", "out_doc_1.html" and so on. The index also
        ' counts skipped blank documents, so numbers can have gaps.
        Dim name As String = htmlFileName.Substring(0, htmlFileName.LastIndexOf("."))
        Dim ext As String = htmlFileName.Substring(htmlFileName.LastIndexOf("."))

        For index As Integer = 0 To souces.Length - 1
            If Not (souces(index)).EndsWith(EMPTY_DOC) Then
                Dim fileName As String = name + "_doc_" + index.ToString + ext
                File.WriteAllText(fileName, souces(index), System.Text.Encoding.UTF8)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the combined HTML unsplit, with its "&amp;&amp;" separators still in place.
    ''' </summary>
    Public Function ConvertHtml(oposFileName As String, Optional css As String = "") As String
        Dim orreader As New Opos2Html(css)
        Dim html As String = orreader.GetHtml(oposFileName)
        Return html
    End Function

    ''' <summary>
    ''' Writes the Device entry of the "windows" profile section as "name,,", leaving the other two
    ''' comma fields empty. Returns False only if the call throws; the API's own return value is not
    ''' checked.
    ''' </summary>
    Private Shared Function SetDefaultPrinter(printername As String) As Boolean
        Try
            WriteProfileString("windows", "Device", printername & ",,")
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Uses an exact, case-sensitive match against the installed printer names. An error while
    ''' listing printers yields False.
    ''' </summary>
    Private Shared Function PrinterExists(printer As String) As Boolean
        Dim settings As New PrinterSettings()
        Try
            For Each PrinterName As String In PrinterSettings.InstalledPrinters
                If printer = PrinterName Then Return True
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Shared Function GetDefaultPrinter() As String
        Dim settings As PrinterSettings = New PrinterSettings()
        Try
            Return settings.PrinterName
        Catch ex As Exception
            Return ""
        Finally
            settings = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds the ANSI export, so the three strings are marshalled as ANSI text.
    ''' </summary>
    Private Declare Function WriteProfileString Lib "kernel32" _
    Alias "WriteProfileStringA" (ByVal lpszSection As String, _
        ByVal lpszKeyName As String, ByVal lpszString As String) As Long

End Class
