' Lets report forms be announced through a module-level event that code in the assembly raises
' with OnReportNewForm, and gathers report parameters: Add wraps each name and value in a
' ReportParams and appends it, so Values keeps insertion order and duplicates.
Imports System.Collections.Generic
Imports soldaro.ui.cr

Public Module PrintingModule
	Public Delegate Sub ReportNewFormEventHandler(ByVal f As Reporting.frmReport)
	Public Event ReportNewForm As ReportNewFormEventHandler
	Friend Sub OnReportNewForm(ByVal f As Reporting.frmReport)
		RaiseEvent ReportNewForm(f)
	End Sub
End Module

Public Class ParamCollection
    Private _values As New List(Of Reporting.frmReport.ReportSettings.ReportParams)
    Friend ReadOnly Property Values() As List(Of Reporting.frmReport.ReportSettings.ReportParams)
        Get
            Return _values
        End Get
    End Property
    Public Sub Add(ByVal name As String, ByVal value As Object)
        _values.Add(New Reporting.frmReport.ReportSettings.ReportParams(name, value))
    End Sub
End Class
