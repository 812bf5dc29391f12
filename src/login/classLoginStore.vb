Imports System.IO
Imports System.Xml

Namespace login
''' <summary>
''' The stored connection profiles: an XML file in the user's application-data folder, loaded when
''' the store is created.
''' </summary>
Public Class classLoginStore
    Inherits List(Of classLoginData)

    ''' <summary>
    ''' Each Windows user gets their own file, under a fixed subfolder of the roaming
    ''' application-data folder; Save and the constructor both use this path.
    ''' </summary>
    Public Shared ReadOnly Property FileName As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "soldaro.services", "logins.xml")
        End Get
    End Property

    ''' <summary>
    ''' A missing file leaves the store empty. A malformed file fails in Load, and a login element
    ''' without a valid key attribute fails in the Guid constructor, because GetAttribute gives an
    ''' empty string for an absent attribute. Either error reaches the caller with a partly filled
    ''' list. Other absent attributes simply load as empty strings.
    ''' </summary>
    Public Sub New()
        If Not File.Exists(FileName) Then Exit Sub
        Dim xd As New XmlDocument
        xd.Load(FileName)
        For Each x As XmlElement In xd.DocumentElement.SelectNodes("login")
            Add(New classLoginData With {.Key = New Guid(x.GetAttribute("key")), .Name = x.GetAttribute("name"),
                .Server = x.GetAttribute("server"), .Login = x.GetAttribute("user"),
                .Password = x.GetAttribute("password"), .Database = x.GetAttribute("database")})
        Next
    End Sub

    ''' <summary>
    ''' True when the file exists and is read-only.
    ''' </summary>
    Public ReadOnly Property [ReadOnly] As Boolean
        Get
            ' The attribute flags are masked with ReadOnly, so other flags such as Hidden or
            ' Archive do not affect the result.
            Return File.Exists(FileName) AndAlso (File.GetAttributes(FileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
        End Get
    End Property

    ''' <summary>
    ''' The whole file is rebuilt from the list in list order on every call, so entries removed from
    ''' the list disappear from the file and a reload returns them in the same order.
    ''' </summary>
    Public Sub Save()
        Dim xd As New XmlDocument
        xd.LoadXml("<logins />")
        For Each ld As classLoginData In Me
            Dim x = xd.CreateElement("login")
            x.SetAttribute("key", ld.Key.ToString)
            x.SetAttribute("name", ld.Name)
            x.SetAttribute("server", ld.Server)
            x.SetAttribute("user", ld.Login)
            x.SetAttribute("password", ld.Password)
            x.SetAttribute("database", ld.Database)
            xd.DocumentElement.AppendChild(x)
        Next
        ' Creating the folder first lets the first save succeed when the folder does not exist
        ' yet; CreateDirectory does nothing when it is already there.
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        xd.Save(FileName)
    End Sub
End Class
End Namespace
