Imports soldaro.services

Public Class MailSettingsTests
    <Fact>
    Public Sub SenderFromXmlWithTemplate()
        Dim xd As New Xml.XmlDocument
        xd.LoadXml("<sender><smtp>127.0.0.1</smtp><smtpport>2525</smtpport><smtpssl>false</smtpssl>" &
                   "<name>Отдел продаж</name><address>sales@example.com</address><sign>С уважением</sign></sender>")
        Dim ms As New MailSettings(xd.DocumentElement)
        Assert.Equal("127.0.0.1", ms.Server)
        Assert.Equal(2525, ms.Port)
        Assert.False(ms.UseSSL)
        Assert.Equal("sales@example.com (Отдел продаж)", ms.ToString)
        Assert.Contains("%body%", ms.Template)
        Assert.Contains("%sign%", ms.Template)
        MailSettings.DefaultSenders.Add(ms)
        Try
            Assert.True(MailSettings.DefaultSenderExists("SALES@example.com"))
            Assert.False(MailSettings.DefaultSenderExists("other@example.com"))
        Finally
            MailSettings.DefaultSenders.Remove(ms)
        End Try
    End Sub

    <Fact>
    Public Sub MissingElementsKeepDefaultsAndBadPortThrows()
        Dim xd As New Xml.XmlDocument
        xd.LoadXml("<sender><address>a@b.c</address></sender>")
        Dim ms As New MailSettings(xd.DocumentElement)
        Assert.Equal("smtp.yandex.ru", ms.Server)
        Assert.Equal(465, ms.Port)
        Assert.Equal("a@b.c", ms.ToString)
        xd.LoadXml("<sender><smtpport>x</smtpport></sender>")
        Assert.Throws(Of InvalidCastException)(Function() New MailSettings(xd.DocumentElement))
        Assert.Equal("a@b.c (Иван), доб. 12", New MailSettings.MailReceiver("a@b.c", "Иван") With {.Extension = "доб. 12"}.ToString)
    End Sub
End Class
