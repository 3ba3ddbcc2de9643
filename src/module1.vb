' Entry point that reads up to four positional arguments: semicolon-separated extensions, the
' upload URL, a file limit and a culture code. It applies the culture to the thread before
' starting the form, so translated resources follow it.
Imports System.Globalization
Imports System.Threading

Module Module1
    <STAThread>
    Sub Main(args As String())
        If args.Length < 0 Then
            Exit Sub
        End If

        ' ".pdf;.docx" gives {".pdf", ".docx"}; with no arguments the default is {"jpg"}.
        Dim extensions As String() = If(args.Length <> 0, args(0).Split({";"c}, StringSplitOptions.RemoveEmptyEntries), {"jpg"})
        Dim url = If(args.Length > 1, args(1), String.Empty)
        Dim max = 1

        If args.Length > 2 Then
            ' A limit that does not parse falls back to 1.
            max = If(Integer.TryParse(args(2), max), max, 1)
        End If

        Dim languageCode As String = Nothing
        Try
            languageCode = If(args.Length > 3, args(3), "it")
            Dim culture As CultureInfo = New CultureInfo(languageCode)
            Thread.CurrentThread.CurrentUICulture = culture
            Thread.CurrentThread.CurrentCulture = culture
        Catch ex As CultureNotFoundException
            MessageBox.Show("Ungültiger Sprachcode: " & languageCode, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Application.Run(New UploadForm(extensions, url, max))
    End Sub
End Module
