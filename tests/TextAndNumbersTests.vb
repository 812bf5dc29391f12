Imports soldaro.services

Public Class TextAndNumbersTests
    <Fact>
    Public Sub HumanDateIntervalsAndMonthBounds()
        ' 425 days is one year of 365 plus 60 days, which gives 2 months. Each part ends in a
        ' space.
        Assert.Equal("1 год 2 мес. ", Dates.GetHumanDateInterval(365 + 60))
        ' 95 days is 3 months of 30 days plus 5 days.
        Assert.Equal("3 мес.  5 дн. ", Dates.GetHumanDateInterval(95))
        Assert.Equal("вчера", Dates.GetHumanDateIntervalFuture(-1))
        ' For past offsets, -1 gives "вчера" and other values take "назад".
        Assert.Equal("10 дн.  назад", Dates.GetHumanDateIntervalFuture(-10))
        Assert.Equal(New Date(2026, 12, 1), Dates.GetMonthBegin(New Date(2026, 12, 16, 13, 5, 0)))
        ' The month end is the last second of the last day; 2024 is a leap year, so it falls on 29
        ' February.
        Assert.Equal(New Date(2024, 2, 29, 23, 59, 59), Dates.GetMonthEnd(New Date(2024, 2, 3)))
    End Sub

    <Fact>
    Public Sub YearWordFollowsLastDigit()
        ' The year word follows the last digit: 2 gives "года", 5 gives "лет". For 1828 days the 3
        ' leftover days are not shown.
        Assert.Equal("2 года", Dates.GetHumanDateInterval(730))
        Assert.Equal("5 лет", Dates.GetHumanDateInterval(5 * 365 + 3))
        ' An end date before the start gives an empty string.
        Assert.Equal("", Dates.GetHumanDateInterval(#12/16/2026#, #12/1/2026#))
    End Sub

    <Fact>
    Public Sub IntegerAndNumberChecks()
        ' IsInteger accepts leading zeros but no sign and no blank text.
        Assert.True(Numbers.IsInteger("0123"))
        Assert.False(Numbers.IsInteger("-1"))
        Assert.False(Numbers.IsInteger("  "))
        ' IsNumber takes a comma decimal and one leading minus, but not a second sign, a bare
        ' minus, or an exponent.
        Assert.True(Numbers.IsNumber("-12,5"))
        Assert.False(Numbers.IsNumber("1.2.3"))
        Assert.False(Numbers.IsNumber("+-1"))
        Assert.False(Numbers.IsNumber("-"))
        Assert.False(Numbers.IsNumber("1e5"))
    End Sub

    <Fact>
    Public Sub PriceRounding()
        ' 109 rises to 110 and 17.3 to 18.0; 0 stays 0.
        Assert.Equal(110.0, Prices.RoundPrice(109))
        Assert.Equal(18.0, Prices.RoundPrice(17.3))
        Assert.Equal(0.0, Prices.RoundPrice(0))
    End Sub

    <Fact>
    Public Sub PriceRoundingBranches()
        ' Ending in five: kept. Far from both steps: the last digit is replaced, an 8 going up a ten.
        Assert.Equal(105.0, Prices.RoundPrice(105))
        ' 123 has its last digit replaced by 5. 118 ends in 8 and goes up to the next ten, 120.
        Assert.Equal(125.0, Prices.RoundPrice(123))
        Assert.Equal(120.0, Prices.RoundPrice(118))
    End Sub

    <Fact>
    Public Sub KeyboardLayoutBothWays()
        Assert.Equal("привет", Keyboard.ConvertToRUS("ghbdtn"))
        ' The same method converts in both directions, depending on which alphabet the input is
        ' in.
        Assert.Equal("ghbdtn", Keyboard.ConvertToRUS("привет"))
        ' Upper case is kept in the converted letter.
        Assert.Equal("Привет", Keyboard.ConvertToRUS("Ghbdtn"))
        ' "#" becomes "№" as on the Russian layout; digits and spaces are unchanged.
        Assert.Equal("123 №", Keyboard.ConvertToRUS("123 #"))
        Assert.Equal("хъжэбю", Keyboard.ConvertToRUS("[];',."))
    End Sub

    <Fact>
    Public Sub GzipOfCyrillicText()
        Dim plain = "Съешь же ещё этих мягких французских булок"
        Dim packed = GZip.CompressData(plain)
        Assert.NotEqual(plain, packed)
        Assert.Equal(plain, GZip.DecompressData(packed))
        ' DecompressData also accepts the packed text as bytes in Encoding.Default and gives the
        ' same plain text.
        Assert.Equal(plain, GZip.DecompressData(Text.Encoding.Default.GetBytes(packed)))
    End Sub

    <Fact>
    Public Sub PhoneNumbers()
        ' A leading 8 becomes 7, and a bare 10-digit number gets 7 in front.
        Assert.Equal("79123456789", SMS.ClearNumber("8 (912) 345-67-89"))
        Assert.Equal("79123456789", SMS.ClearNumber("9123456789"))
        Assert.True(SMS.IsMobile("+7 912 345 67 89"))
        ' A number with code 495 is not mobile, and nine digits are too few.
        Assert.False(SMS.IsMobile("8 (495) 123-45-67"))
        Assert.False(SMS.IsMobile("912345678"))
    End Sub

    <Fact>
    Public Sub FuzzyMatching()
        Dim fl As New FuzzyLogic.Logica
        fl.AssignedDictionary.FillPuctuations()
        Dim list As New Specialized.StringCollection From {"ООО Ромашка", "ИП Васильев", "Рога и копыта"}
        Dim found = fl.FindMaxCapability("ромашка", list, FuzzyLogic.Logica.CompareDestination.cmpString)
        Assert.NotEmpty(found)
        Assert.Equal("ООО Ромашка", found(0).Dest)
        ' Only the one matching company is returned; the other two names score too low.
        Assert.Equal(1, found.Length)
        ' Articul mode wants every word whole; numbers in string mode too.
        Assert.Equal(0.0F, fl.Compare("ромаш", "ООО Ромашка", FuzzyLogic.Logica.CompareDestination.cmpArticul))
        ' One of two words matches exactly, so the score is 0.5: "12" and "10" must match whole.
        Assert.Equal(0.5F, New FuzzyLogic.Logica().Compare("болт 12", "болт 10", FuzzyLogic.Logica.CompareDestination.cmpString))
        ' The empty word after a trailing space matches nothing.
        Assert.Equal(0.0F, New FuzzyLogic.Logica().Compare("болт ", "винт", FuzzyLogic.Logica.CompareDestination.cmpString))
    End Sub

    <Fact>
    Public Sub FitImageKeepsAspect()
        ' Scaling 400×200 into 100×100 uses the smaller ratio, 0.25, giving 100×50.
        Dim fitted = Images.FitImage(New Bitmap(400, 200), 100, 100)
        Assert.Equal(New Size(100, 50), fitted.Size)
    End Sub
End Class
