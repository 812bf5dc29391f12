Imports soldaro.services
Imports GatewayStandIn

''' <summary>The gateway stand-in on the port that http_proxy names for the test run.</summary>
Public Class GatewayStandIn
    Implements IDisposable
    Public ReadOnly Gateway As New Gateway(New Uri(Environment.GetEnvironmentVariable("http_proxy")).Port, AppDomain.CurrentDomain.BaseDirectory)

    Public Sub New()
        Gateway.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Gateway.Stop()
    End Sub
End Class

Public Class GatewayTests
    Implements IClassFixture(Of GatewayStandIn)
    Private ReadOnly c_gw As GatewayStandIn

    Public Sub New(ByVal gw As GatewayStandIn)
        c_gw = gw
    End Sub

    <Fact>
    Public Sub SmsIsSentOnlyToAKnownMobile()
        Assert.True(SMS.SendSMS("SHOP", "8 (912) 345-67-89", "Заказ готов", "Иванов", "42"))
        Assert.Contains("sms 79123456789 from SHOP by Иванов: Заказ готов", c_gw.Gateway.Outbox)
        Assert.False(SMS.SendSMS("SHOP", "8 (495) 123-45-67", "Заказ готов"))
        Assert.False(SMS.SendSMS("", "79123456789", "Заказ готов"))
    End Sub

    <Fact>
    Public Sub HlrFillsTheAnswerOrThrowsTheReason()
        ' Fields come from the subscriber's line of subscribers.txt, after the number, so 102 is
        ' that line's second field.
        Dim h = SMS.GetHLR("+7 926 111-22-33")
        Assert.Equal(102, h.ID)
        Assert.Equal("МегаФон", h.Operator)
        Assert.Equal("Россия", h.Country)
        Assert.Equal("Turkcell", h.RoamingOperator)
        ' The gateway answers ERROR:subscriber not found, and the exception carries only the part
        ' after ERROR:.
        Dim ex = Assert.Throws(Of Exception)(Function() SMS.GetHLR("79000000000"))
        Assert.Equal("subscriber not found", ex.Message)
    End Sub

    <Fact>
    Public Sub MessengerTextAndImage()
        Assert.True(SMS.SendTelegram("89123456789", "Привет"))
        ' The gateway looks up 7 plus a 10-digit number, so the library sends 9261112233.
        Assert.True(SMS.SendTelegram("79261112233", "Скидка", 3))
        Assert.Contains("telegram 9261112233 scope 3: Скидка", c_gw.Gateway.Outbox)
        Assert.False(SMS.SendTelegram("79000000000", "Привет"))
        Assert.True(SMS.SendImage("79123456789", New Bitmap(20, 10), 1))
        Assert.False(SMS.SendImage("79000000000", New Bitmap(20, 10), 1))
    End Sub

    <Fact>
    Public Sub CounterpartyCheckFillsEveryItem()
        Dim c As New ContragentChecker
        c.AddItem("7707083893", "773601001")
        c.AddItem("5027001120", "502701001")
        c.AddItem("7707083894", "")
        c.AddItem("77070838", "")
        c.AddItem("77070838AB", "")
        c.AddItem("500100732259", "773601001")
        c.AddItem("7707083893", "7736010")
        c.AddItem("7707083893", "773601002")
        c.AddItem("7810000121", "")
        Assert.True(c.Check())
        ' These are TaxStatus results, in order. 0 and 1 come from register.txt. 5 is because
        ' 7707083894 misses its check digit: weights 2,4,10,3,5,9,4,6,8 over 770708389 sum to 267,
        ' and mod 11 then mod 10 gives 3. 6 is for eight digits, 8 for letters, 10 for a KPP given
        ' with a 12-digit INN, 7 for a short KPP, 3 for a KPP unlike the register's, and 4 for an
        ' INN not listed.
        Assert.Equal({0, 1, 5, 6, 8, 10, 7, 3, 4}, c.CheckItems.Select(Function(i) i.Status))
        Assert.False(c.CheckItems(0).IsProblem)
        Assert.Equal(ContragentChecker.GetDescription(1), c.CheckItems(1).StatusDescription)
        Assert.StartsWith("<data>", c.LastAnswer)
        Assert.Equal(2, ContragentChecker.CheckSingle("771234567859", "").Status)
        Assert.False(New ContragentChecker().Check())
    End Sub

    <Fact>
    Public Sub AnswerForAnUnknownItemFailsTheCheck()
        ' The service answers for the trimmed INN, which the checker does not know.
        Dim ex = Assert.Throws(Of Exception)(Function() ContragentChecker.CheckSingle(" 7707083893", "773601001"))
        Assert.Equal("Не найден элемент проверки", ex.Message)
    End Sub
End Class
