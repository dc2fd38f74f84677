' Lets the user edit the import utility's stored settings, manage a two-level folder tree of data
' sources and their CSV specs, and start or stop the background service named in SERVICE_NAME. On
' load, saved values are copied into the controls and the tree is rebuilt from disk; the first
' spec that fails the custom subform check puts an error on the status label. Settings go back to
' the config store after ValidateForm passes: on Close, before a service start, and after each
' folder pick. Tree nodes carry their folder path, so adding or deleting a node creates or
' recursively deletes the matching directory. The service's reported state decides which buttons
' are enabled and whether Panel1 can be edited.
Imports CAREWare_Translator_Utility.mainFileProcessor
Imports System.ServiceProcess
Imports System.IO

Public Class SettingsManager
    Inherits ScreenGrabForm
    ''' <summary>
    ''' Every ServiceController here is built from this name. If no service with this name is
    ''' installed, reading Status throws: UpdateServiceStatus shows UNKNOWN, and the click handlers
    ''' report the error in a message box.
    ''' </summary>
    Public Const SERVICE_NAME As String = "CAREWare_DTMService"
    Public ReadOnly Property SettingsFilePath() As String
        Get
            ' The path is built on the application's base directory, so it does not depend on the
            ' current working directory.
            Return System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "ImportUtil.config")
        End Get
    End Property
    'Constructor
    '-----------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
        If Not Me.DesignMode Then
            ' Sets the buttons and Panel1 from the live service state before the form is first
            ' shown.
            UpdateServiceStatus()
        End If
    End Sub
    '-----------------------------------------------------------------------
    Private Sub SettingsManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not Me.DesignMode Then
                Me.Refresh()
                ' LoadSettings sets checkbox values, which raises their CheckedChanged handlers.
                ' The chkROIClients handler writes its value back to the config and may flag
                ' lnkConfigureROI.
                Me.LoadSettings()
                Me.LoadTreeView()
            End If
            ' Runs outside the DesignMode check, so the culture string is set from config (default
            ' "en-US") whenever the form loads.
            jHelperMethods.cultureString = ConfigManager.GetConfigValue("cultureSettingsString", "en-US")
        Catch ex As Exception
            MsgBox("Error SettingsManager_Load: " & ex.Message)
        End Try
    End Sub
    '-----------------------------------------------------------------------
    Private Sub btnStartService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartService.Click
        Try
            ' Disabled at once so a second click cannot start the service again. The Finally
            ' re-derives both buttons from the real service state, even when StartService throws
            ' or returns after failed validation.
            btnStartService.Enabled = False
            StartService()
        Catch ex As Exception
            MsgBox("Error btnStartService_Click: " & ex.Message)
        Finally
            UpdateServiceStatus()
        End Try
    End Sub
    '-----------------------------------------------------------------------
    Private Sub btnStopService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopService.Click
        Try
            btnStopService.Enabled = False
            StopService()
        Catch ex As Exception
            MsgBox("Error btnStopService_Click: " & ex.Message)
        Finally
            UpdateServiceStatus()
        End Try
    End Sub
    '-----------------------------------------------------------------------
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            ' Old error marks are removed first. DoFolderDialog validates and saves again once a
            ' folder is chosen.
            ClearAllErrors()
            DoFolderDialog(txtDestination)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    '-----------------------------------------------------------------------
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            ' ValidateForm checks the email fields only while this box is checked, so the disabled
            ' view's contents are ignored.
            Me.JEmailSetupView1.Enabled = Me.CheckBox1.Checked
        Catch ex As Exception
            MsgBox("Error EmailNotificationCheckChanged: " & ex.Message)
        End Try

    End Sub
    '-----------------------------------------------------------------------
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' On failure the form stays open and the offending control shows its error mark.
            If Not ValidateForm() Then Return
            Me.SaveSettings()
            Me.Close()
        Catch ex As Exception
            MsgBox("Error btnClose_Click: " & ex.Message)
        End Try
    End Sub
    Public Sub LoadTreeView()
        ' Stays True while each checked spec passes. After the first failure no further spec is
        ' checked, so at most one mismatch is reported. For specs A (passes), B (fails) and C, A
        ' and B are checked and C is not.
        Dim first As Boolean = True
        ' Top-level folders become SourceFolder nodes and their subfolders become CSVSpec nodes;
        ' deeper folders are not shown. If the data sources directory is missing, GetDirectories
        ' throws into the Load handler's message box.
        For Each dirPath As String In Directory.GetDirectories(ConfigManager.DataSourcesDirectory())
            Dim rootNode As New CSVTreeNode(dirPath, CSVTreeNode.CSVNodeType_.SourceFolder)
            ' Nodes are appended without clearing the tree, so each call adds to whatever nodes
            ' are already there.
            lvSourceFolders.Nodes.Add(rootNode)
            For Each subdirectory As String In Directory.GetDirectories(dirPath)
                Dim subNode As New CSVTreeNode(subdirectory, CSVTreeNode.CSVNodeType_.CSVSpec)
                rootNode.Nodes.Add(subNode)
                'check for the existence of the Custom Subform table in the PDI template if  one has not already 
                'been found and there is an exp_custom_subform mapping in the current directory
                If first Then
                    first = checkForCustomSubformAndVerify(subNode)
                End If
            Next
        Next
        lvSourceFolders.ExpandAll()
        lvSourceFolders.Refresh()
    End Sub

    ''' <summary>
    ''' Returns False, after setting an error on lblStatus, at the first exp_custom_subform mapping
    ''' whose element name, or the field it maps to, is not a field of that table in the PDI
    ''' template. Specs with no such mappings return True.
    ''' </summary>
    Function checkForCustomSubformAndVerify(ByVal csvNode As CSVTreeNode) As Boolean
        ' A spec added here and never edited has no "Sample File" subfolder yet: it is made, as
        ' the spec editor makes it, so that GetFiles finds it.
        Dim wDir As String = Path.Combine(csvNode.FilePath, "Sample File")
        Directory.CreateDirectory(wDir)
        Dim files() As String = System.IO.Directory.GetFiles(wDir, "*.csv")
        Dim mdb As TDI_AccessDBManager = New TDI_AccessDBManager(TDI_AccessDBManager.PDI_TEMPLATE_FILENAME)
        ' List.Contains is case-sensitive, so the upper-cased element and mapped names below must
        ' match these entries exactly.
        Dim customSubformFields As List(Of String) = mdb.ListFields("exp_custom_subform")
        Dim fileName As String = ""
        If files.Length > 0 Then fileName = Path.GetFileName(files(0))
        Dim mgr As New CSVSettingsManager(csvNode.FilePath)
        Dim dt As DataTable = mgr.CSVSpecDS.Tables(0)

        ' Skips the spec's csv_setting rows and elements whose position is -1. Only the remaining
        ' mapped elements are checked.
        Dim rows() As DataRow = dt.Select("TableName <> 'csv_setting' AND ElementPosition <> '-1'")
        Dim mdbFields As New List(Of String)
        For Each row As DataRow In rows
            Dim stg As New CSVSetting(row)
            ' Mappings into any other table are not checked here.
            If stg.TableName.ToUpper = "EXP_CUSTOM_SUBFORM" Then
                If Not customSubformFields.Contains(stg.ElementName.ToUpper) Then
                    'verify the stg.ElementName by itself may be a valid field, 
                    'but not this particular mapping
                    Dim tmpField As String = PropertyFieldMapManager.instance.FieldName("EXP_CUSTOM_SUBFORM", stg.ElementName)
                    ' An element not found directly passes only if the property map gives a
                    ' non-empty field name that is in the table. For example, element "X" mapped
                    ' to "Y" passes only when "Y" is in the list.
                    If tmpField = "" OrElse Not customSubformFields.Contains(tmpField.ToUpper) Then
                        JErrorProvider1.SetError(lblStatus, "The PDI template does not match the custom subform mappings for at least one csv_spec.")
                        Return False
                    End If
                End If

            End If
        Next
        Return True
    End Function


    Private Sub AddSourceFolderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddSourceFolderToolStripMenuItem.Click
        'get a name for the source folder
        Dim dlg As New Dialog1("Enter a name for the Data Source")
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            If dlg.TextValue = "" Then Return
            ' The check uses node Name, which CSVTreeNode sets to the folder name.
            ' TreeNodeCollection keys ignore case, so "Clinic" and "clinic" count as the same
            ' source.
            If lvSourceFolders.Nodes.ContainsKey(dlg.TextValue) Then
                MsgBox("Source Folder already exists")
            Else
                AddNewSourceFolder(dlg.TextValue)
            End If
        End If
    End Sub

    Private Sub AddCSVSpecToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddCSVSpecToolStripMenuItem.Click
        'get a name for the CSV spec
        Dim dlg As New Dialog1("Enter a name for the CSV Spec")
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            If dlg.TextValue = "" Then Return
            ' SelectedNode was set to the right-clicked source node in
            ' lvSourceFolders_MouseDown, the only place this menu item is offered.
            Dim parentNode As CSVTreeNode = lvSourceFolders.SelectedNode
            ' The duplicate check covers only this source folder, so the same spec name can exist
            ' under different sources.
            If parentNode.Nodes.ContainsKey(dlg.TextValue) Then
                MsgBox("CSV Spec already exists")
            Else
                AddNewCSVSpec(dlg.TextValue, parentNode)
            End If
            ClearError(lnkConfigureROI)
        End If
    End Sub

    Private Sub DeleteDataSourceMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteDataSourceMenuItem.Click
        Dim node As CSVTreeNode = lvSourceFolders.SelectedNode
        ' Removes the folder with all its specs and sample files. If the delete throws, Remove is
        ' never reached and the node stays in the tree.
        Directory.Delete(node.FilePath, True)
        node.Remove()
    End Sub

    Private Sub EditCSVSpecToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditCSVSpecToolStripMenuItem.Click
        Dim node As CSVTreeNode = lvSourceFolders.SelectedNode
        EditCSVSpec(node)

    End Sub

    Private Sub DeleteCSVSpecToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCSVSpecToolStripMenuItem.Click
        Dim node As CSVTreeNode = lvSourceFolders.SelectedNode
        DeleteCSVSpec(node)

    End Sub


    ''' <summary>
    ''' One strip per node type, filled once: an item can belong to only one strip at a time.
    ''' </summary>
    Private mNodeStrips As New Dictionary(Of CSVTreeNode.CSVNodeType_, ContextMenuStrip)

    ' MouseDown, not NodeMouseClick: Mono raises NodeMouseClick after the node's menu has opened.
    Private Sub lvSourceFolders_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvSourceFolders.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right-click on empty tree space leaves the selection and menus unchanged.
            If IsNothing(lvSourceFolders.GetNodeAt(New Point(e.X, e.Y))) Then Exit Sub
            Dim oSelNode As CSVTreeNode = lvSourceFolders.GetNodeAt(New Point(e.X, e.Y))
            lvSourceFolders.SelectedNode = oSelNode
            ' Built the first time a node of each type is right-clicked, then reused for every
            ' later node of that type.
            If Not mNodeStrips.ContainsKey(oSelNode.NodeType) Then
                Dim contextStrip As New ContextMenuStrip
                ' Spec nodes offer edit and delete; source folder nodes offer adding a spec and
                ' deleting the whole source.
                If oSelNode.NodeType = CSVTreeNode.CSVNodeType_.CSVSpec Then
                    contextStrip.Items.Add(EditCSVSpecToolStripMenuItem)
                    contextStrip.Items.Add(DeleteCSVSpecToolStripMenuItem)
                Else
                    contextStrip.Items.Add(AddCSVSpecToolStripMenuItem)
                    contextStrip.Items.Add(DeleteDataSourceMenuItem)
                End If
                mNodeStrips(oSelNode.NodeType) = contextStrip
            End If

            ' Attached on each right-click, so newly added nodes also get their menu before it
            ' opens.
            oSelNode.ContextMenuStrip = mNodeStrips(oSelNode.NodeType)
        End If


    End Sub

    Private Sub lvSourceFolders_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles lvSourceFolders.NodeMouseDoubleClick
        If Not IsNothing(lvSourceFolders.SelectedNode) Then
            Dim oSelNode As CSVTreeNode = lvSourceFolders.SelectedNode
            ' Only spec nodes open the editor; double-clicking a source folder gets just the
            ' tree's default handling.
            If oSelNode.NodeType = CSVTreeNode.CSVNodeType_.CSVSpec Then EditCSVSpec(oSelNode)
        End If
    End Sub
    Public Sub AddNewSourceFolder(ByVal pName As String)
        Try
            ' The folder goes directly under the data sources directory, matching the layout
            ' LoadTreeView reads. CreateDirectory does nothing if the folder already exists.
            Dim oNode As New CSVTreeNode(IO.Path.Combine(ConfigManager.DataSourcesDirectory, pName), CSVTreeNode.CSVNodeType_.SourceFolder)
            Directory.CreateDirectory(oNode.FilePath)
            lvSourceFolders.Nodes.Add(oNode)
            lvSourceFolders.Refresh()
        Catch ex As Exception
            MsgBox("Error adding source folder:" + ex.Message)
        End Try

    End Sub
    Public Sub AddNewCSVSpec(ByVal pSpecName As String, ByVal pParentNode As CSVTreeNode)
        'create a new directory for the spec
        Try
            ' The spec folder is created inside the parent source folder's path. A new spec is not
            ' run through the custom subform check until the tree is loaded again.
            Dim oNode As New CSVTreeNode(IO.Path.Combine(pParentNode.FilePath, pSpecName), CSVTreeNode.CSVNodeType_.CSVSpec)
            Directory.CreateDirectory(oNode.FilePath)
            pParentNode.Nodes.Add(oNode)
            lvSourceFolders.Refresh()
        Catch ex As Exception
            MsgBox("Error adding source folder:" + ex.Message)
        End Try

    End Sub
    Public Sub EditCSVSpec(ByVal pNode As CSVTreeNode)
        Dim editForm As New SettingsFileInterface(pNode.FilePath)
        editForm.Title = pNode.Text
        ' Opened without blocking, so several spec editors can be open while this form stays
        ' usable.
        editForm.Show()
    End Sub
    Public Sub DeleteCSVSpec(ByVal pNode As CSVTreeNode)
        ' Deletes the spec folder and everything in it before the node is removed. An exception
        ' here leaves the node in place.
        Directory.Delete(pNode.FilePath, True)
        pNode.Remove()
    End Sub
    '-----------------------------------------------------------------------
    Public Sub StartService()
        'do an initial save of all settings before starting the service
        If Not ValidateForm() Then Return
        ' Saving before the start means the service reads the values currently shown. A validation
        ' failure returns without starting, leaving the error mark visible.
        SaveSettings()
        Dim oService As ServiceController = New ServiceController(SERVICE_NAME)
        ' Start is called for every state other than Running, including pending states.
        If oService.Status <> ServiceProcess.ServiceControllerStatus.Running Then
            oService.Start()
            MsgBox("CAREWare_DTMService successfully started")
        End If
    End Sub
    '-----------------------------------------------------------------------
    Public Sub StopService()
        Dim oService As ServiceController = New ServiceController(SERVICE_NAME)
        ' Stop is requested for any state other than Stopped.
        If oService.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
            oService.Stop()
            MsgBox("CAREWare_DTMService stopped")
        End If
    End Sub
    '-----------------------------------------------------------------------
    Public Sub UpdateServiceStatus()
        Try
            Dim oService As ServiceController = New ServiceController(SERVICE_NAME)
            ' Only Running counts as running. Every other state, including pending ones, is shown
            ' as STOPPED.
            If oService.Status = ServiceProcess.ServiceControllerStatus.Running Then
                lblStatus.Text = "RUNNING"
                lblStatus.ForeColor = Color.Green
                btnStartService.Enabled = False
                btnStopService.Enabled = True
                ' Panel1 is locked while the service runs, so settings cannot be changed under it.
                Panel1.Enabled = False
            Else
                lblStatus.Text = "STOPPED"
                lblStatus.ForeColor = Color.Red
                btnStartService.Enabled = True
                btnStopService.Enabled = False
                Panel1.Enabled = True
            End If
        Catch ex As Exception
            ' When the state cannot be read, the controls are set as if stopped, so Start can
            ' still be tried.
            lblStatus.Text = "UNKNOWN"
            lblStatus.ForeColor = Color.Red
            btnStartService.Enabled = True
            btnStopService.Enabled = False
            Panel1.Enabled = True
        End Try
    End Sub
    Public Function ValidateForm() As Boolean
        ' Each check returns at its first failure, so only one error is marked at a time.
        ClearAllErrors()
        If Not Directory.Exists(Me.txtDestination.Text) Then
            Me.SetError(Me.txtDestination, Me.txtDestination.Text + " is not a valid directory")
            Return False
        End If
        If Not Directory.Exists(Me.txtConfigFolder.Text) Then
            Me.SetError(Me.txtConfigFolder, Me.txtConfigFolder.Text + " is not a valid directory")
            Return False
        End If
        If Me.CheckBox1.Checked Then
            Me.JEmailSetupView1.ClearAllErrors()
            Dim setup As jEmailSetup = Me.JEmailSetupView1.Setup
            ' Email errors are marked on the setup view's own controls, addressed by control name.
            If setup.ServerAddress = "" Then
                Me.JEmailSetupView1.SetError("txtServer", "SMTP Server is required when Email Notification is enabled")
                Return False
            End If

            If setup.FromEmail = "" Then
                Me.JEmailSetupView1.SetError("txtFromEmail", "From Email is required when Email Notification is enabled")
                Return False
            End If
            If setup.RecipientList.Count = 0 Then
                Me.JEmailSetupView1.SetError("Label3", "At least one Recipient is required when Email Notification is enabled")
                Return False
            End If

        End If

        Return True
    End Function
    Public Sub LoadSettings()
        ' Both folders default to the application's base directory when no value is stored.
        Me.txtDestination.Text = ConfigManager.GetConfigValue("SaveToDirectory", System.AppDomain.CurrentDomain.BaseDirectory)
        Me.txtConfigFolder.Text = ConfigManager.GetConfigValue("ReadFromDirectory", System.AppDomain.CurrentDomain.BaseDirectory)
        ' nzBool maps a missing or empty value to False. Boolean.Parse accepts "True" or "False"
        ' in any case and throws on other text, which the Load handler reports.
        Me.CheckBox1.Checked = nzBool(ConfigManager.GetConfigValue("EmailEnableNotification", ""))
        Me.ckSplit.Checked = nzBool(ConfigManager.GetConfigValue("SplitFirst", ""))
        Me.chkCreateSingleFile.Checked = nzBool(ConfigManager.GetConfigValue("SingleOutputFile", ""))
        Me.chkROIClients.Checked = nzBool(ConfigManager.GetConfigValue("UseROIMatchingField", ""))
        Me.JEmailSetupView1.Setup = ConfigManager.GetEmailNotificationSetup()
    End Sub
    Public Sub SaveSettings()
        ConfigManager.SetConfigValue("SaveToDirectory", Me.txtDestination.Text)
        ConfigManager.SetConfigValue("ReadFromDirectory", Me.txtConfigFolder.Text)
        ' Boolean.ToString writes "True" or "False", which nzBool reads back on the next load.
        ConfigManager.SetConfigValue("EmailEnableNotification", Me.CheckBox1.Checked.ToString)
        ConfigManager.SetConfigValue("SplitFirst", Me.ckSplit.Checked.ToString)
        ConfigManager.SetConfigValue("SingleOutputFile", Me.chkCreateSingleFile.Checked.ToString)
        ConfigManager.SetConfigValue("UseROIMatchingField", Me.chkROIClients.Checked.ToString)
        ConfigManager.SaveEmailNotificationSetup(Me.JEmailSetupView1.Setup)
        ConfigManager.ConfigDS = Nothing

    End Sub
    Function ParseRecipientListFromString(ByVal commaDelimitedList As String) As ArrayList
        ' An empty string gives Nothing, not an empty list.
        If commaDelimitedList = "" Then Return Nothing
        Dim al As New ArrayList
        Dim pairs() As String = commaDelimitedList.Split(","c)
        For Each value As String In pairs
            al.Add(value)
        Next
        Return al
    End Function
    'create a string value from the recipient list
    Function GetRecipientString(ByVal RecipientList As ArrayList) As String
        ' Joins the entries with commas and no trailing separator: ["a", "b"] gives "a,b".
        Dim val As String = ""
        For Each email As String In RecipientList
            If val <> "" Then val = val + ","
            val = val + email
        Next
        Return val
    End Function
    Function nzBool(ByVal value As String) As Boolean
        If value = "" Then
            Return False
        Else
            Return Boolean.Parse(value)
        End If
    End Function
    Public Sub DoFolderDialog(ByVal txtBox As TextBox)
        Dim FolderBrowser As New FolderBrowserDialog
        If txtBox.Text <> "" Then
            ' GetDirectoryName drops the last path segment, so "C:\data\out" opens the dialog at
            ' "C:\data". With a trailing backslash, "C:\data\out\" opens it at "C:\data\out".
            FolderBrowser.SelectedPath = Path.GetDirectoryName(txtBox.Text)
        Else
            FolderBrowser.SelectedPath = AppDomain.CurrentDomain.BaseDirectory
        End If

        FolderBrowser.ShowNewFolderButton = True
        Dim result As DialogResult = FolderBrowser.ShowDialog()
        If (result = DialogResult.OK) Then
            If FolderBrowser.SelectedPath <> "" Then
                txtBox.Text = FolderBrowser.SelectedPath
                Try
                    ' A valid pick is saved straight away, without waiting for Close. An invalid
                    ' one stays in the text box with its error marked.
                    If Not ValidateForm() Then Return
                    Me.SaveSettings()
                Catch ex As Exception
                    MsgBox("Error btnClose_Click: " & ex.Message)
                End Try

            End If
        End If

    End Sub
    ''' <summary>
    ''' Tree node that keeps its folder's full path and its level in the tree. Its Text and Name
    ''' both hold just the folder name, and Name is the key used in the duplicate checks.
    ''' </summary>
    Public Class CSVTreeNode
        Inherits TreeNode
        Private mFilePath As String = ""
        Public Enum CSVNodeType_ As Integer
            SourceFolder = 0
            CSVSpec = 1
        End Enum
        Private mNodeType As CSVNodeType_
        Public Sub New(ByVal pFilePath As String, ByVal pNodeType As CSVNodeType_)
            ' GetFileName on a folder path returns its last segment: "C:\ds\Clinic" gives
            ' "Clinic".
            MyBase.New(System.IO.Path.GetFileName(pFilePath))
            Me.Name = System.IO.Path.GetFileName(pFilePath)
            mFilePath = pFilePath
            mNodeType = pNodeType
        End Sub
        ReadOnly Property NodeType() As CSVNodeType_
            Get
                Return mNodeType
            End Get
        End Property
        ReadOnly Property FilePath() As String
            Get
                Return mFilePath
            End Get
        End Property
    End Class

    Private Sub lnkManualImport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkManualImport.LinkClicked
        Try
            Dim fd As OpenFileDialog = New OpenFileDialog()
            ' The second filter's "*.xls*" pattern matches both .xls and .xlsx files.
            fd.Filter = "csv files (*.csv)|*.csv|excel files (*.xls,*.xlsx)|*.xls*"
            If fd.ShowDialog() = DialogResult.OK Then
                ' The chosen file is copied into the configured source folder under its own name,
                ' overwriting any file of that name.
                File.Copy(fd.FileName, Path.Combine(ConfigManager.SourceFolder, Path.GetFileName(fd.FileName)), True)
                Debug.Print("Copying {0} to {1}{2}", fd.FileName, Path.Combine(ConfigManager.SourceFolder, Path.GetFileName(fd.FileName)), vbCrLf)
                If Path.GetExtension(fd.FileName).Contains("xls") Then
                    mainFileProcessor.instance.ProcessFiles()
                End If
                mainFileProcessor.instance.ProcessFiles()
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred opening the Manual Import Form: " & ex.Message)
        End Try

    End Sub

    Private Sub lnkConfigureROI_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkConfigureROI.LinkClicked
        Try
            ClearError(lnkConfigureROI)
            Dim form As ROIFilterConfig = New ROIFilterConfig()
            ' The dialog opens with the saved report name, and the name is stored only when the
            ' dialog returns OK.
            form.ConfigValue = ConfigManager.GetConfigValue("ROIReportName", "")
            If form.ShowDialog() = DialogResult.OK Then
                ConfigManager.SetConfigValue("ROIReportName", form.ConfigValue)
            End If

        Catch ex As Exception
            MessageBox.Show("An error occurred opening ROI configuration form: " & ex.Message)
        End Try
    End Sub

    Private Sub chkROIClients_CheckedChanged(sender As Object, e As EventArgs) Handles chkROIClients.CheckedChanged
        Try
            ClearError(lnkConfigureROI)
            If chkROIClients.Checked Then
                ' The box may still be checked without a report name; it only marks
                ' lnkConfigureROI with an error.
                If ConfigManager.GetConfigValue("ROIReportName", "") = "" Then
                    SetError(lnkConfigureROI, "Filter report name is not configured")
                End If
            End If
            ' Saved right away rather than on Close, so the choice is kept even if the form is not
            ' closed through btnClose.
            ConfigManager.SetConfigValue("UseROIMatchingField", Me.chkROIClients.Checked.ToString)
        Catch ex As Exception
            MessageBox.Show("Error during Filter ROI Clients check-changed: " & ex.Message)
        End Try

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ClearAllErrors()
            ' Browses for the config folder and, as with the destination, validates and saves
            ' after a pick.
            DoFolderDialog(txtConfigFolder)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub txtDestination_TextChanged(sender As Object, e As EventArgs) Handles txtDestination.TextChanged

    End Sub
End Class
