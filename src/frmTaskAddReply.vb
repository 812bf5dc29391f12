Imports System.Data.SqlClient

Public Class frmTaskAddReply
	''' <summary>
	''' Returns True only when the dialog closes with OK.
	''' </summary>
	Public Function SendToTask(ByVal fn As String) As Boolean
		c_file = fn
		Return ShowDialog() = Windows.Forms.DialogResult.OK
	End Function

	Private Class LoginData
		Public ReadOnly UserName As String = ""
		Public ReadOnly Password As String = ""
	End Class

	Private c_file As String = ""

	Private ReadOnly c_connection As New System.Data.SqlClient.SqlConnection("")

	''' <summary>
	''' Runs on the worker thread; e.Argument must be LoginData, and a failed Open reaches
	''' RunWorkerCompleted as e.Error.
	''' </summary>
	Private Sub wrkLogin_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles wrkLogin.DoWork
		Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder() 'строка подключения
		Dim login As LoginData = CType(e.Argument, LoginData)
		With builder
			.DataSource = "192.168.0.2" : .CurrentLanguage = "Russian"
			.UserID = login.UserName : .Password = login.Password
			.PersistSecurityInfo = False : .InitialCatalog = "tasks"
			.ConnectTimeout = 10
		End With
		c_connection.ConnectionString = builder.ConnectionString  'установка строки подключения

		c_connection.Open()
	End Sub

End Class
