Partial Public Class HtmlPrintUtils
    Partial Private Class WebThread
        ''' <summary>
        ''' Runs once the document is loaded. It makes the chosen printer the default (keeping the
        ''' previous one for the teardown), clears the page setup, hooks the print teardown and
        ''' prints without a dialog; IE_OnPrintTemplateTeardown then ends the message loop.
        ''' </summary>
        Private Sub browser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
            Dim browser As WebBrowser = CType(sender, WebBrowser)
            If Not Me.printer.Equals("") Then
                Me.defPrinter = GetDefaultPrinter()
                If Not Me.defPrinter = Me.printer Then SetDefaultPrinter(Me.printer)
            End If
            Me.clearPageSetup()
            Dim documentInstance As SHDocVw.IWebBrowser2 = CType(browser.ActiveXInstance, SHDocVw.IWebBrowser2)
            documentInstance.PutProperty("WebBrowserControl", browser)
            AddHandler documentInstance.PrintTemplateTeardown, AddressOf IE_OnPrintTemplateTeardown
            documentInstance.ExecWB(SHDocVw.OLECMDID.OLECMDID_PRINT, SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_DONTPROMPTUSER)
        End Sub
    End Class
End Class
