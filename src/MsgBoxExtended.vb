''' <summary>
''' Shows a message form with a prompt, a description, an optional image and a list of option
''' controls. It returns whatever the form's GetRes yields.
''' </summary>
Public Module MsgBoxExtended

    Private Sub AddVariant(ByVal f As soldaro.services.MsgBoxExUI.frmMsgBoxEx, ByVal i As String)
        Dim ctrl As New ctrlVariation
        ' Splits at the first CRLF only: "Save\r\nKeep changes" gives title "Save" and description
        ' "Keep changes". Text without CRLF gets an empty description.
        Dim st() = Split(i, vbCrLf, 2)
        With ctrl
            .Title = st(0)
            If st.Length > 1 Then
                .Description = st(1)
            Else
                .Description = ""
            End If
            .BringToFront()
            .Refresh()
        End With
        f.vars.Controls.Add(ctrl)
    End Sub

    <DebuggerNonUserCode()> _
    Public Function MsgBoxEx(ByVal Prompt As String, ByVal Description As String, ByVal Image As Image, ByVal Title As String, ByVal ParamArray variations() As Object) As Object
        Dim frm As New soldaro.services.MsgBoxExUI.frmMsgBoxEx
        frm.SuspendLayout()
        For Each p In variations
            ' Array arguments are flattened one level, so each element of a passed array becomes
            ' its own option.
            If TypeOf p Is Array Then
                For Each i As String In DirectCast(p, IEnumerable)
                    AddVariant(frm, i)
                Next
            Else
                AddVariant(frm, p)
            End If
        Next
        With frm
            .Label1.Text = Prompt
            .Label2.Text = Description
            .Label2.MaximumSize = New Size(.Panel1.Width, 200)
            ' Places the option list directly under the description label.
            .vars.Top = .Label2.Top + .Label2.Height
            ' An empty or missing title falls back to the application's product name.
            If Title <> "" And Title <> Nothing Then
                .Text = Title
            Else
                .Text = Application.ProductName
            End If
            If Not Image Is Nothing Then
                .picIm.Image = Image
            End If
        End With
        frm.ResumeLayout(True)
        ' The form is disposed once its result has been read.
        MsgBoxEx = frm.GetRes
        frm.Dispose()
    End Function

End Module
