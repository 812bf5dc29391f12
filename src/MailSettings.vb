''' <summary>
''' Holds the SMTP account used to send mail: server, port, SSL flag, sender login, display name,
''' password, signature and body template, with defaults pointing at smtp.yandex.ru on port 465 with
''' SSL. Settings can be read from child elements of an XML node. A nested receiver type formats
''' recipients, and a shared list of default senders can be searched by login.
''' </summary>
Public Class MailSettings

    Public Class MailReceiver
        Public Property Address As String = "" 'e-mail аддресс получателя(обязательно) (Address)
        Public Property Name As String = "" 'псевдоним получателя (name)
        Public Property Extension As String = ""

        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public Sub New(ByVal address As String, ByVal name As String)
            Me.Address = address
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Dim value As String = ""
            If Name = "" Then
                value = Address
            Else
                value = String.Format("{0} ({1})", Address, Name)
            End If

            If Extension <> "" Then value &= ", " & Extension
            Return value
        End Function
    End Class

    Public Sub New()

    End Sub

    Public Overrides Function ToString() As String
        If UserName = "" Then
            Return Login
        Else
            Return Login & " (" & UserName & ")"
        End If
    End Function

    ''' <summary>
    ''' Each setting changes only when its child element exists, so missing elements keep the
    ''' defaults below; smtpport and smtpssl text goes through CInt and CBool and throws if it
    ''' cannot convert. Only this constructor loads Template from the resources.
    ''' </summary>
    Public Sub New(ByVal xml As Xml.XmlElement)
        If Not xml.Item("smtp") Is Nothing Then Server = xml.Item("smtp").InnerText
        If Not xml.Item("smtpport") Is Nothing Then Port = CInt(xml.Item("smtpport").InnerText)
        If Not xml.Item("smtpssl") Is Nothing Then UseSSL = CBool(xml.Item("smtpssl").InnerText)
        If Not xml.Item("name") Is Nothing Then UserName = xml.Item("name").InnerText
        If Not xml.Item("address") Is Nothing Then Login = xml.Item("address").InnerText
        If Not xml.Item("password") Is Nothing Then Password = xml.Item("password").InnerText
        If Not xml.Item("sign") Is Nothing Then Sign = xml.Item("sign").InnerText
        Template = My.Resources.email_template
    End Sub

    Public Property Server As String = "smtp.yandex.ru" 'SMTP сервер
    Public Property Port As Integer = 465 'Порт
    Public Property UseSSL As Boolean = True 'Использовать SSL защищенное соединение
    Public Property UserName As String = ""
    Public Property Login As String 'аккаунт отправителя письма
    Public Property Password As String = "" 'пароль аккаунта
    Public Property Sign As String = "" 'подпись под письмом
    Public Property Template As String = "" 'шаблон письма (Body)

    'Процедура преобразования кодировки
    Public Shared Function ToUTF(ByVal src As String) As String
        Dim bytes As Byte() = System.Text.Encoding.Default.GetBytes(src)
        bytes = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.UTF8, bytes)
        Return System.Text.Encoding.UTF8.GetString(bytes)
    End Function

    Public Shared Function DefaultSenderExists(ByVal address As String) As Boolean
        For Each it As MailSettings In DefaultSenders
            If it.Login.ToLower = address.ToLower Then Return True
        Next
        Return False
    End Function

    Public Shared Property DefaultSenders As New List(Of MailSettings)
End Class
