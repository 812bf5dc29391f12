Namespace login
''' <summary>
''' Signs a session in over the stored profiles; Add and Edit go through frmAddServer.
''' </summary>
Public Class frmLogin
    ''' <summary>
    ''' Set by LoginForm before the dialog is shown; every handler below reads its LoginStore or
    ''' signs it in.
    ''' </summary>
    Private c_Session As Session

    ''' <summary>
    ''' The result is OK only when btnLogin_Click signed the session in. Closing the dialog any
    ''' other way returns the result ShowDialog gives for a closed modal form. allowEdit only
    ''' enables or disables the Add and Edit buttons.
    ''' </summary>
    Public Function LoginForm(ByVal Session As Session, ByVal allowEdit As Boolean) As DialogResult
        c_Session = Session
        btnAdd.Enabled = allowEdit
        btnEdit.Enabled = allowEdit
        FillProfiles()
        ' Disposed once closed: left to the finalizer, Mono lays out this form on the finalizer
        ' thread when a message box it owned is collected.
        LoginForm = ShowDialog()
        ' The form is disposed here, so each sign-in needs a new frmLogin instance.
        Dispose()
    End Function

    ''' <summary>
    ''' Rebuilds the list after an add or edit. It keeps the previous selection when that same item
    ''' is still in the store, and otherwise selects the first profile. With an empty store nothing
    ''' is selected.
    ''' </summary>
    Private Sub FillProfiles()
        Dim sel = lstProfiles.SelectedItem
        lstProfiles.Items.Clear()
        For Each ld As classLoginData In c_Session.LoginStore
            lstProfiles.Items.Add(ld)
        Next
        If sel IsNot Nothing AndAlso lstProfiles.Items.Contains(sel) Then
            lstProfiles.SelectedItem = sel
        ElseIf lstProfiles.Items.Count > 0 Then
            lstProfiles.SelectedIndex = 0
        End If
    End Sub

    Private Sub lstProfiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstProfiles.SelectedIndexChanged
        Dim ld = TryCast(lstProfiles.SelectedItem, classLoginData)
        ' The box is only filled from the profile. The user may type another password, and
        ' btnLogin_Click uses the box text, not the stored one, without saving it back.
        txtPassword.Text = If(ld Is Nothing, "", ld.Password)
    End Sub

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim ld = TryCast(lstProfiles.SelectedItem, classLoginData)
        If ld Is Nothing Then
            MsgBox("Выберите подключение", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' On failure the dialog stays open so another profile or password can be tried. The
        ' message shows LastException's text, or nothing after the colon when the session recorded
        ' none.
        If c_Session.Login(ld.Server, ld.Login, txtPassword.Text, ld.Database) Then
            DialogResult = DialogResult.OK
            Close()
        Else
            MsgBox("Не удалось подключиться: " & If(c_Session.LastException Is Nothing, "", c_Session.LastException.Message), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        ' The list is refilled only when frmAddServer returns OK, so a cancelled add leaves it and
        ' its selection untouched.
        If New frmAddServer().AddConnection(c_Session, Me) = DialogResult.OK Then FillProfiles()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        Dim ld = TryCast(lstProfiles.SelectedItem, classLoginData)
        If ld Is Nothing Then Exit Sub
        ' Refilling after an edit keeps the same item selected, since FillProfiles restores a
        ' selection that is still in the store.
        If New frmAddServer().EditConnection(c_Session, ld) = DialogResult.OK Then FillProfiles()
    End Sub
End Class
End Namespace
