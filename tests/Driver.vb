<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its start does, through Module1.Main, while a timer on the same thread hands
''' the window in front to answer; the timer ticks inside the modal loops of message boxes and file
''' dialogs too, so that they can be read and answered.
''' </summary>
Module Driver
    ' Mono's WindowsFormsSynchronizationContext sends every await back to the thread that made the
    ' first one, so the runs share one thread, as they would in the program's own process.
    Private ReadOnly runs As New Concurrent.BlockingCollection(Of Action)

    Sub New()
        Dim thread As New Threading.Thread(
            Sub()
                For Each run In runs.GetConsumingEnumerable()
                    run()
                Next
            End Sub) With {.IsBackground = True}
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
    End Sub

    Public Sub RunProgram(args As String(), answer As Action(Of Form))
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim()
            runs.Add(
                Sub()
                    Dim ticks = 0
                    Try
                        Using timer As New Timer With {.Interval = 100}
                            AddHandler timer.Tick,
                                Sub()
                                    ticks += 1
                                    Dim window = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                    If window Is Nothing Then Return
                                    ' After 30 s nothing is answered any more: every window is closed.
                                    If ticks > 300 Then window.Close() Else answer(window)
                                End Sub
                            timer.Start()
                            GetType(UploadForm).Assembly.EntryPoint.Invoke(Nothing, {args})
                        End Using
                    Catch ex As Exception
                        failure = ex
                    End Try
                    done.Set()
                End Sub)
            If Not done.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The program's thread hangs.")
        End Using
        If failure IsNot Nothing Then Throw failure
    End Sub

    ''' <summary>What the program showed while it was used.</summary>
    Public Class Seen
        Public Filter As String
        Public Listed As String()
        Public ReadOnly Boxes As New List(Of String)
        Public Bars As Integer()
        Public StayedOpen As Boolean
    End Class

    ''' <summary>
    ''' Starts the program with args and uses it as a person would: presses the select button and
    ''' picks files in the file dialog; then, with boxes left out, closes the window, or else presses
    ''' upload, reads and closes each message box, and closes the window if it is still open after
    ''' that many boxes or more.
    ''' </summary>
    Public Function Use(args As String(), files As String(), Optional boxes As Integer = -1) As Seen
        Dim seen As New Seen
        Dim selected = False
        RunProgram(args,
            Sub(window)
                Dim dialog = TryCast(FieldOf(window, "owner"), OpenFileDialog)
                If dialog IsNot Nothing Then
                    seen.Filter = dialog.Filter
                    Pick(dialog, files)
                ElseIf window.GetType().Name = "MessageBoxForm" Then
                    seen.Boxes.Add(window.Text & ": " & MessageOf(window))
                    seen.Bars = window.Owner.Controls("progressPanel").Controls.Cast(Of ProgressBar)().Select(Function(bar) bar.Value).ToArray()
                    window.Close()
                ElseIf Not selected Then
                    selected = True
                    Press(window.Controls("selectButton"))
                ElseIf Not window.Controls("uploadButton").Visible Then
                    ' The pick is not done yet.
                ElseIf seen.Listed Is Nothing Then
                    seen.Listed = CType(window.Controls("fileListBox"), ListBox).Items.Cast(Of String)().ToArray()
                    If boxes < 0 Then window.Close() Else Press(window.Controls("uploadButton"))
                ElseIf seen.Boxes.Count >= boxes Then
                    seen.StayedOpen = True
                    window.Close()
                End If
            End Sub)
        Return seen
    End Function

    ''' <summary>Clicks a button once the tick is over, so that the dialog it opens gets ticks of its own.</summary>
    Private Sub Press(button As Button)
        button.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    ''' <summary>The message of a message box (its title is its Text), or Nothing for another window.</summary>
    Public Function MessageOf(box As Form) As String
        Return FieldOf(box, "msgbox_text")
    End Function

    ''' <summary>
    ''' Answers a file dialog: names the files in its "File name:" box and presses Open. Mono's dialog
    ''' deadlocks when Open is pressed while its thumbnail thread holds its lock and waits for this
    ''' thread, so Open is pressed holding that lock, and not at all while the thread has it.
    ''' </summary>
    Private Sub Pick(dialog As OpenFileDialog, files As IEnumerable(Of String))
        Dim thumbnails = FieldOf(FieldOf(dialog, "mwfFileView", GetType(FileDialog)), "thumbCreator")
        Dim lock = If(thumbnails Is Nothing, New Object(), FieldOf(thumbnails, "lockobject"))
        If Not Threading.Monitor.TryEnter(lock) Then Return
        Try
            CType(FieldOf(dialog, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = String.Join(" ", files.Select(Function(file) """" & file & """"))
            CType(FieldOf(dialog, "openSaveButton", GetType(FileDialog)), Button).PerformClick()
        Finally
            Threading.Monitor.Exit(lock)
        End Try
    End Sub

    ''' <summary>A private field of one of Mono's Windows Forms objects, declared by its type or by declaringType; Nothing where there is none.</summary>
    Private Function FieldOf(target As Object, name As String, Optional declaringType As Type = Nothing) As Object
        Return If(declaringType, target.GetType()).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(target)
    End Function
End Module
