Imports System.Net.Sockets

''' <summary>
''' A real SMTP server on 127.0.0.1 (Debian's python3-aiosmtpd) that keeps each message it receives
''' in a Maildir, for the tests that send mail.
''' </summary>
Public Class LocalSmtp
    Implements IDisposable
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "smtp-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly c_process As Process

    Public Sub New()
        Port = Loopback.FreePort()
        c_process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & Port & " -c aiosmtpd.handlers.Mailbox " & Folder) With {.UseShellExecute = False})
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("the SMTP server did not start")
    End Sub

    ''' <summary>The messages received so far, oldest first, as their raw text with LF line ends.</summary>
    Public Function Messages() As List(Of String)
        Dim box = Path.Combine(Folder, "new")
        If Not Directory.Exists(box) Then Return New List(Of String)
        Return Directory.GetFiles(box).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Select(Function(f) File.ReadAllText(f).Replace(vbCrLf, vbLf)).ToList
    End Function

    ''' <summary>The decoded parts of a MIME message: content type line, then the text or base64 body decoded.</summary>
    Public Shared Function Parts(ByVal raw As String) As List(Of KeyValuePair(Of String, Byte()))
        Dim found As New List(Of KeyValuePair(Of String, Byte()))
        For Each part In Text.RegularExpressions.Regex.Split(raw, "\r?\n--[^\r\n]+")
            Dim split = Text.RegularExpressions.Regex.Match(part, "^(.*?)\r?\n\r?\n(.*)$", Text.RegularExpressions.RegexOptions.Singleline)
            If Not split.Success Then Continue For
            Dim head = split.Groups(1).Value, body = split.Groups(2).Value
            Dim type = Text.RegularExpressions.Regex.Match(head, "Content-Type:\s*([^\r\n]+(\r?\n\s+[^\r\n]+)*)", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
            If type = "" OrElse type.StartsWith("multipart", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim data = If(head.IndexOf("base64", StringComparison.OrdinalIgnoreCase) >= 0,
                          Convert.FromBase64String(Text.RegularExpressions.Regex.Replace(body, "[^A-Za-z0-9+/=]", "")),
                          Text.Encoding.UTF8.GetBytes(body))
            found.Add(New KeyValuePair(Of String, Byte())(type, data))
        Next
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        c_process.Kill()
        c_process.WaitForExit()
    End Sub
End Class
