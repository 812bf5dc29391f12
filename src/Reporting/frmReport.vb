Imports CrystalDecisions.CrystalReports.Engine

Namespace Reporting
''' <summary>
''' A report window: loads a report through frmBuilding with the session's logon, shows it, and
''' sends it by mail through frmSendReport.
''' </summary>
Public Class frmReport

    Public Class ReportSettings
        Public Class ReportParams
            Public Property Name As String
            Public Property Value As Object
            Public Sub New(ByVal name As String, ByVal value As Object)
                Me.Name = name
                Me.Value = value
            End Sub
        End Class

        Public Property Server As String = ""
        Public Property Database As String = ""
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property FileName As String = ""
        Public Property Params As New List(Of ReportParams)
    End Class

    Public Property ReportControl As ReportDocument
    Public Property Receivers As New List(Of MailSettings.MailReceiver)
    Public Property ReceiversFixed As Boolean = False
    Public Property AllowSendLinked As Boolean = True

    ''' <summary>
    ''' Opens the report file with the session's logon and the parameters, or returns Nothing when
    ''' it could not be loaded (frmBuilding has shown why).
    ''' </summary>
    Public Shared Function OpenReport(ByVal session As Session, ByVal fileName As String, ByVal params As ParamCollection) As frmReport
        Dim rs As New ReportSettings With {.FileName = fileName}
        rs.Params.AddRange(params.Values)
        session.AuthorizeReport(rs)
        Dim rd As New ReportDocument
        Dim b As New frmBuilding
        b.LoadReportAsync(rd, rs)
        If b.DialogResult <> DialogResult.OK Then Return Nothing

        Dim f As New frmReport With {.ReportControl = rd, .Text = IO.Path.GetFileNameWithoutExtension(rs.FileName)}
        f.viewer.ReportSource = rd
        PrintingModule.OnReportNewForm(f)
        f.Show()
        Return f
    End Function

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        Dim s As New frmSendReport
        s.Send(Me)
    End Sub
End Class
End Namespace
