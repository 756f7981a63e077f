' Stand-in for the Internet Explorer browser COM library (SHDocVw): the IWebBrowser2 members, its print
' teardown event and the command enums the HTML printing code uses on the browser behind a WebBrowser control.
Namespace SHDocVw

    Public Enum OLECMDID
        OLECMDID_PRINT
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_DONTPROMPTUSER
    End Enum

    Public Delegate Sub PrintTemplateTeardownEventHandler(pDisp As Object)

    Public Interface IWebBrowser2
        Function GetProperty([Property] As String) As Object
        Sub PutProperty([Property] As String, vtValue As Object)
        Sub ExecWB(cmdID As OLECMDID, cmdexecopt As OLECMDEXECOPT)
        Sub Quit()
        Event PrintTemplateTeardown As PrintTemplateTeardownEventHandler
    End Interface

End Namespace
