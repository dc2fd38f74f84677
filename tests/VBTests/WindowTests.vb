Imports System.Windows.Forms

''' <summary>
''' The settings window's jobs, through SettingsManager's own members (the window runs on a
''' virtual display).
''' </summary>
Public Class WindowTests

    ''' <summary>The text the window's error provider shows beside a control.</summary>
    Private Shared Function ErrorOn(ByVal form As SettingsManager, ByVal ctrl As Control) As String
        Dim provider = GetType(jErrorProviderManager).GetField("mErrorProvider", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form.ErrorProviderManager)
        Return CType(provider, ErrorProvider).GetError(ctrl)
    End Function

    <Fact>
    Public Sub OpenShowsTheStoredSettingsAndTheTreeWithASpecNeverEdited()
        Using tf As New TestFolder, form As New SettingsManager
            ConfigManager.SetConfigValue("SplitFirst", "True")
            Directory.CreateDirectory(Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs"))

            form.LoadSettings()
            form.LoadTreeView()

            Assert.Equal(Path.Combine(tf.Root, "Output"), form.txtDestination.Text)
            Assert.True(form.ckSplit.Checked)
            Assert.Equal("Labs", form.lvSourceFolders.Nodes("Clinic").Nodes(0).Text)
            Assert.Equal("", ErrorOn(form, form.lblStatus))
            Assert.Equal("STOPPED", form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExitFlagsAMissingDestinationAndSavesValidSettings()
        Using tf As New TestFolder, form As New SettingsManager
            form.LoadSettings()
            form.txtDestination.Text = Path.Combine(tf.Root, "missing")
            Assert.False(form.ValidateForm())
            Assert.Contains("is not a valid directory", ErrorOn(form, form.txtDestination))

            form.txtDestination.Text = tf.Root
            form.chkCreateSingleFile.Checked = True
            Assert.True(form.ValidateForm())
            form.SaveSettings()
            Assert.Equal(tf.Root, ConfigManager.GetConfigValue("SaveToDirectory", ""))
            Assert.Equal("True", ConfigManager.GetConfigValue("SingleOutputFile", ""))
        End Using
    End Sub

    <Fact>
    Public Sub DataSourcesAndSpecsAreAddedAndDeletedWithTheirFolders()
        Using tf As New TestFolder, form As New SettingsManager
            form.AddNewSourceFolder("Lab")
            Dim source = CType(form.lvSourceFolders.Nodes("Lab"), SettingsManager.CSVTreeNode)
            form.AddNewCSVSpec("Daily", source)
            Dim spec = CType(source.Nodes("Daily"), SettingsManager.CSVTreeNode)
            Assert.True(Directory.Exists(Path.Combine(ConfigManager.DataSourcesDirectory, "Lab", "Daily")))

            form.DeleteCSVSpec(spec)
            Assert.False(Directory.Exists(spec.FilePath))
            Assert.Equal(0, source.Nodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FilterClientsIsStoredAtOnceAndFlagsAMissingReportName()
        Using tf As New TestFolder, form As New SettingsManager
            form.chkROIClients.Checked = True
            Assert.Equal("True", ConfigManager.GetConfigValue("UseROIMatchingField", ""))
            Assert.Equal("Filter report name is not configured", ErrorOn(form, form.lnkConfigureROI))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceStateFollowsTheServiceHost()
        Using tf As New TestFolder, form As New SettingsManager
            Dim lockFile = New ServiceProcess.ServiceController(SettingsManager.SERVICE_NAME).LockFile
            Try
                File.WriteAllText(lockFile, Process.GetCurrentProcess.Id.ToString)
                form.UpdateServiceStatus()
                Assert.Equal("RUNNING", form.lblStatus.Text)
                Assert.True(form.btnStopService.Enabled)
            Finally
                File.Delete(lockFile)
            End Try
            form.UpdateServiceStatus()
            Assert.Equal("STOPPED", form.lblStatus.Text)
            Assert.True(form.btnStartService.Enabled)
        End Using
    End Sub
End Class
