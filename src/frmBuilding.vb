' Loads a Crystal report on a background worker while this form is shown modally. The worker
' applies database logon to the report and its subreports, then sets parameters. When the worker
' finishes, the form closes with OK. On error it passes the exception to mdlError.RaiseDebugger
' first and closes with Cancel.
Imports System.ComponentModel
Imports Crystal = CrystalDecisions.CrystalReports.Engine
Imports cshared = CrystalDecisions.Shared

Public Class frmBuilding

    Private Class ActionData
        Public rep As Crystal.ReportDocument
        Public sett As soldaro.services.Reporting.frmReport.ReportSettings
    End Class

    Public Sub LoadReportAsync(ByRef rd As Crystal.ReportDocument, rs As soldaro.services.Reporting.frmReport.ReportSettings)
        Dim data As New frmBuilding.ActionData
        With data
            .rep = rd
            .sett = rs
        End With
        ' The worker starts before ShowDialog, so the caller stays blocked until the completion
        ' handler closes the dialog.
        wrkDo.RunWorkerAsync(data)
        ShowDialog()
    End Sub

    Private Sub wrkDo_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles wrkDo.DoWork
        Dim data As frmBuilding.ActionData = CType(e.Argument, frmBuilding.ActionData)
        Dim mylogonInfo As New cshared.TableLogOnInfo
        With mylogonInfo.ConnectionInfo
            .AllowCustomConnection = True
            .Type = cshared.ConnectionInfoType.CRQE
            .DatabaseName = data.sett.Database
            .Password = data.sett.Password
            .UserID = data.sett.Username
            .ServerName = data.sett.Server
        End With
        With data.rep
            ' A ".\" prefix becomes the application base directory, e.g. ".\Forms\inv.rpt"
            ' resolves beside the executable. The result is written back into the settings.
            data.sett.FileName = data.sett.FileName.Replace(".\", System.AppDomain.CurrentDomain.BaseDirectory)
            Try
                .Load(data.sett.FileName, CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
            Catch ex As Exception
                ' Adds the file name to the error; the exception reaches the completion handler
                ' through e.Error.
                Throw New Exception(String.Format("Ошибка при загрузке печатной формы {0}: {1} Проверьте доступность файла печатной формы.", data.sett.FileName, ex.Message), ex)
            End Try

            .SetDatabaseLogon(data.sett.Username, data.sett.Password, data.sett.Server, data.sett.Database)
            For Each t As Crystal.Table In .Database.Tables
                t.ApplyLogOnInfo(mylogonInfo)
            Next
            ' Subreports have their own table lists, so logon must be applied to them separately.
            For Each sect As Crystal.ReportDocument In .Subreports
                For Each t As Crystal.Table In sect.Database.Tables
                    t.ApplyLogOnInfo(mylogonInfo)
                Next
            Next
        End With

        ' Parameters are set by name after loading and logon.
        For Each par As soldaro.services.Reporting.frmReport.ReportSettings.ReportParams In data.sett.Params
            data.rep.SetParameterValue(par.Name, par.Value)
        Next
    End Sub

    ''' <summary>
    ''' Any exception from DoWork arrives here as e.Error, not at the caller of LoadReportAsync.
    ''' </summary>
    Private Sub wrkDo_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wrkDo.RunWorkerCompleted
        If e.Error Is Nothing Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Else
            mdlError.RaiseDebugger(e.Error)
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub
End Class
