''' <summary>
''' Copies a 10000-byte stream through ProgressableStreamContent in 4096-byte chunks and checks that
''' the callback gets running totals 4096, 8192 and 10000 of 10000, that every byte arrives, and
''' that Content-Length is set.
''' </summary>
Public Class ProgressableStreamContentTests
    <Fact>
    Public Async Function ReportsEachChunkUpToTheLengthAndSendsTheLength() As Task
        Dim reports As New List(Of String)
        Dim content As New ProgressableStreamContent(New MemoryStream(New Byte(9999) {}), 4096, Sub(sent, total) reports.Add($"{sent}/{total}"))
        Dim target As New MemoryStream()
        Await content.CopyToAsync(target)
        Assert.Equal({"4096/10000", "8192/10000", "10000/10000"}, reports)
        Assert.Equal(10000, target.Length)
        Assert.Equal(10000L, content.Headers.ContentLength)
    End Function
End Class
