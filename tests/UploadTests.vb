''' <summary>
''' Each test makes its own temporary folder and, where an upload must succeed, a loopback
''' HttpListener that parses posts with UploadServer.ReadFileAsync and records the kept files by
''' name in received. The files come from MakeFiles, go through Driver.Use, and the filter, listed
''' files, message boxes, progress bars and stored bytes are checked afterwards. xUnit makes a new
''' instance for each test, so folder, listener and received are never shared, and Dispose closes
''' the listener and deletes the folder.
''' </summary>
Public Class UploadTests
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temporary path keeps tests from seeing each other's files.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly listener As New HttpListener()
    ''' <summary>
    ''' Concurrent, because the serving loop writes it on a pool thread while the test reads it
    ''' after Use returns.
    ''' </summary>
    Private ReadOnly received As New Concurrent.ConcurrentDictionary(Of String, Byte())

    ''' <summary>Files of 10000, 20000, … bytes, each with other bytes.</summary>
    Private Function MakeFiles(ParamArray names As String()) As String()
        Return names.Select(
            Function(name, index)
                Dim file = Path.Combine(folder, name)
                ' For index 1 (b.png) this makes 20000 bytes starting 1, 8, 15, so no two files
                ' share their contents.
                IO.File.WriteAllBytes(file, Enumerable.Range(0, 10000 * (index + 1)).Select(Function(i) CByte((i * 7 + index) Mod 256)).ToArray())
                Return file
            End Function).ToArray()
    End Function

    ''' <summary>Starts a server on 127.0.0.1 that refuses the file named refused with 403 and keeps the others; returns its URL.</summary>
    Private Function Serve(refused As String) As String
        ' Port 0 lets the system choose a free port; the probe is stopped so that HttpListener can
        ' take it.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url = $"http://127.0.0.1:{CType(probe.LocalEndpoint, IPEndPoint).Port}/upload/"
        probe.Stop()
        listener.Prefixes.Add(url)
        listener.Start()
        Task.Run(
            Async Function()
                While listener.IsListening
                    Dim context = Await listener.GetContextAsync()
                    Try
                        Dim upload = Await UploadServer.ReadFileAsync(context.Request)
                        ' With refused Nothing no file name matches, so every file is kept.
                        If upload.Key = refused Then
                            context.Response.StatusCode = 403
                        Else
                            received(upload.Key) = upload.Value
                        End If
                    Catch
                        ' A post without a parsable "file" part gets 400, as from the stub.
                        context.Response.StatusCode = 400
                    End Try
                    context.Response.Close()
                End While
            End Function)
        Return url
    End Function

    <Theory>
    <InlineData("2", 2)>
    <InlineData("0", 3)>
    Public Sub PickKeepsTheFirstLimitFilesAndShowsTheUploadButton(limit As String, kept As Integer)
        Dim files = MakeFiles("a.jpg", "b.png", "c.jpg")
        Dim seen = Use({".jpg;.png", "", limit, "de"}, files)
        Assert.Equal("Erlaubte Dateien|*.jpg;*.png", seen.Filter)
        Assert.Equal(files.Take(kept), seen.Listed)
    End Sub

    <Fact>
    Public Sub UploadPostsEachFileAndReportsSuccess()
        Dim files = MakeFiles("a.jpg", "b.png")
        ' With boxes:=1 Use reads one box; StayedOpen false means the program closed its window
        ' after the success box.
        Dim seen = Use({".jpg;.png", Serve(Nothing), "2", "it"}, files, boxes:=1)
        Assert.Equal({"Caricamento completato: Tutti i file sono stati caricati."}, seen.Boxes)
        Assert.Equal({100, 100}, seen.Bars)
        Assert.False(seen.StayedOpen)
        Assert.Equal({"a.jpg", "b.png"}, received.Keys.OrderBy(Function(name) name))
        Assert.Equal(IO.File.ReadAllBytes(files(0)), received("a.jpg"))
        Assert.Equal(IO.File.ReadAllBytes(files(1)), received("b.png"))
    End Sub

    <Fact>
    Public Sub RefusedFileIsNamedTheOthersAreStillSentAndTheWindowStaysOpen()
        Dim files = MakeFiles("a.jpg", "b.png")
        ' The refused file gives its own error box, then the summary warning, and the window stays
        ' open.
        Dim seen = Use({".jpg;.png", Serve("a.jpg"), "2", "de"}, files, boxes:=2)
        Assert.Equal({"Fehler: Fehler beim Upload von a.jpg: Forbidden", "Uploadfehler: Mindestens eine Datei konnte nicht hochgeladen werden."}, seen.Boxes)
        Assert.True(seen.StayedOpen)
        Assert.Equal(IO.File.ReadAllBytes(files(1)), received.Single().Value)
    End Sub

    <Fact>
    Public Sub FailedRequestShowsTheErrorAndTheWarning()
        ' An empty URL makes the request fail without a server; only the start of the first box is
        ' fixed, its rest is the exception's message.
        Dim seen = Use({".jpg", "", "1", "de"}, MakeFiles("a.jpg"), boxes:=2)
        Assert.StartsWith("Uploadfehler: Fehler: ", seen.Boxes(0))
        Assert.Equal("Uploadfehler: Mindestens eine Datei konnte nicht hochgeladen werden.", seen.Boxes(1))
        Assert.True(seen.StayedOpen)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
        Directory.Delete(folder, True)
    End Sub
End Class
