' The UI tests share one message loop, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialog that the next action opens: a WinForms Timer ticks inside the dialog's
''' own message loop, finds the dialog in Application.OpenForms and hands it to the test.
''' </summary>
Module Dialogs

    Sub Answer(ByVal isDialog As Func(Of Form, Boolean), ByVal reply As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        Dim started = Date.Now
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(isDialog)
                If dialog Is Nothing AndAlso Date.Now - started < TimeSpan.FromSeconds(20) Then Return
                timer.Dispose()
                ' Past the time the newest window is closed, so that the test fails instead of hanging.
                If dialog Is Nothing Then Application.OpenForms(Application.OpenForms.Count - 1).Close() Else reply(dialog)
            End Sub
        timer.Start()
    End Sub

    Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>Clicks the dialog's button with this text, its access key aside.</summary>
    Sub Press(ByVal dialog As Form, ByVal text As String)
        Descendants(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    Function Shown(Of T As Form)(ByVal form As T) As T
        form.Show()
        Application.DoEvents()
        Return form
    End Function
End Module
