' Windows Forms tests share the open forms and their timers: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Answers a modal dialog from inside its own message loop, as a user would.</summary>
Friend Module Dialogs
    ''' <summary>Once an open form matches, runs act on it once (from a timer tick on the dialog's message loop).
    ''' Disposing the timer returned gives up waiting.</summary>
    Public Function WhenShown(match As Func(Of Form, Boolean), act As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(match)
                               If f Is Nothing Then Return
                               t.Dispose()
                               act(f)
                           End Sub
        t.Start()
        Return t
    End Function
End Module
