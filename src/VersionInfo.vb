''' <summary>
''' Holds an application identifier string and an integer version number.
''' </summary>
Public Class VersionInfo
    Public appID As String = "YOUR_APP_ID"
    Public appVersion As Integer = 2432
End Class
