' Shows a modal dialog that emails a report as a PDF attachment, with other open reports
' optionally attached as PDFs. Send fills the sender, recipient and linked-report lists from the
' given report form and then blocks in ShowDialog. The send button collects the user's choices
' into a MailParam on the UI thread. A background worker then runs DoMail, which reads the shared
' c_rep and c_title fields. The completion handler runs back on the UI thread and either closes
' the dialog or shows the error so the user can try again.
Imports DevExpress.XtraWaitForm
Imports soldaro.ui
Imports Quiksoft.EasyMail.SMTP
Imports Quiksoft.EasyMail.Parse
Imports Quiksoft.EasyMail.SMIME
Imports Quiksoft.EasyMail.SSL
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net.Mail

Partial Public Class frmSendReport

    Public Sub New()
        ' Этот вызов требуется конструктору форм Windows.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent()
    End Sub

#Region " Variables "

    ''' <summary>
    ''' Set by Send before the dialog opens; DoMail later exports this form's report from the worker
    ''' thread.
    ''' </summary>
    Private c_rep As Reporting.frmReport
    ''' <summary>
    ''' A fresh GUID per dialog instance, used as the main attachment's file name, e.g. the GUID
    ''' text followed by ".pdf".
    ''' </summary>
    Private ReadOnly c_title As String = Guid.NewGuid().ToString()

#End Region

#Region " Public "

    ''' <summary>
    ''' If there is no sender, or the receiver list is fixed but empty, this shows an error and
    ''' returns without opening the dialog.
    ''' </summary>
    Public Sub Send(ByVal reportform As Reporting.frmReport)
        c_rep = reportform
        Me.Text = "Отправить " & c_rep.Text

        'Fill Senders
        If MailSettings.DefaultSenders.Count > 0 Then
            For Each ms As MailSettings In MailSettings.DefaultSenders
                cmbSender.Items.Add(ms)
            Next
            cmbSender.SelectedIndex = 0
            ' With only one sender there is nothing to choose, so the combo is locked.
            If cmbSender.Items.Count = 1 Then
                cmbSender.Enabled = False
            End If
        Else
            UI.Error("Не настроена электронная почта для отправки печатных форм", Nothing)
            Exit Sub
        End If

        'Fill Recipients
        If c_rep.Receivers.Count > 0 Then
            For Each rc As MailSettings.MailReceiver In c_rep.Receivers
                cmbTo.Items.Add(rc)
            Next
            cmbTo.SelectedIndex = 0
            ' A fixed receiver list switches to DropDownList so no free-typed address can be
            ' entered.
            If c_rep.ReceiversFixed Then
                cmbTo.DropDownStyle = ComboBoxStyle.DropDownList
            End If
        Else
            If c_rep.ReceiversFixed Then
                UI.Error("Печатная форма может быть отправлена фиксированному списку получателей, но список получателей не сформирован.", Nothing)
                Exit Sub
            Else
                With cmbTo
                    .Enabled = True
                    .DropDownStyle = ComboBoxStyle.DropDown
                    .Text = ""
                End With
            End If
        End If

        'Fill Links
        If c_rep.AllowSendLinked Then
            Dim _fl As New List(Of Reporting.frmReport)
            If Not c_rep.MdiParent Is Nothing Then
                For Each _mw As Form In c_rep.MdiParent.MdiChildren
                    If TypeOf _mw Is Reporting.frmReport Then
                        ' The report being sent is already the main attachment, so only the other
                        ' report windows are offered as extras.
                        If Not _mw Is c_rep Then
                            _fl.Add(CType(_mw, Reporting.frmReport))
                        End If
                    End If
                Next
            End If

            txtSubject.Text = c_rep.Text
            If _fl.Count = 0 Then
                lstLinks.Hide()
                Label7.Hide()
                ' Stretches the message box down to 16 pixels above the button, e.g. button top
                ' 250 and message top 100 give height 134.
                txtMessage.Height = btnSend.Top - 16 - txtMessage.Top
                Me.Height = 306
            Else
                For Each rp As Reporting.frmReport In _fl
                    Dim _a As New AdditionalAttachment
                    With _a
                        .Title = rp.Text
                        .Report = rp.ReportControl
                    End With
                    Dim _li As ListViewItem = lstLinks.Items.Add(_a.Title)
                    _li.ImageIndex = 0
                    ' The Tag holds the attachment, and btnSend_Click reads it back for each
                    ' checked item.
                    _li.Tag = _a
                Next
            End If
        End If
        '-- Показать диалог
        Me.ShowDialog(UI.PrimaryWindow)
        ' Disposed once closed: left to the finalizer, Mono lays out this form on the finalizer
        ' thread when the message box it owned is collected.
        Dispose()
    End Sub

#End Region

#Region " Mail Proc "

    Private Class AdditionalAttachment

        Public Property Title As String = ""
        Public Property Report As ReportDocument

    End Class

    Private Class MailParam

        Public Receiver As String
        Public ReceiverName As String
        Public Subject As String
        Public Message As String
        Public Sett As MailSettings
        Public ReadOnly Atts As New List(Of AdditionalAttachment)

    End Class

    ''' <summary>
    ''' Encodes with the system default code page, converts those bytes to UTF-8 and decodes them as
    ''' UTF-8.
    ''' </summary>
    Private Function ToUTF(ByVal src As String) As String

        Dim bin As Byte() = System.Text.Encoding.Default.GetBytes(src)
        Dim bout As Byte() = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.UTF8, bin)
        Return System.Text.Encoding.UTF8.GetString(bout)

    End Function

    Private Sub DoMail(ByVal mp As MailParam)

        Quiksoft.EasyMail.Parse.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.SMTP.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.SSL.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
        Quiksoft.EasyMail.SMIME.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"


        Dim smimeobj As New Quiksoft.EasyMail.SMIME.SMIME
        Dim store As New CertificateStore("MY", StoreType.WindowsStore, StoreLocations.CurrentUser)
        Dim cert As Quiksoft.EasyMail.SMIME.Certificate = store.FindCertificate(mp.Sett.Login)
        Dim enc As Object = Nothing
        ' The message is signed only if the current user's personal store has a certificate
        ' matching the sender login; otherwise it goes unsigned.
        If Not cert Is Nothing Then enc = smimeobj.GetSMIMEEncoder(New SignatureCollection(cert))
        '-- Письмо
        Dim message As New Quiksoft.EasyMail.SMTP.EmailMessage
        With message
            .From = New Quiksoft.EasyMail.SMTP.Address(mp.Sett.Login, mp.Sett.UserName)
            If mp.ReceiverName = "" Then
                .Recipients.Add(mp.Receiver)
            Else
                .Recipients.Add(mp.Receiver, mp.ReceiverName)
            End If
            .Subject = mp.Subject
            .BodyParts.Add(ToUTF(mp.Message), BodyPartFormat.HTML)
        End With
        If Not enc Is Nothing Then message.SMIME = enc
        message.From.Name = mp.Sett.UserName

        Dim smtpobj As New Quiksoft.EasyMail.SMTP.SMTP

        ' The main report is exported to PDF on the worker thread.
        Dim stm As IO.Stream = c_rep.ReportControl.ExportToStream(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat)
        message.Attachments.Add(stm, c_title & ".pdf")

        For Each att As AdditionalAttachment In mp.Atts
            stm = att.Report.ExportToStream(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat)
            message.Attachments.Add(stm, att.Title & ".pdf")
        Next

        '-- Сервер
        Dim server As New SMTPServer(mp.Sett.Server, mp.Sett.Port)
        With server
            .Account = mp.Sett.Login
            .Password = mp.Sett.Password
            .AuthMode = SMTPAuthMode.Login
        End With
        '-- Подключение
        With smtpobj
            .SMTPServers.Add(server)
            If mp.Sett.UseSSL Then
                Dim ss As New Quiksoft.EasyMail.SSL.SSL
                .Connect(ss.GetInterface)
            Else
                .Connect()
            End If
            ' Any connect or send failure is thrown out of DoMail and reaches RunWorkerCompleted
            ' as e.Error.
            .Send(message)
            .Disconnect()
        End With

    End Sub

    Private Sub wrkSend_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles wrkSend.DoWork
        ' Runs on the worker thread, so DoMail must not touch controls.
        DoMail(CType(e.Argument, MailParam))
    End Sub

    Private Sub wrkSend_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wrkSend.RunWorkerCompleted
        If e.[Error] Is Nothing Then
            UI.Alert("Сообщение отправлено", Nothing)
            ' Setting DialogResult and closing ends ShowDialog inside Send.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            UI.Error(String.Format("Ошибка при отправке сообщения: {0}", e.[Error].Message), Nothing)
            ' Hiding the progress panel gives the form back to the user for another attempt.
            pnlProgress.Visible = False
        End If
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        If cmbSender.SelectedItem Is Nothing Then
            UI.Warning("Не выбран отправитель сообщения", Nothing)
            Exit Sub
        End If
        Dim mailsett As MailSettings = CType(cmbSender.SelectedItem, MailSettings)
        ' The template's %body% placeholder is replaced with the message text, with each CRLF
        ' turned into a line break, e.g. "a" CRLF "b" becomes "a<br />b".
        Dim message As String = mailsett.Template.Replace("%body%", Join(Split(txtMessage.Text, ControlChars.CrLf), "<br />"))
        Dim sign As String = mailsett.Sign
        sign = Join(Split(sign, ControlChars.CrLf), "<br />")
        message = Replace(message, "%sign%", sign)

        '-- Получатель
        Dim mp As New MailParam
        With mp
            .Subject = txtSubject.Text
            ' A receiver picked from the list supplies both name and address. Typed text must
            ' instead parse as a mail address, and only its address part is kept, with no name.
            If Not cmbTo.SelectedItem Is Nothing AndAlso TypeOf cmbTo.SelectedItem Is MailSettings.MailReceiver Then
                With CType(cmbTo.SelectedItem, MailSettings.MailReceiver)
                    mp.ReceiverName = .Name
                    mp.Receiver = .Address
                End With
            Else
                .ReceiverName = ""
                Try
                    Dim mailadr As New MailAddress(cmbTo.Text.Trim)
                    .Receiver = mailadr.Address
                Catch ex As Exception
                    UI.Error("Не верный адрес получателя", Nothing)
                    Exit Sub
                End Try
            End If
            .Message = message
            .Sett = mailsett
            For Each li As ListViewItem In lstLinks.CheckedItems
                .Atts.Add(CType(li.Tag, AdditionalAttachment))
            Next
        End With
        ' The panel fills the form and covers the inputs while the worker runs.
        pnlProgress.Dock = DockStyle.Fill
        pnlProgress.Show()
        wrkSend.RunWorkerAsync(mp)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub cmbTo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTo.SelectedValueChanged
        If Not cmbTo.SelectedItem Is Nothing AndAlso TypeOf cmbTo.SelectedItem Is MailSettings.MailReceiver Then
            With CType(cmbTo.SelectedItem, MailSettings.MailReceiver)
                ' A list receiver shows its ToString text as the tooltip; typed text clears it.
                tip.SetToolTip(cmbTo, .ToString)
            End With
        Else
            tip.SetToolTip(cmbTo, "")
        End If
    End Sub

#End Region

End Class
