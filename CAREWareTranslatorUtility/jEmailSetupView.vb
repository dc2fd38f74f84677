''' <summary>
''' A settings view for outgoing email that edits a jEmailSetup object through text boxes, check
''' boxes and a recipient list view. The controls are the working copy: each read of Setup copies
''' the control values back into the stored object, and SetValues does the reverse when the object
''' is assigned or the view loads. Recipient add and remove go through Setup, so the stored list is
''' rebuilt from the list view before it is changed. Then LoadListview redraws the list view from
''' that list. The test send builds its message straight from the controls, with a fixed port.
''' </summary>
Public Class jEmailSetupView
    Private mSetup As jEmailSetup = Nothing
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mSetup = New jEmailSetup
    End Sub
    Public Sub New(ByRef pSetup As jEmailSetup)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mSetup = pSetup
    End Sub
    ''' <summary>
    ''' Outside design mode, every read overwrites the stored server, credential, SSL and sender
    ''' values from the controls. It also replaces RecipientList with a new ArrayList holding the
    ''' list view's texts, so reading Setup discards any change made to the object but not yet shown
    ''' in the controls.
    ''' </summary>
    Public Property Setup() As jEmailSetup
        Get
            If Not Me.DesignMode Then
                If IsNothing(mSetup) Then mSetup = New jEmailSetup
                Dim aList As New ArrayList
                For Each aniListItem As ListViewItem In ListView1.Items
                    aList.Add(aniListItem.Text)
                Next
                With mSetup
                    .ServerAddress = txtServer.Text
                    .RequiresAuthentication = chkAuthentication.Checked
                    .UserName = txtUserName.Text
                    .Password = txtPassword.Text
                    .RecipientList = aList
                    .RequiresSSL = chkUseSSL.Checked
                    .FromEmail = txtFromEmail.Text
                End With
            End If
            Return mSetup
        End Get
        Set(value As jEmailSetup)
            mSetup = value
            If IsNothing(mSetup) Then mSetup = New jEmailSetup
            SetValues()
        End Set
    End Property

    Private Sub Form3_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then SetValues()
    End Sub

    ''' <summary>
    ''' Credential fields stay editable only while authentication is ticked; SetValues triggers this
    ''' as well when it changes the box.
    ''' </summary>
    Private Sub chkAuthentication_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAuthentication.CheckedChanged
        Try
            txtUserName.Enabled = chkAuthentication.Checked
            txtPassword.Enabled = chkAuthentication.Checked
        Catch ex As Exception
            MsgBox("Error in check-changed:" & ex.Message)
        End Try
    End Sub

    Private Sub btnAddRecipient_Click(sender As System.Object, e As System.EventArgs) Handles btnAddRecipient.Click
        Try
            If txtRecipient.Text.Trim <> "" Then
                Dim aMail As New System.Net.Mail.MailAddress(txtRecipient.Text.Trim) 'validate this is a valid email address
                Setup.RecipientList.Add(aMail.Address)                               'add to recipient list
                txtRecipient.Text = ""
                LoadListview()
            End If
        Catch ex As Exception
            MsgBox("Error adding recipient:" & ex.Message)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            ' Only the first selected entry is removed, even when several are selected.
            If ListView1.SelectedItems.Count > 0 Then
                Dim sRecipient As String = ListView1.SelectedItems(0).Text
                Setup.RemoveRecipient(sRecipient)
                LoadListview()
            End If
        Catch ex As Exception
            MsgBox("Error removing recipient:" & ex.Message)
        End Try
    End Sub
    Private Sub btnSendTest_Click(sender As System.Object, e As System.EventArgs) Handles btnSendTest.Click
        Try
            Using objMessage As New System.Net.Mail.MailMessage
                objMessage.Subject = "CAREWare test email"
                objMessage.Body = "This is a test email from the DTM. This email address is configured correctly."
                ' An invalid stored recipient throws here and is reported by the outer handler;
                ' leaving early inside the Using blocks still disposes the message.
                For Each sTo As String In Setup.RecipientList
                    objMessage.To.Add(New Net.Mail.MailAddress(sTo))
                Next
                Try
                    objMessage.From = New Net.Mail.MailAddress(txtFromEmail.Text)
                Catch ex As Exception
                    MsgBox("From email is not in a valid email format")
                    txtFromEmail.Focus()
                    Exit Sub
                End Try
                Using mySMTP As New System.Net.Mail.SmtpClient
                    mySMTP.Host = txtServer.Text
                    mySMTP.EnableSsl = chkUseSSL.Checked
                    mySMTP.UseDefaultCredentials = False           '--- We must provide credentials for using SSL with MAILGUN
                    mySMTP.Port = 587                              '--- MAILGUN uses port 587 and does not seem to provide SMTP on port 25 as expected
                    ' Credentials are attached only when authentication is ticked; otherwise the
                    ' send goes out with none, because default credentials are switched off.
                    If chkAuthentication.Checked Then
                        mySMTP.Credentials = New System.Net.NetworkCredential(txtUserName.Text, txtPassword.Text)
                    End If
                    mySMTP.Send(objMessage)
                End Using
            End Using
            MsgBox("Test email successfully sent")
        Catch ex As Exception
            Dim sMsg As String = ex.Message
            ' The inner exception is appended because the outer SMTP message often lacks the
            ' underlying cause.
            If Not IsNothing(ex.InnerException) Then
                sMsg &= vbCrLf & ex.InnerException.Message
            End If
            MsgBox("Email test error: " & sMsg)
        End Try
    End Sub

    Public Sub SetValues()
        txtServer.Text = mSetup.ServerAddress
        chkAuthentication.Checked = mSetup.RequiresAuthentication
        txtUserName.Text = mSetup.UserName
        txtPassword.Text = mSetup.Password
        chkUseSSL.Checked = mSetup.RequiresSSL
        txtFromEmail.Text = mSetup.FromEmail
        LoadListview()

    End Sub
    ''' <summary>
    ''' Reads mSetup directly rather than Setup, so redrawing does not first copy the list view back
    ''' over the list being shown.
    ''' </summary>
    Public Sub LoadListview()
        ListView1.Items.Clear()
        For Each sEntry As String In mSetup.RecipientList
            Dim aniListItem As New ListViewItem(sEntry)
            ListView1.Items.Add(aniListItem)
        Next
        ListView1.Refresh()
    End Sub
    Public Function RecipientString() As String
        ' Goes through Setup so the string reflects the current control values.
        Return Setup.GetRecipientString()
    End Function
End Class
