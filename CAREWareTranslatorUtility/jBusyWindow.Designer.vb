Partial Class jBusyWindow
    Inherits ScreenGrabForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblDots As System.Windows.Forms.Label

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblDots = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(8, 16)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(192, 32)
        Me.lblMessage.TabIndex = 14
        Me.lblMessage.Text = "Working"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'lblDots
        '
        Me.lblDots.Location = New System.Drawing.Point(48, 48)
        Me.lblDots.Name = "lblDots"
        Me.lblDots.Size = New System.Drawing.Size(112, 16)
        Me.lblDots.TabIndex = 15
        Me.lblDots.Text = "."
        Me.lblDots.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'jBusyWindow
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(202, 88)
        Me.Controls.Add(Me.lblDots)
        Me.Controls.Add(Me.lblMessage)
        Me.Name = "jBusyWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Busy"
        Me.ResumeLayout(False)

    End Sub

End Class
