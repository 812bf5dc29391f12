' Normalizes phone numbers to an 11-character form that starts with 7, then posts form-encoded
' requests to two HTTP gateways. One gateway relays text or JPEG images to a messenger, and the
' other sends SMS and answers HLR lookups. Every request runs the number through ClearNumber
' first: messenger calls drop the leading 7, while SMS and HLR calls send the full number.
' Messenger replies are XML and succeed when data/result is "0", SMS replies succeed when they
' begin with "OK", and HLR replies that begin with "<data" are parsed into an HLR object. Each
' call creates its own WebClient, so calls share no state.
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Text
Imports System.IO
Imports System.Diagnostics
Imports System.Xml

Public Module SMS


    ''' <summary>
    ''' Returns True only when the normalized number is 11 characters long and begins with 79. For
    ''' example, "8 (912) 345-67-89" becomes "79123456789" and passes, while "495 1234567" becomes
    ''' "74951234567" and fails on the prefix.
    ''' </summary>
    Public Function IsMobile(ByVal src As String) As Boolean
        ' нормализуем
        Dim t As String = SMS.ClearNumber(src)
        ' длина
        If t.Length <> 11 Then Return False
        ' префикс
        If Not t.StartsWith("79") Then Return False
        ' все ок
        Return True
    End Function

    ''' <summary>
    ''' Нормализация номера
    ''' </summary>
    ''' <param name="srctel">Номер</param>
    ''' <returns>Номер в международном формате</returns>
    Public Function ClearNumber(ByVal srctel As String) As String

        ' Only spaces, brackets, hyphens and plus signs are stripped, so letters or other
        ' punctuation survive into the result.
        Dim s As String = srctel.Trim.Replace(" ", "")
        s = s.Replace("(", "")
        s = s.Replace(")", "")
        s = s.Replace("[", "")
        s = s.Replace("]", "")
        s = s.Replace("-", "")
        s = s.Replace("+", "")
        ' Mid is 1-based, so Mid(s, 2) drops the first character and a leading 8 becomes 7. Any
        ' other number lacking a leading 7 gets one prepended, so "9123456789" becomes
        ' "79123456789".
        If s.StartsWith("8") Then s = "7" & Mid(s, 2)
        If Not (s.StartsWith("7")) Then s = "7" & s
        Return s

    End Function

    ''' <summary>
    ''' Отправка сообщения в тележке пользователю
    ''' </summary>
    ''' <param name="number">Номер телефона</param>
    ''' <param name="message">Сообщение</param>
    Public Function SendTelegram(ByVal number As String, ByVal message As String) As Boolean
        Try
            ' The messenger gateway gets the number without its country digit, so "79123456789" is
            ' sent as "9123456789".
            Dim num As String = Mid(SMS.ClearNumber(number), 2)
            Dim client As New System.Net.WebClient
            Dim data As New Specialized.NameValueCollection
            data.Add("action", "message")
            data.Add("number", num)
            data.Add("message", message)
            ' UploadValues posts the collection as form fields. The reply bytes are then decoded
            ' with the system default code page.
            Dim bret As Byte() = client.UploadValues("http://messenger-gateway.example:49142/telegram/", data)
            Dim sret As String = System.Text.Encoding.Default.GetString(bret)
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(sret)
            ' Success means the result element under the data root reads "0". A missing element or
            ' bad XML throws, and the Catch turns that, like any network error, into False.
            Return doc("data")("result").InnerText = "0"
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Отправка сообщения в тележке пользователю
    ''' </summary>
    ''' <param name="number">Номер телефона</param>
    ''' <param name="message">Сообщение</param>
    Public Function SendTelegram(ByVal number As String, ByVal message As String, ByVal scope As Integer) As Boolean
        Try
            Dim num As String = Mid(SMS.ClearNumber(number), 2)
            Dim client As New System.Net.WebClient
            Dim data As New Specialized.NameValueCollection
            data.Add("action", "message")
            data.Add("number", num)
            data.Add("message", message)
            ' Differs from the two-argument overload only by the scope field, sent as its decimal
            ' string, and by printing the raw reply to debug output.
            data.Add("scope", CStr(scope))
            Dim bret As Byte() = client.UploadValues("http://messenger-gateway.example:49142/telegram/", data)
            Dim sret As String = System.Text.Encoding.Default.GetString(bret)
            Debug.Print(sret)
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(sret)
            Return doc("data")("result").InnerText = "0"
        Catch ex As Exception
            Return False
        End Try

    End Function


    Public Function SendImage(ByVal number As String, ByVal message As Bitmap, ByVal scope As Integer) As Boolean
        Dim mstream As New MemoryStream()
        ' The bitmap is encoded as JPEG and then Base64, and travels in the message field with
        ' action "image". This encoding runs outside the Try, so a failing Save reaches the caller
        ' instead of returning False.
        message.Save(mstream, ImageFormat.Jpeg)
        Dim source As String = Convert.ToBase64String(mstream.ToArray())


        Try
            Dim num As String = Mid(SMS.ClearNumber(number), 2)
            Dim client As New System.Net.WebClient
            Dim data As New Specialized.NameValueCollection
            data.Add("action", "image")
            data.Add("number", num)
            data.Add("message", source)
            data.Add("scope", CStr(scope))
            Dim bret As Byte() = client.UploadValues("http://messenger-gateway.example:49142/telegram/", data)
            Dim sret As String = System.Text.Encoding.Default.GetString(bret)
            Debug.Print(sret)
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(sret)
            Return doc("data")("result").InnerText = "0"
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Отправка SMS
    ''' </summary>
    ''' <param name="from">Отправитель</param>
    ''' <param name="tonum">Получатель</param>
    ''' <param name="message">Текст сообщения</param>
    Public Function SendSMS(ByVal from As String, ByVal tonum As String, ByVal message As String) As Boolean
        ' Passing empty strings makes the full overload leave out the author fields.
        Return SendSMS(from, tonum, message, "", "")
    End Function

    ''' <summary>
    ''' Отправка SMS
    ''' </summary>
    ''' <param name="from">Отправитель</param>
    ''' <param name="tonum">Получатель</param>
    ''' <param name="message">Сообщение</param>
    ''' <param name="username">Имя пользователя, отправляющего СМС</param>
    ''' <param name="useruid">ИД пользователя, отправляющего СМС</param>
    Public Function SendSMS(ByVal from As String, ByVal tonum As String, ByVal message As String, ByVal username As String, ByVal useruid As String) As Boolean
        Dim sms_client As New Net.WebClient
        ' This encoding applies to the outgoing form values. The reply below is decoded with the
        ' default code page.
        sms_client.Encoding = System.Text.Encoding.UTF8
        Dim smsdata As New System.Collections.Specialized.NameValueCollection
        With smsdata
            .Add("message", message)
            ' The SMS gateway receives the full number including the leading 7, unlike the
            ' messenger calls.
            .Add("number", SMS.ClearNumber(tonum))
            .Add("senderid", from)
            If username <> "" Then .Add("author", username)
            If useruid <> "" Then .Add("authoruid", useruid)

        End With
        Dim smsret As Byte()
        Dim uri As String = "http://sms-gateway.example/sms/api.php"
        Try
            smsret = sms_client.UploadValues(uri, smsdata)

            Dim tret As String = System.Text.Encoding.Default.GetString(smsret)
            ' Any reply not starting with "OK" counts as failure, and so does any exception.
            If tret.StartsWith("OK") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Получение HLR запроса
    ''' </summary>
    ''' <param name="tonum">Номер для получения</param>
    ''' <returns>Объект с ответом на запрос HLR</returns>
    Public Function GetHLR(ByVal tonum As String) As HLR
        Dim sms_client As New Net.WebClient
        sms_client.Encoding = System.Text.Encoding.UTF8
        Dim smsdata As New System.Collections.Specialized.NameValueCollection
        With smsdata
            .Add("number", SMS.ClearNumber(tonum))
        End With
        Dim smsret As Byte()
        Dim uri As String = "http://sms-gateway.example/sms/hlr.php"
        Try
            smsret = sms_client.UploadValues(uri, smsdata)
            ' HLR replies are decoded as UTF-8.
            Dim tret As String = System.Text.Encoding.UTF8.GetString(smsret)
            If tret.StartsWith("ERROR") Then
                ' Mid(tret, 7) skips the first six characters, so a reply of "ERROR:busy" raises
                ' an exception whose message is "busy". Unlike the senders, this method reports
                ' failures by throwing.
                Throw New Exception(Mid(tret, 7))
            ElseIf tret.StartsWith("<data") Then
                Return New HLR(tret)
            Else
                Throw New Exception("Ошибка при проверке номера")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Holds the fields of one HLR reply and can only be built from reply XML inside this assembly.
    ''' </summary>
    Public Class HLR
        Public Property ID As Integer
        Public Property IMSI As String
        Public Property SC As String
        Public Property CCode As String
        Public Property OperatorCode As String
        Public Property [Operator] As String
        Public Property Country As String
        Public Property Region As String
        Public Property RoamingOperator As String
        Public Property RoamingCountry As String

        ''' <summary>
        ''' Each property comes from a child of the data root, so any missing element throws. ID
        ''' must also convert with CInt, otherwise construction fails.
        ''' </summary>
        Friend Sub New(ByVal xml As String)
            Dim xd As New XmlDocument
            xd.LoadXml(xml)
            Me.ID = CInt(xd("data")("id").InnerText)
            Me.IMSI = xd("data")("imsi").InnerText
            Me.SC = xd("data")("sc").InnerText
            Me.CCode = xd("data")("ccode").InnerText
            Me.OperatorCode = xd("data")("opcode").InnerText
            Me.Operator = xd("data")("oper").InnerText
            ' Country is read from the element named "county".
            Me.Country = xd("data")("county").InnerText
            Me.Region = xd("data")("region").InnerText
            Me.RoamingOperator = xd("data")("roamoper").InnerText
            Me.RoamingCountry = xd("data")("roamcountry").InnerText
            xd = Nothing
        End Sub

    End Class

End Module
