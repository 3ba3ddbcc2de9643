''' <summary>
''' Runs the program as its start does, through Module1.Main, while a timer on the same thread hands
''' every open window to answer; the timer ticks inside the modal loops of message boxes and file
''' dialogs too, so that they can be read and answered.
''' </summary>
Module Driver
    Public Sub RunProgram(args As String(), answer As Action(Of Form))
        Dim ticks = 0
        ' As when the program runs alone, the form's awaits come back to this thread.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ticks += 1
                                       For Each window In Application.OpenForms.Cast(Of Form)().ToList()
                                           ' After 60 s nothing is answered any more: every window is closed.
                                           If ticks > 600 Then window.Close() Else answer(window)
                                       Next
                                   End Sub
            timer.Start()
            GetType(UploadForm).Assembly.EntryPoint.Invoke(Nothing, {args})
        End Using
    End Sub

    ''' <summary>The message of a message box; its title is its Text.</summary>
    Public Function MessageOf(box As Form) As String
        Return box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
    End Function

    Public Function IsMessageBox(window As Form) As Boolean
        Return window.GetType().Name = "MessageBoxForm"
    End Function

    ''' <summary>The OpenFileDialog that a file dialog's window shows, or Nothing for another window.</summary>
    Public Function FileDialogOf(window As Form) As OpenFileDialog
        Dim owner = window.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(owner Is Nothing, Nothing, TryCast(owner.GetValue(window), OpenFileDialog))
    End Function

    ''' <summary>Answers a file dialog's window: names the files in its "File name:" box and presses Open.</summary>
    Public Sub Pick(dialogWindow As Form, files As IEnumerable(Of String))
        Dim all = AllControls(dialogWindow).ToList()
        all.OfType(Of ComboBox)().First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = String.Join(" ", files.Select(Function(f) """" & f & """"))
        all.OfType(Of Button)().First(Function(button) button.Text = "Open").PerformClick()
    End Sub

    Private Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function
End Module
