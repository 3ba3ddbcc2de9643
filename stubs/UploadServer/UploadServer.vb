' Stand-in for the server that AlnoNia's upload URL names, so that uploads can be tried on this
' machine: UploadServer.exe PREFIX FOLDER listens on a loopback prefix such as
' http://127.0.0.1:8080/upload/, stores the "file" part of each multipart post under its file name
' in FOLDER, prints what it stored and answers 200; a post without that part gets 400.
Public Module UploadServer
    Sub Main(args As String())
        Directory.CreateDirectory(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("Listening on " & args(0))
        Do
            Dim context = listener.GetContext()
            Try
                Dim upload = ReadFileAsync(context.Request).Result
                File.WriteAllBytes(Path.Combine(args(1), upload.Key), upload.Value)
                Console.WriteLine($"Stored {upload.Key} ({upload.Value.Length} bytes)")
            Catch ex As Exception
                Console.WriteLine("Refused: " & ex.GetBaseException().Message)
                context.Response.StatusCode = 400
            End Try
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>The file name and the bytes of the part named "file" of a multipart form post.</summary>
    Public Async Function ReadFileAsync(request As HttpListenerRequest) As Task(Of KeyValuePair(Of String, Byte()))
        Dim body As New StreamContent(request.InputStream)
        body.Headers.ContentType = MediaTypeHeaderValue.Parse(request.ContentType)
        Dim multipart = Await body.ReadAsMultipartAsync()
        Dim part = multipart.Contents.First(Function(p) p.Headers.ContentDisposition.Name.Trim(""""c) = "file")
        Return New KeyValuePair(Of String, Byte())(part.Headers.ContentDisposition.FileName.Trim(""""c), Await part.ReadAsByteArrayAsync())
    End Function
End Module
