<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Splitter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtDelimiter = New System.Windows.Forms.TextBox()
        Me.cmbElementPos = New System.Windows.Forms.ComboBox()
        Me.cmbFieldPos = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CancleBtn = New System.Windows.Forms.Button()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtDelimiter
        '
        Me.txtDelimiter.Location = New System.Drawing.Point(148, 45)
        Me.txtDelimiter.Name = "txtDelimiter"
        Me.txtDelimiter.Size = New System.Drawing.Size(45, 20)
        Me.txtDelimiter.TabIndex = 2
        '
        'cmbElementPos
        '
        Me.cmbElementPos.FormattingEnabled = True
        Me.cmbElementPos.Items.AddRange(New Object() {"First", "Last", "2nd", "3rd", "4th", "5th"})
        Me.cmbElementPos.Location = New System.Drawing.Point(208, 46)
        Me.cmbElementPos.Name = "cmbElementPos"
        Me.cmbElementPos.Size = New System.Drawing.Size(121, 21)
        Me.cmbElementPos.TabIndex = 3
        '
        'cmbFieldPos
        '
        Me.cmbFieldPos.FormattingEnabled = True
        Me.cmbFieldPos.Location = New System.Drawing.Point(12, 46)
        Me.cmbFieldPos.Name = "cmbFieldPos"
        Me.cmbFieldPos.Size = New System.Drawing.Size(121, 21)
        Me.cmbFieldPos.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Field:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(205, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Element Position:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(145, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Delimiter:"
        '
        'CancleBtn
        '
        Me.CancleBtn.Location = New System.Drawing.Point(254, 83)
        Me.CancleBtn.Name = "CancleBtn"
        Me.CancleBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancleBtn.TabIndex = 5
        Me.CancleBtn.Text = "Cancel"
        Me.CancleBtn.UseVisualStyleBackColor = True
        '
        'OkBtn
        '
        Me.OkBtn.Location = New System.Drawing.Point(172, 83)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.Size = New System.Drawing.Size(75, 23)
        Me.OkBtn.TabIndex = 4
        Me.OkBtn.Text = "Ok"
        Me.OkBtn.UseVisualStyleBackColor = True
        '
        'Spliter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(345, 118)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.CancleBtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbFieldPos)
        Me.Controls.Add(Me.cmbElementPos)
        Me.Controls.Add(Me.txtDelimiter)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Spliter"
        Me.Text = "Spliter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents cmbElementPos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFieldPos As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CancleBtn As System.Windows.Forms.Button
    Friend WithEvents OkBtn As System.Windows.Forms.Button
End Class
