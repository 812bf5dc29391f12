Imports System.Data.SqlClient

Public Class frmTaskAddReply
	''' <summary>
	''' Returns True only when the dialog closes with OK.
	''' </summary>
	Public Function SendToTask(ByVal fn As String) As Boolean
		' Store the path before ShowDialog, because btnOK_Click later reads the file's name and
		' bytes from c_file.
		c_file = fn
		Return ShowDialog() = Windows.Forms.DialogResult.OK
	End Function

	''' <summary>
	''' The fields read My.Settings when the instance is built, so Load takes the credentials on the
	''' UI thread and hands them to the worker as e.Argument.
	''' </summary>
	Private Class LoginData
		Public ReadOnly UserName As String = My.Settings.TasksUserName
		Public ReadOnly Password As String = My.Settings.TasksPassword
	End Class

	Private c_file As String = ""

	''' <summary>
	''' One connection is shared by the whole form: DoWork sets its string and opens it, and later
	''' handlers reuse it while it stays open.
	''' </summary>
	Private ReadOnly c_connection As New System.Data.SqlClient.SqlConnection("")

	''' <summary>
	''' Runs on the worker thread; e.Argument must be LoginData, and a failed Open reaches
	''' RunWorkerCompleted as e.Error.
	''' </summary>
	Private Sub wrkLogin_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles wrkLogin.DoWork
		Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder() 'строка подключения
		Dim login As LoginData = CType(e.Argument, LoginData)
		With builder
			.DataSource = My.Settings.TasksServer : .CurrentLanguage = "Russian"
			.UserID = login.UserName : .Password = login.Password
			.PersistSecurityInfo = False : .InitialCatalog = "tasks"
			.ConnectTimeout = 10
		End With
		c_connection.ConnectionString = builder.ConnectionString  'установка строки подключения

		c_connection.Open()
	End Sub

	Private Sub frmTaskAddReply_Load(sender As Object, e As EventArgs) Handles Me.Load
		' The grid stays empty until the worker finishes and RunWorkerCompleted fills it.
		wrkLogin.RunWorkerAsync(New LoginData)
	End Sub

	Private Sub wrkLogin_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wrkLogin.RunWorkerCompleted
		' On failure the grid is left unfilled and the connection unopened.
		If e.Error IsNot Nothing Then
			UI.Error(e.Error.Message, Me)
			Exit Sub
		End If
		Dim tasks As New DataTable
		' The tskID column read here is the one btnOK_Click takes from the selected row.
		Using da As New SqlDataAdapter("select tskID, tskSubject, tskAuthor, tskWorker from tasks order by tskID", c_connection)
			da.Fill(tasks)
		End Using
		grdTasks.DataSource = tasks
	End Sub

	''' <summary>
	''' Stores the file's name and content for the selected task.
	''' </summary>
	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		If grdTasks.SelectedRows.Count = 0 Then
			UI.Warning("Выберите задачу", Me)
			Exit Sub
		End If
		Dim row As Xceed.Grid.DataRow = grdTasks.SelectedRows(0)
		Using cmd As New SqlCommand("insert into taskFiles (tskID, fileName, content) values (@id, @name, @content)", c_connection)
			cmd.Parameters.AddWithValue("@id", row.Cells("tskID").Value)
			cmd.Parameters.AddWithValue("@name", IO.Path.GetFileName(c_file))
			' The whole file is loaded into memory, and a missing or locked file throws here.
			cmd.Parameters.AddWithValue("@content", IO.File.ReadAllBytes(c_file))
			cmd.ExecuteNonQuery()
		End Using
		' Setting DialogResult closes the dialog so that SendToTask returns True, which cannot
		' happen if the insert throws.
		DialogResult = Windows.Forms.DialogResult.OK
	End Sub
End Class
