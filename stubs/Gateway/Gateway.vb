' Stand-in for the outside SMS, HLR, messenger and tax-check services: one HTTP server that a
' program reaches as its proxy (http_proxy), answering the addresses the library names. It checks
' its input for real and looks numbers and INNs up in subscribers.txt and register.txt.
' Usage: GatewayStandIn.exe <port> [data folder]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class Gateway
    Private ReadOnly c_listener As TcpListener
    Private ReadOnly c_folder As String
    ''' <summary>What was sent: one line a message, also written to outbox.log.</summary>
    Public ReadOnly Outbox As New List(Of String)

    Public Sub New(ByVal port As Integer, ByVal folder As String)
        c_listener = New TcpListener(IPAddress.Loopback, port)
        c_folder = folder
    End Sub

    Public Sub Start()
        c_listener.Start()
        Dim t As New Thread(Sub()
                                Do
                                    Dim c As TcpClient
                                    Try
                                        c = c_listener.AcceptTcpClient()
                                    Catch ex As Exception
                                        Exit Do
                                    End Try
                                    ThreadPool.QueueUserWorkItem(Sub() Serve(c))
                                Loop
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        c_listener.Stop()
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Using c
            Dim s = c.GetStream()
            Dim head As New List(Of Byte)
            While Not (head.Count >= 4 AndAlso head(head.Count - 4) = 13 AndAlso head(head.Count - 3) = 10 AndAlso head(head.Count - 2) = 13 AndAlso head(head.Count - 1) = 10)
                Dim b = s.ReadByte()
                If b < 0 Then Exit Sub
                head.Add(CByte(b))
            End While
            Dim lines = Encoding.ASCII.GetString(head.ToArray).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim target = New Uri(lines(0).Split(" "c)(1), UriKind.RelativeOrAbsolute)
            Dim length = lines.Where(Function(l) l.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase)).Select(Function(l) CInt(l.Split(":"c)(1))).FirstOrDefault
            Dim body(length - 1) As Byte
            Dim got = 0
            While got < length
                Dim n = s.Read(body, got, length - got)
                If n = 0 Then Exit While
                got += n
            End While
            Dim answer As Byte()
            Try
                answer = Handle(If(target.IsAbsoluteUri, target.AbsolutePath, target.OriginalString.Split("?"c)(0)), body)
            Catch ex As Exception
                answer = Encoding.UTF8.GetBytes("ERROR:" & ex.Message)
            End Try
            Dim header = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & answer.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            s.Write(header, 0, header.Length)
            s.Write(answer, 0, answer.Length)
        End Using
    End Sub

    Private Function Data(ByVal name As String) As List(Of String())
        Return File.ReadAllLines(Path.Combine(c_folder, name), Encoding.UTF8).Where(Function(l) l.Trim <> "" AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split(";"c)).ToList
    End Function

    Private Sub Record(ByVal line As String)
        SyncLock Outbox
            Outbox.Add(line)
            File.AppendAllText(Path.Combine(c_folder, "outbox.log"), Now.ToString("s") & " " & line & vbLf)
        End SyncLock
    End Sub

    Private Function Subscriber(ByVal number As String) As String()
        Return Data("subscribers.txt").FirstOrDefault(Function(x) x(0) = number)
    End Function

    Private Shared Function IsNumber(ByVal s As String, ByVal length As Integer) As Boolean
        Return s IsNot Nothing AndAlso s.Length = length AndAlso s.All(Function(ch) Char.IsDigit(ch))
    End Function

    Friend Function Handle(ByVal path As String, ByVal body As Byte()) As Byte()
        Select Case path
            Case "/sms/api.php"
                Dim f = Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body), Encoding.UTF8)
                If Not IsNumber(f("number"), 11) OrElse Not f("number").StartsWith("7") Then Return Encoding.UTF8.GetBytes("ERROR: invalid number")
                If String.IsNullOrEmpty(f("senderid")) OrElse f("senderid").Length > 11 Then Return Encoding.UTF8.GetBytes("ERROR: invalid sender")
                If Subscriber(f("number")) Is Nothing Then Return Encoding.UTF8.GetBytes("ERROR: subscriber not found")
                Record("sms " & f("number") & " from " & f("senderid") & If(f("author") Is Nothing, "", " by " & f("author")) & ": " & f("message"))
                Return Encoding.UTF8.GetBytes("OK;" & Outbox.Count)
            Case "/sms/hlr.php"
                Dim f = Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body), Encoding.UTF8)
                If Not IsNumber(f("number"), 11) Then Return Encoding.UTF8.GetBytes("ERROR:invalid number")
                Dim x = Subscriber(f("number"))
                If x Is Nothing Then Return Encoding.UTF8.GetBytes("ERROR:subscriber not found")
                Dim names = {"id", "imsi", "sc", "ccode", "opcode", "oper", "county", "region", "roamoper", "roamcountry"}
                Dim doc As New Xml.Linq.XElement("data", names.Select(Function(n, i) New Xml.Linq.XElement(n, x(i + 1))))
                Return Encoding.UTF8.GetBytes(doc.ToString(Xml.Linq.SaveOptions.DisableFormatting))
            Case "/telegram/"
                Dim f = Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body), Encoding.UTF8)
                Dim result = 0
                If Not IsNumber(f("number"), 10) OrElse Subscriber("7" & f("number")) Is Nothing Then
                    result = 1
                ElseIf f("action") = "image" Then
                    Dim img = Convert.FromBase64String(f("message"))
                    If img.Length < 2 OrElse img(0) <> &HFF OrElse img(1) <> &HD8 Then result = 2 Else Record("image " & f("number") & " scope " & f("scope") & ": " & img.Length & " bytes")
                ElseIf f("action") = "message" Then
                    Record("telegram " & f("number") & " scope " & f("scope") & ": " & f("message"))
                Else
                    result = 2
                End If
                Return Encoding.Default.GetBytes("<data><result>" & result & "</result></data>")
            Case "/pos/client/nalogcheck.php"
                Dim req = Xml.Linq.XElement.Parse(Encoding.Default.GetString(body))
                Dim ans As New Xml.Linq.XElement("data")
                For Each it In req.Elements("item")
                    Dim inn = CStr(it.Attribute("inn")).Trim, kpp = CStr(it.Attribute("kpp")).Trim
                    ans.Add(New Xml.Linq.XElement("item", New Xml.Linq.XAttribute("inn", inn), New Xml.Linq.XAttribute("kpp", kpp), New Xml.Linq.XAttribute("st", TaxStatus(inn, kpp))))
                Next
                Return Encoding.Default.GetBytes(ans.ToString(Xml.Linq.SaveOptions.DisableFormatting))
        End Select
        Throw New FileNotFoundException(path)
    End Function

    ''' <summary>The status codes of ContragentChecker.GetDescription.</summary>
    Private Function TaxStatus(ByVal inn As String, ByVal kpp As String) As Integer
        If Not inn.All(Function(ch) Char.IsDigit(ch)) Then Return 8
        If inn.Length <> 10 AndAlso inn.Length <> 12 Then Return 6
        Dim check = Function(digits As String, weights As Integer()) CStr(weights.Select(Function(w, i) w * (AscW(digits(i)) - 48)).Sum Mod 11 Mod 10)
        If inn.Length = 10 AndAlso inn(9) <> check(inn, {2, 4, 10, 3, 5, 9, 4, 6, 8}) Then Return 5
        If inn.Length = 12 AndAlso (inn(10) <> check(inn, {7, 2, 4, 10, 3, 5, 9, 4, 6, 8}) OrElse inn(11) <> check(inn, {3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8})) Then Return 5
        If inn.Length = 12 AndAlso kpp <> "" Then Return 10
        If inn.Length = 10 AndAlso kpp <> "" Then
            If kpp.Length <> 9 Then Return 7
            If Not Text.RegularExpressions.Regex.IsMatch(kpp, "^\d{4}[\dA-Z]{2}\d{3}$") Then Return 9
        End If
        Dim reg = Data("register.txt").FirstOrDefault(Function(x) x(0) = inn)
        If reg Is Nothing Then Return 4
        If inn.Length = 10 AndAlso reg(1) <> kpp Then Return 3
        Return CInt(reg(2))
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim g As New Gateway(CInt(args(0)), If(args.Length > 1, args(1), AppDomain.CurrentDomain.BaseDirectory))
        g.Start()
        Console.WriteLine("Gateway stand-in on 127.0.0.1:" & args(0) & "; run programs with http_proxy=http://127.0.0.1:" & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
