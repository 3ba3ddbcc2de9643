''' <summary>
''' Starts the program through RunProgram with argument sets whose fourth item is the language, and
''' closes each window the timer hands over. An unknown code shows only a German error box and no
''' form; a valid or missing code opens UploadForm with title and button texts in that language and
''' the upload button hidden.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub UnknownLanguageShowsTheErrorAndNoWindow()
        Dim seen As New List(Of String)
        RunProgram({".jpg", "", "1", "xx"},
            Sub(window)
                seen.Add(window.Text & ": " & MessageOf(window))
                window.Close()
            End Sub)
        ' Distinct folds repeats, since the timer can hand over the same window on more than one
        ' tick before it is gone.
        Assert.Equal({"Fehler: Ungültiger Sprachcode: xx"}, seen.Distinct())
    End Sub

    ' With no language argument the language is Italian.
    <Theory>
    <InlineData(Nothing, "Carica file", "Seleziona file", "Carica")>
    <InlineData("de", "Dateien hochladen", "Dateien auswählen", "Hochladen")>
    Public Sub ValidArgumentsOpenTheFormInItsLanguage(language As String, title As String, selectText As String, uploadText As String)
        Dim args = If(language Is Nothing, {".jpg", "", "1"}, {".jpg", "", "1", language})
        Dim seen As New List(Of String)
        RunProgram(args,
            Sub(window)
                Dim controls = window.Controls
                seen.Add($"{window.Name}: {window.Text}, {controls("selectButton").Text}, {controls("uploadButton").Text}, {controls("uploadButton").Visible}")
                window.Close()
            End Sub)
        Assert.Equal({$"UploadForm: {title}, {selectText}, {uploadText}, False"}, seen.Distinct())
    End Sub
End Class
