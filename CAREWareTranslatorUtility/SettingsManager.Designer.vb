<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsManager
    Inherits CAREWare_Translator_Utility.ScreenGrabForm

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
        Me.components = New System.ComponentModel.Container()
        Dim JErrorProviderManager1 As CAREWare_Translator_Utility.jErrorProviderManager = New CAREWare_Translator_Utility.jErrorProviderManager()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsManager))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.txtDestination = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnStartService = New System.Windows.Forms.Button()
        Me.btnStopService = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtConfigFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lnkConfigureROI = New System.Windows.Forms.LinkLabel()
        Me.chkROIClients = New System.Windows.Forms.CheckBox()
        Me.chkCreateSingleFile = New System.Windows.Forms.CheckBox()
        Me.ckSplit = New System.Windows.Forms.CheckBox()
        Me.lvSourceFolders = New System.Windows.Forms.TreeView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddSourceFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.JEmailSetupView1 = New CAREWare_Translator_Utility.jEmailSetupView()
        Me.AddCSVSpecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteDataSourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditCSVSpecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCSVSpecToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lnkManualImport = New System.Windows.Forms.LinkLabel()
        Me.JErrorProvider1 = New CAREWare_Translator_Utility.jErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.JErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(536, 551)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(72, 28)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "Exit"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(15, 264)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(140, 17)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "Enable email notification"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'txtDestination
        '
        Me.txtDestination.Location = New System.Drawing.Point(108, 12)
        Me.txtDestination.Name = "txtDestination"
        Me.txtDestination.Size = New System.Drawing.Size(456, 20)
        Me.txtDestination.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Destination Folder:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(272, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 13)
        Me.Label4.TabIndex = 68
        Me.Label4.Text = "Server Status:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.Red
        Me.lblStatus.Location = New System.Drawing.Point(352, 12)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(61, 17)
        Me.lblStatus.TabIndex = 69
        Me.lblStatus.Text = "Stopped"
        '
        'btnStartService
        '
        Me.btnStartService.Location = New System.Drawing.Point(444, 8)
        Me.btnStartService.Name = "btnStartService"
        Me.btnStartService.Size = New System.Drawing.Size(80, 24)
        Me.btnStartService.TabIndex = 1
        Me.btnStartService.Text = "Start Service"
        Me.btnStartService.UseVisualStyleBackColor = True
        '
        'btnStopService
        '
        Me.btnStopService.Enabled = False
        Me.btnStopService.Location = New System.Drawing.Point(528, 8)
        Me.btnStopService.Name = "btnStopService"
        Me.btnStopService.Size = New System.Drawing.Size(80, 24)
        Me.btnStopService.TabIndex = 2
        Me.btnStopService.Text = "Stop Service"
        Me.btnStopService.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(568, 12)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(28, 19)
        Me.Button4.TabIndex = 1
        Me.Button4.Text = "..."
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtConfigFolder)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.lvSourceFolders)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.JEmailSetupView1)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.txtDestination)
        Me.Panel1.Location = New System.Drawing.Point(4, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(604, 505)
        Me.Panel1.TabIndex = 75
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(568, 38)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(28, 19)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 13)
        Me.Label5.TabIndex = 84
        Me.Label5.Text = "Config Folder:"
        '
        'txtConfigFolder
        '
        Me.txtConfigFolder.Location = New System.Drawing.Point(108, 38)
        Me.txtConfigFolder.Name = "txtConfigFolder"
        Me.txtConfigFolder.Size = New System.Drawing.Size(456, 20)
        Me.txtConfigFolder.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(319, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "Options:"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lnkConfigureROI)
        Me.Panel2.Controls.Add(Me.chkROIClients)
        Me.Panel2.Controls.Add(Me.chkCreateSingleFile)
        Me.Panel2.Controls.Add(Me.ckSplit)
        Me.Panel2.Location = New System.Drawing.Point(319, 95)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(268, 156)
        Me.Panel2.TabIndex = 6
        '
        'lnkConfigureROI
        '
        Me.lnkConfigureROI.AutoSize = True
        Me.lnkConfigureROI.Location = New System.Drawing.Point(116, 72)
        Me.lnkConfigureROI.Name = "lnkConfigureROI"
        Me.lnkConfigureROI.Size = New System.Drawing.Size(65, 13)
        Me.lnkConfigureROI.TabIndex = 76
        Me.lnkConfigureROI.TabStop = True
        Me.lnkConfigureROI.Text = "Set filename"
        '
        'chkROIClients
        '
        Me.chkROIClients.AutoSize = True
        Me.chkROIClients.Location = New System.Drawing.Point(20, 72)
        Me.chkROIClients.Name = "chkROIClients"
        Me.chkROIClients.Size = New System.Drawing.Size(82, 17)
        Me.chkROIClients.TabIndex = 81
        Me.chkROIClients.Text = "Filter Clients"
        Me.chkROIClients.UseVisualStyleBackColor = True
        '
        'chkCreateSingleFile
        '
        Me.chkCreateSingleFile.AutoSize = True
        Me.chkCreateSingleFile.Location = New System.Drawing.Point(20, 44)
        Me.chkCreateSingleFile.Name = "chkCreateSingleFile"
        Me.chkCreateSingleFile.Size = New System.Drawing.Size(143, 17)
        Me.chkCreateSingleFile.TabIndex = 80
        Me.chkCreateSingleFile.Text = "Create Single Output File"
        Me.chkCreateSingleFile.UseVisualStyleBackColor = True
        '
        'ckSplit
        '
        Me.ckSplit.AutoSize = True
        Me.ckSplit.Location = New System.Drawing.Point(20, 16)
        Me.ckSplit.Name = "ckSplit"
        Me.ckSplit.Size = New System.Drawing.Size(188, 17)
        Me.ckSplit.TabIndex = 79
        Me.ckSplit.Text = "Split Excel Files Before Processing"
        Me.ckSplit.UseVisualStyleBackColor = True
        '
        'lvSourceFolders
        '
        Me.lvSourceFolders.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lvSourceFolders.HideSelection = False
        Me.lvSourceFolders.Location = New System.Drawing.Point(15, 95)
        Me.lvSourceFolders.Name = "lvSourceFolders"
        Me.lvSourceFolders.ShowLines = False
        Me.lvSourceFolders.Size = New System.Drawing.Size(276, 156)
        Me.lvSourceFolders.TabIndex = 5
        Me.lvSourceFolders.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSourceFolderToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(163, 26)
        '
        'AddSourceFolderToolStripMenuItem
        '
        Me.AddSourceFolderToolStripMenuItem.Name = "AddSourceFolderToolStripMenuItem"
        Me.AddSourceFolderToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.AddSourceFolderToolStripMenuItem.Text = "Add Data Source"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 79)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 13)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = "Data Source Configurations:"
        '
        'JEmailSetupView1
        '
        Me.JEmailSetupView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.JEmailSetupView1.Enabled = False
        Me.JEmailSetupView1.ErrorProviderManager = JErrorProviderManager1
        Me.JEmailSetupView1.Location = New System.Drawing.Point(15, 282)
        Me.JEmailSetupView1.Name = "JEmailSetupView1"
        Me.JEmailSetupView1.Setup = CType(resources.GetObject("JEmailSetupView1.Setup"), CAREWare_Translator_Utility.jEmailSetup)
        Me.JEmailSetupView1.Size = New System.Drawing.Size(572, 208)
        Me.JEmailSetupView1.TabIndex = 8
        '
        'AddCSVSpecToolStripMenuItem
        '
        Me.AddCSVSpecToolStripMenuItem.Name = "AddCSVSpecToolStripMenuItem"
        Me.AddCSVSpecToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.AddCSVSpecToolStripMenuItem.Text = "Add CSV Spec"
        '
        'DeleteDataSourceMenuItem
        '
        Me.DeleteDataSourceMenuItem.Name = "DeleteDataSourceMenuItem"
        Me.DeleteDataSourceMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.DeleteDataSourceMenuItem.Text = "Delete Data Source"
        '
        'EditCSVSpecToolStripMenuItem
        '
        Me.EditCSVSpecToolStripMenuItem.Name = "EditCSVSpecToolStripMenuItem"
        Me.EditCSVSpecToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.EditCSVSpecToolStripMenuItem.Text = "Edit CSV Spec"
        '
        'DeleteCSVSpecToolStripMenuItem
        '
        Me.DeleteCSVSpecToolStripMenuItem.Name = "DeleteCSVSpecToolStripMenuItem"
        Me.DeleteCSVSpecToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.DeleteCSVSpecToolStripMenuItem.Text = "Delete CSV Spec"
        '
        'lnkManualImport
        '
        Me.lnkManualImport.AutoSize = True
        Me.lnkManualImport.Location = New System.Drawing.Point(4, 14)
        Me.lnkManualImport.Name = "lnkManualImport"
        Me.lnkManualImport.Size = New System.Drawing.Size(74, 13)
        Me.lnkManualImport.TabIndex = 0
        Me.lnkManualImport.TabStop = True
        Me.lnkManualImport.Text = "Manual Import"
        '
        'JErrorProvider1
        '
        Me.JErrorProvider1.ContainerControl = Me
        '
        'SettingsManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(614, 582)
        Me.ControlBox = True
        Me.Controls.Add(Me.lnkManualImport)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnStopService)
        Me.Controls.Add(Me.btnStartService)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "SettingsManager"
        Me.Text = "Data Translation Module  v2.3"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.JErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnStartService As System.Windows.Forms.Button
    Friend WithEvents btnStopService As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents JEmailSetupView1 As CAREWare_Translator_Utility.jEmailSetupView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddSourceFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lvSourceFolders As System.Windows.Forms.TreeView
    Friend WithEvents AddCSVSpecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteDataSourceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditCSVSpecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteCSVSpecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lnkManualImport As System.Windows.Forms.LinkLabel
    Friend WithEvents ckSplit As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkCreateSingleFile As System.Windows.Forms.CheckBox
    Friend WithEvents lnkConfigureROI As System.Windows.Forms.LinkLabel
    Friend WithEvents chkROIClients As System.Windows.Forms.CheckBox
    Friend WithEvents JErrorProvider1 As CAREWare_Translator_Utility.jErrorProvider
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtConfigFolder As System.Windows.Forms.TextBox

End Class
