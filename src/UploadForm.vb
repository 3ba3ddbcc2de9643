' Lets the user pick files matching the allowed extensions, caps how many are kept, and lists
' them. The upload button shows only after a non-empty pick. Uploading sends each file in turn as
' a multipart POST to the configured URL, with one progress bar per file. selectedFiles is the
' state the selection handler writes and the upload handler reads. If every upload succeeds, a
' success message is shown and the application exits; otherwise a warning is shown and the form
' stays open.
Imports System.Net.Http
Imports System.IO
Public Class UploadForm
    Private ReadOnly allowedExtensions As String()
    Private ReadOnly uploadUrl As String
    Private ReadOnly maxFiles As Integer
    ''' <summary>
    ''' Replaced as a whole by each confirmed selection.
    ''' </summary>
    Private selectedFiles As New List(Of String)

    Public Sub New(extensions As String(), url As String, limit As Integer)
        InitializeComponent()
        allowedExtensions = extensions
        uploadUrl = url
        maxFiles = limit
    End Sub

    Private Sub selectButton_Click(sender As Object, e As EventArgs) Handles selectButton.Click
        Using dialog As New OpenFileDialog()
            dialog.Multiselect = True
            ' Extensions {".jpg", ".png"} give "Erlaubte Dateien|*.jpg;*.png"; an entry without a
            ' dot, such as "jpg", becomes "*jpg".
            dialog.Filter = "Erlaubte Dateien|" & String.Join(";", allowedExtensions.Select(Function(ext) "*" & ext))

            If dialog.ShowDialog() = DialogResult.OK Then
                ' A limit of 0 keeps every chosen file; otherwise only the first maxFiles names
                ' are kept, so 5 chosen with a limit of 1 keeps one.
                Dim files = dialog.FileNames.Take(If(maxFiles = 0, dialog.FileNames.Length, maxFiles)).ToList()
                selectedFiles = files
                fileListBox.Items.Clear()
                fileListBox.Items.AddRange(files.ToArray())

                If files.Count <> 0 Then
                    uploadButton.Visible = True
                End If
            End If
        End Using
    End Sub

    Private Sub UploadForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Async Sub uploadButton_Click(sender As Object, e As EventArgs) Handles uploadButton.Click
        ' Stays True unless some file reports failure; an exception thrown in the loop is
        ' swallowed and leaves result as it was.
        Dim result As Boolean = True
        Try
            ' Alte Fortschrittsbalken entfernen
            progressPanel.Controls.Clear()

            ' Für jede Datei einen neuen Progressbar + Upload starten
            For Each filePath In selectedFiles
                Dim bar As New ProgressBar With {
                    .Minimum = 0,
                    .Maximum = 100,
                    .Width = 520
                }
                progressPanel.Controls.Add(bar)

                ' Each upload is awaited before the next bar is created, so files go one at a
                ' time; failures are reported inside UploadFileAsync.
                Dim success = Await UploadFileAsync(filePath, bar)
                If Not success Then
                    result = False
                End If
            Next
        Catch ex As Exception
        End Try

        If result Then
            MessageBox.Show(My.Resources.Translations.UploadSuccess, My.Resources.Translations.UploadSuccessTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Ends the message loop started by Application.Run in Main.
            Application.Exit()
        Else
            MessageBox.Show(My.Resources.Translations.UploadError, My.Resources.Translations.UploadErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Async Function UploadFileAsync(path As String, bar As ProgressBar) As Task(Of Boolean)
        Try
            ' Client, multipart body and file stream are created per file and disposed once its
            ' POST completes.
            Using client As New HttpClient(),
                  content As New MultipartFormDataContent(),
                  fileStream As New FileStream(path, FileMode.Open, FileAccess.Read)

                ' The callback may run off the UI thread, so the bar is set through Invoke; 2048
                ' of 8192 bytes sent gives 25. Empty files, with a total of 0, are skipped.
                Dim streamContent As New ProgressableStreamContent(fileStream, 4096, Sub(sent, total)
                                                                                         If total > 0 Then
                                                                                             bar.Invoke(New Action(Sub() bar.Value = CInt(sent * 100 / total)))
                                                                                         End If
                                                                                     End Sub)

                ' Sent under the form field "file" with the bare file name.
                content.Add(streamContent, "file", IO.Path.GetFileName(path))

                Try
                    Dim response = Await client.PostAsync(uploadUrl, content)
                    If Not response.IsSuccessStatusCode Then
                        MessageBox.Show($"Fehler beim Upload von {IO.Path.GetFileName(path)}: {response.StatusCode}", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                Catch ex As Exception
                    MessageBox.Show($"Fehler: {ex.Message}", My.Resources.Translations.UploadErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
            End Using
            Return True
        Catch ex As Exception
            ' Covers failures outside the POST, such as a file that cannot be opened.
            MessageBox.Show($"Fehler: {ex.Message}", "Uploadfehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Class
