' Replacement for Quiksoft EasyMail (SMTP, Parse, SSL, SMIME): the members the library calls,
' handing the mail on to System.Net.Mail. The licence keys are kept and not checked.
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs

Namespace Quiksoft.EasyMail.Parse
    Public Class License
        Public Shared Property Key As String = ""
    End Class
End Namespace

Namespace Quiksoft.EasyMail.SSL
    Public Class License
        Public Shared Property Key As String = ""
    End Class

    Public Class SSL
        ''' <summary>The interface that SMTP.Connect takes to talk TLS.</summary>
        Public Function GetInterface() As Object
            Return Me
        End Function
    End Class
End Namespace

Namespace Quiksoft.EasyMail.SMIME
    Public Class License
        Public Shared Property Key As String = ""
    End Class

    Public Enum StoreType
        WindowsStore
    End Enum

    Public Enum StoreLocations
        CurrentUser
        LocalMachine
    End Enum

    Public Class Certificate
        Public ReadOnly Property X509 As X509Certificate2
        Public Sub New(ByVal cert As X509Certificate2)
            X509 = cert
        End Sub
    End Class

    Public Class SignatureCollection
        Inherits List(Of Certificate)
        Public Sub New(ByVal ParamArray certs() As Certificate)
            AddRange(certs)
        End Sub
    End Class

    Public Class CertificateStore
        Private ReadOnly c_store As X509Store

        ''' <summary>Windows store names ignore case; Mono's are folders, and the personal one is "My".</summary>
        Public Sub New(ByVal name As String, ByVal type As StoreType, ByVal location As StoreLocations)
            c_store = New X509Store(If(String.Equals(name, "My", StringComparison.OrdinalIgnoreCase), "My", name), If(location = StoreLocations.CurrentUser, StoreLocation.CurrentUser, StoreLocation.LocalMachine))
        End Sub

        ''' <summary>A certificate with a private key whose e-mail or subject names the address, or Nothing.</summary>
        Public Function FindCertificate(ByVal address As String) As Certificate
            c_store.Open(OpenFlags.ReadOnly)
            Try
                For Each c In c_store.Certificates
                    If c.HasPrivateKey AndAlso (String.Equals(c.GetNameInfo(X509NameType.EmailName, False), address, StringComparison.OrdinalIgnoreCase) OrElse
                        c.Subject.IndexOf(address, StringComparison.OrdinalIgnoreCase) >= 0) Then Return New Certificate(c)
                Next
                Return Nothing
            Finally
                c_store.Close()
            End Try
        End Function
    End Class

    ''' <summary>Signs a whole MIME entity as opaque S/MIME signed data.</summary>
    Public Class SMIMEEncoder
        Public ReadOnly Property Signatures As SignatureCollection
        Public Sub New(ByVal s As SignatureCollection)
            Signatures = s
        End Sub
        Public Function Sign(ByVal entity As Byte()) As Byte()
            Dim cms As New SignedCms(New ContentInfo(entity), False)
            For Each c In Signatures
                cms.ComputeSignature(New CmsSigner(c.X509))
            Next
            Return cms.Encode()
        End Function
    End Class

    Public Class SMIME
        Public Function GetSMIMEEncoder(ByVal signatures As SignatureCollection) As Object
            Return New SMIMEEncoder(signatures)
        End Function
    End Class
End Namespace

Namespace Quiksoft.EasyMail.SMTP
    Public Class License
        Public Shared Property Key As String = ""
    End Class

    Public Enum BodyPartFormat
        Plain
        HTML
    End Enum

    Public Enum SMTPAuthMode
        None
        Login
    End Enum

    Public Class Address
        Public Property Email As String
        Public Property Name As String
        Public Sub New(ByVal email As String, Optional ByVal name As String = "")
            Me.Email = email
            Me.Name = name
        End Sub
    End Class

    Public Class Recipients
        Inherits List(Of Address)
        Public Overloads Sub Add(ByVal email As String, Optional ByVal name As String = "")
            Add(New Address(email, name))
        End Sub
    End Class

    Public Class BodyPart
        Public Property Text As String
        Public Property Format As BodyPartFormat
    End Class

    Public Class BodyParts
        Inherits List(Of BodyPart)
        Public Overloads Sub Add(ByVal text As String, ByVal format As BodyPartFormat)
            Add(New BodyPart With {.Text = text, .Format = format})
        End Sub
    End Class

    Public Class Attachments
        Inherits List(Of Attachment)
        Public Overloads Sub Add(ByVal data As Stream, ByVal name As String)
            Add(New Attachment(data, name, "application/pdf"))
        End Sub
    End Class

    Public Class EmailMessage
        Public Property From As Address
        Public ReadOnly Property Recipients As New Recipients
        Public Property Subject As String = ""
        Public ReadOnly Property BodyParts As New BodyParts
        Public ReadOnly Property Attachments As New Attachments
        Public Property SMIME As Object

        Friend Function ToMailMessage() As MailMessage
            Dim m As New MailMessage With {.From = New MailAddress(From.Email, From.Name), .Subject = Subject,
                .SubjectEncoding = Text.Encoding.UTF8, .BodyEncoding = Text.Encoding.UTF8}
            For Each r In Recipients
                m.To.Add(New MailAddress(r.Email, r.Name))
            Next
            For Each b In BodyParts
                m.Body &= b.Text
                m.IsBodyHtml = m.IsBodyHtml Or b.Format = BodyPartFormat.HTML
            Next
            For Each a In Attachments
                m.Attachments.Add(a)
            Next
            Dim encoder = TryCast(SMIME, Quiksoft.EasyMail.SMIME.SMIMEEncoder)
            If encoder IsNot Nothing Then
                ' The message's own MIME entity becomes the signed content of an opaque S/MIME body.
                Dim inner = MimeEntity(m)
                m.Body = Nothing
                m.Attachments.Clear()
                Dim view As New AlternateView(New MemoryStream(encoder.Sign(inner)), New Net.Mime.ContentType("application/pkcs7-mime; smime-type=signed-data; name=smime.p7m"))
                view.TransferEncoding = Net.Mime.TransferEncoding.Base64
                m.AlternateViews.Add(view)
            End If
            Return m
        End Function

        Private Shared Function MimeEntity(ByVal m As MailMessage) As Byte()
            Dim boundary = "----=_" & Guid.NewGuid.ToString("N")
            Dim sb As New Text.StringBuilder
            sb.Append("Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf)
            sb.Append("--" & boundary & vbCrLf & "Content-Type: " & If(m.IsBodyHtml, "text/html", "text/plain") & "; charset=utf-8" & vbCrLf &
                      "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(m.Body), Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
            For Each a In m.Attachments
                Dim ms As New MemoryStream
                a.ContentStream.CopyTo(ms)
                sb.Append("--" & boundary & vbCrLf & "Content-Type: " & a.ContentType.MediaType & "; name=""" & a.Name & """" & vbCrLf &
                          "Content-Disposition: attachment; filename=""" & a.Name & """" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf &
                          Convert.ToBase64String(ms.ToArray, Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
            Next
            sb.Append("--" & boundary & "--" & vbCrLf)
            Return Text.Encoding.UTF8.GetBytes(sb.ToString)
        End Function
    End Class

    Public Class SMTPServer
        Public Property Name As String
        Public Property Port As Integer
        Public Property Account As String = ""
        Public Property Password As String = ""
        Public Property AuthMode As SMTPAuthMode = SMTPAuthMode.None
        Public Sub New(ByVal name As String, ByVal port As Integer)
            Me.Name = name
            Me.Port = port
        End Sub
    End Class

    Public Class SMTP
        Public ReadOnly Property SMTPServers As New List(Of SMTPServer)
        Private c_client As SmtpClient

        ''' <summary>
        ''' Unlike EasyMail's Connect, nothing contacts the server here. SmtpClient opens its
        ''' connection inside each Send, so a wrong host, port or login fails only at Send. Only the
        ''' first entry of SMTPServers is used, and an empty list throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub Connect(Optional ByVal sslInterface As Object = Nothing)
            Dim s = SMTPServers(0)
            ' Any sslInterface other than Nothing turns on EnableSsl. SmtpClient then upgrades a
            ' plain connection with STARTTLS and cannot speak TLS from the first byte, so a server
            ' that expects implicit TLS, commonly on port 465, will not answer it.
            c_client = New SmtpClient(s.Name, s.Port) With {.EnableSsl = sslInterface IsNot Nothing}
            If s.AuthMode = SMTPAuthMode.Login Then c_client.Credentials = New Net.NetworkCredential(s.Account, s.Password)
        End Sub

        Public Sub Send(ByVal message As EmailMessage)
            If c_client Is Nothing Then Throw New InvalidOperationException("Not connected")
            c_client.Send(message.ToMailMessage())
        End Sub

        Public Sub Disconnect()
            If c_client IsNot Nothing Then c_client.Dispose()
            c_client = Nothing
        End Sub
    End Class
End Namespace
