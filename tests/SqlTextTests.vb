Imports soldaro.services

Public Class SqlTextTests
    <Fact>
    Public Sub SearchConditionWithLayoutMistake()
        ' The text is searched as typed and in the other keyboard layout, joined by OR in
        ' parentheses. Each term uses '\' as its LIKE escape.
        Assert.Equal("(Name like '%ghbdtn%' ESCAPE '\'  OR Name like '%привет%' ESCAPE '\')",
                     mdlSQL.GetSearchCondition("ghbdtn", "Name"))
        ' Digits are the same in both layouts, so only one term is produced, without parentheses.
        Assert.Equal("Code like '%123%' ESCAPE '\'", mdlSQL.GetSearchCondition("123", "Code"))
        ' A punctuation key has no upper case: "[" is the lower-case "х".
        Assert.Equal("(N like '%\[jhjij%' ESCAPE '\'  OR N like '%хорошо%' ESCAPE '\')", mdlSQL.GetSearchCondition("[jhjij", "N"))
    End Sub

    <Fact>
    Public Sub SearchConditionRules()
        ' Words join with AND, comma groups with OR, "-" negates both variants, "*" is a wildcard.
        Assert.Equal("Code like '%1%' ESCAPE '\' AND Code like '%2%' ESCAPE '\' OR Code like '%3%' ESCAPE '\'",
                     mdlSQL.GetSearchCondition("1 2, 3", "Code"))
        ' Negation turns both layout variants into NOT LIKE and joins them with AND.
        Assert.Equal("(N not like '%a%' ESCAPE '\'  AND N not like '%ф%' ESCAPE '\')", mdlSQL.GetSearchCondition("-a", "N"))
        ' "*" becomes % and drops the surrounding %, so "1*2" must start with 1 and end with 2.
        Assert.Equal("C like '1%2' ESCAPE '\'", mdlSQL.GetSearchCondition("1*2", "C"))
        ' "_" is escaped as \_ so it matches a literal underscore.
        Assert.Equal("C like '%1\_%' ESCAPE '\'", mdlSQL.GetSearchCondition("1_", "C"))
    End Sub

    <Fact>
    Public Sub MultiFieldConditionAndFilter()
        Assert.Equal("(A like '%5%' ESCAPE '\' OR B like '%5%' ESCAPE '\')", mdlSQL.GetSearchConditionByMultyField("5", "A,B"))
        ' Whitespace-only text gives no condition at all.
        Assert.Equal("", mdlSQL.GetSearchConditionByMultyField("  ", "A,B"))
        ' Empty and Nothing parts are skipped. The result starts with a space and WHERE, ready to
        ' append.
        Assert.Equal(" WHERE a=1 AND b=2", mdlSQL.GetFilter({"a=1", "", Nothing, "b=2"}))
        Assert.Equal("", mdlSQL.GetFilter(Nothing))
    End Sub

    <Fact>
    Public Sub SqlCollectionBuildsInsertAndUpdate()
        Dim c As New SQL.classSQLCollection
        c.Add("Name", "O'Neil")
        c.Add("Qty", 2.5)
        c.Add("Made", "getdate()", True)
        c.Add("Guid", Guid.Empty)
        ' Strings get doubled apostrophes and the Double is written with a dot. The True flag
        ' inserts "getdate()" as a raw expression, and Guid.Empty becomes NULL.
        Assert.Equal("(Name, Qty, Made, Guid) VALUES('O''Neil', 2.5, getdate(), NULL)", c.InsertData())
        Assert.Equal("('O''Neil', 2.5, getdate(), NULL)", c.InsertData(True))
        ' Set replaces the value in place, and Boolean True is written as 1.
        c.Set("Qty", True)
        Assert.Equal("SET Name='O''Neil', Qty=1, Made=getdate(), Guid=NULL", c.UpdateData())
        Assert.Equal("@Name='O''Neil', @Qty=1, @Made=getdate(), @Guid=NULL", c.GetSPParameters())
        Assert.Equal(4, c.Count)
        ' Indexing is by position from 1: Name is 1 and Qty is 2.
        Assert.Equal("Qty", c(2).Name)
        Assert.Equal(True, c("Qty").Value)
    End Sub

    <Fact>
    Public Sub SqlLikeValues()
        Assert.Equal("NULL", SQL.classSQLCollection.GetSQLLikeValue(Nothing))
        Assert.Equal("dbo.fn()", SQL.classSQLCollection.GetSQLLikeValue("dbo.fn()"))
        Assert.Equal("'dbo.ru не отвечает'", SQL.classSQLCollection.GetSQLLikeValue("dbo.ru не отвечает"))
        ' Dates are written as 'yyyyMMdd HH:mm:ss'.
        Assert.Equal("'20261216 11:05:03'", SQL.classSQLCollection.GetSQLLikeValue(New Date(2026, 12, 16, 11, 5, 3)))
        Assert.Equal("-3", SQL.classSQLCollection.GetSQLLikeValue(-3L))
        Assert.Equal("'01:02:03'", SQL.classSQLCollection.GetSQLLikeValue(New TimeSpan(1, 2, 3)))
    End Sub
End Class
