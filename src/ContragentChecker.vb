' Checks a list of taxpayer INN/KPP pairs against a remote registry service in one batch and
' records a status code for each pair. Callers add pairs with AddItem, then call Check, which
' sends every pair as an XML request and writes each reply's status back onto the matching
' CheckItem. CheckSingle wraps that sequence for one pair. The raw reply text stays in LastAnswer
' after each call.
Imports System.Net
Imports System.Xml

Public Class ContragentChecker
    ''' <summary>
    ''' Items in the order they were added. Check matches reply elements back to them by their INN
    ''' and KPP values.
    ''' </summary>
    Private ReadOnly c_items As New List(Of CheckItem)
    ''' <summary>
    ''' Raw text of the most recent reply. It is empty until Check first runs.
    ''' </summary>
    Private c_last As String = ""

    ''' <summary>
    ''' Status is -1 ("no data") from construction until Check sets it from the reply's st
    ''' attribute.
    ''' </summary>
    Public Class CheckItem
        Public Property INN As String
        Public Property KPP As String
        Public Sub New()
            Status = -1
        End Sub
        Public Sub New(ByVal i As String, ByVal k As String)
            Status = -1
            INN = i
            KPP = k
        End Sub
        Public Property Status As Integer
        Public ReadOnly Property IsProblem As Boolean
            Get
                ' Only codes 0 and 2 count as not a problem, so -1 (never checked) and 99 (unknown
                ' reply) both report a problem.
                Return Not {0, 2}.Contains(Status)
            End Get
        End Property
        Public ReadOnly Property StatusDescription As String
            Get
                Return GetDescription(Status)
            End Get
        End Property
    End Class
    
    
    ''' <summary>
    ''' Codes -1 to 12 have their own text. Any other code, including the 99 that Check stores for a
    ''' "?" reply, gets the Case Else text.
    ''' </summary>
    Public Shared Function GetDescription(ByVal statusid As Integer) As String
        Select Case statusid
            Case -1
                Return "Нет данных"
            Case 0
                Return "Налогоплательщик зарегистрирован в ЕГРН и имеет статус действующего"
            Case 1
                Return "Налогоплательщик зарегистрирован в ЕГРН, но не имеет статус действующего"
            Case 2
                Return "Налогоплательщик зарегистрирован в ЕГРН"
            Case 3
                Return "Налогоплательщик с указанным ИНН зарегистрирован в ЕГРН, КПП не соответствует ИНН или не указан"
            Case 4
                Return "Налогоплательщик с указанным ИНН не зарегистрирован в ЕГРН"
            Case 5
                Return "Некорректный ИНН"
            Case 6
                Return "Недопустимое количество символов ИНН"
            Case 7
                Return "Недопустимое количество символов КПП"
            Case 8
                Return "Недопустимые символы в ИНН"
            Case 9
                Return "Недопустимые символы в КПП"
            Case 10
                Return "КПП не должен использоваться при проверке ИП"
            Case 11
                Return "Некорректный формат даты"
            Case 12
                Return "Некорректная дата (ранее 01.01.1991 или позднее текущей даты)"
            Case Else
                Return "Ошибка проверки"
        End Select
    End Function
    
    Public Sub AddItem(ByVal inn As String, ByVal kpp As String)
        c_items.Add(New CheckItem(inn, kpp))
    End Sub

    Public ReadOnly Property CheckItems As List(Of CheckItem)
        Get
            Return c_items
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first match. If a pair was added twice, only the first copy
    ''' ever receives a status. VB string equality treats Nothing and "" as equal.
    ''' </summary>
    Private Function GetElement(ByVal inn As String, ByVal kpp As String) As CheckItem
        For Each itm In c_items
            If itm.INN = inn And itm.KPP = kpp Then Return itm
        Next
        Return Nothing
    End Function
    Public ReadOnly Property LastAnswer As String
        Get
            Return c_last
        End Get
    End Property
    Public Function Check() As Boolean
        ' With no items, no request is sent and nothing changes.
        If CheckItems.Count = 0 Then Return False
        Dim xd As New XmlDocument
        ' Clearing the resolver also covers the later LoadXml of the reply, because the same
        ' document object is reused.
        xd.XmlResolver = Nothing
        xd.LoadXml("<data />")
        For Each itm In c_items
            Dim xitem = xd.CreateElement("item")
            xitem.SetAttribute("inn", itm.INN)
            xitem.SetAttribute("kpp", itm.KPP)
            xd.Item("data").AppendChild(xitem)
        Next
        Dim wclient As New WebClient
        Dim data = xd.OuterXml

        ' The request body is the serialized <data><item inn kpp/>…</data> document, encoded with
        ' the system default code page. The reply is decoded with that same code page.
        Dim ans = wclient.UploadData("http://nalog.example/pos/client/nalogcheck.php?includeall=1", System.Text.Encoding.Default.GetBytes(data))
        ' The reply is stored before parsing, so LastAnswer holds it even if parsing or matching
        ' throws below.
        c_last = System.Text.Encoding.Default.GetString(ans)

        xd.LoadXml(c_last)
        ' The reply must have a data root whose item children echo inn and kpp and add an st code.
        For Each xitem As XmlElement In xd.Item("data").ChildNodes

            Dim itm = GetElement(xitem.GetAttribute("inn"), xitem.GetAttribute("kpp"))
            ' An unmatched reply item stops processing. Items handled before it keep their new
            ' status.
            If itm Is Nothing Then Throw New Exception("Не найден элемент проверки")
            If xitem.GetAttribute("st") = "?" Then
                itm.Status = 99
            Else
                ' The attribute is converted implicitly to Integer, so any non-numeric value other
                ' than "?" throws.
                itm.Status = xitem.GetAttribute("st")
            End If
        Next
        Return True
    End Function

  
    ''' <summary>
    ''' Uses a fresh checker each time and returns its only item with the status filled in.
    ''' </summary>
    Public Shared Function CheckSingle(ByVal inn As String, ByVal kpp As String) As CheckItem
        Dim checker As New soldaro.services.ContragentChecker
        checker.AddItem(inn, kpp)
        If checker.Check Then
            Return checker.CheckItems(0)
        Else
            Return Nothing
        End If
    End Function
End Class
