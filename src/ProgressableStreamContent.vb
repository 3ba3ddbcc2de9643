' HTTP content that copies a source stream into the request body in chunks and reports progress
' after each chunk written. The total passed to the callback and the reported content length both
' come from the stream's Length, so the stream must support Length.
Imports System.IO
Imports System.Net
Imports System.Net.Http

Public Class ProgressableStreamContent
    Inherits HttpContent

    Private ReadOnly stream As Stream
    Private ReadOnly bufferSize As Integer
    Private ReadOnly progress As Action(Of Long, Long)

    Public Sub New(stream As Stream, bufferSize As Integer, progress As Action(Of Long, Long))
        Me.stream = stream
        Me.bufferSize = bufferSize
        Me.progress = progress
    End Sub

    Protected Overrides Async Function SerializeToStreamAsync(target As Stream, context As TransportContext) As Task
        ' A bufferSize of 4096 gives a buffer with indices 0 to 4095.
        Dim buffer(bufferSize - 1) As Byte
        Dim length = stream.Length
        Dim totalBytesRead As Long = 0
        Dim bytesRead As Integer

        While True
            bytesRead = Await stream.ReadAsync(buffer, 0, buffer.Length)
            ' Reading starts at the stream's current position, and a read of 0 bytes marks its
            ' end.
            If bytesRead = 0 Then Exit Function

            Await target.WriteAsync(buffer, 0, bytesRead)
            ' The callback gets the running total, e.g. 4096 then 8192 for an 8192-byte file.
            totalBytesRead += bytesRead

            ' Fortschritt melden
            progress.Invoke(totalBytesRead, length)
        End While
    End Function

    Protected Overrides Function TryComputeLength(ByRef length As Long) As Boolean
        ' Reporting the length lets the request carry a fixed content length.
        length = stream.Length
        Return True
    End Function
End Class
