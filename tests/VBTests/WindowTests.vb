Imports System.Windows.Forms

''' <summary>
''' The settings window's jobs, through SettingsManager's own members (the window runs on a
''' virtual display).
''' </summary>
Public Class WindowTests

    ''' <summary>The text the window's error provider shows beside a control.</summary>
    Private Shared Function ErrorOn(ByVal form As SettingsManager, ByVal ctrl As Control) As String
        ' The ErrorProvider is a private field of jErrorProviderManager, so it is read by
        ' reflection; if the field is renamed, GetField returns Nothing and the GetValue call
        ' throws.
        Dim provider = GetType(jErrorProviderManager).GetField("mErrorProvider", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form.ErrorProviderManager)
        ' GetError returns "" for a control that has no error, and the tests compare against that.
        Return CType(provider, ErrorProvider).GetError(ctrl)
    End Function

    <Fact>
    Public Sub OpenShowsTheStoredSettingsAndTheTreeWithASpecNeverEdited()
        Using tf As New TestFolder, form As New SettingsManager
            ' This is set before LoadSettings so that the checkbox picks it up.
            ConfigManager.SetConfigValue("SplitFirst", "True")
            ' The spec folder has no settings file, but the tree is still expected to list it.
            Directory.CreateDirectory(Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs"))

            form.LoadSettings()
            form.LoadTreeView()

            ' The destination shown is the SaveToDirectory value that TestFolder stored.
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
            ' This path under the root is never created, so it fails validation.
            form.txtDestination.Text = Path.Combine(tf.Root, "missing")
            ' ValidateForm returns False and places its message on the destination box.
            Assert.False(form.ValidateForm())
            Assert.Contains("is not a valid directory", ErrorOn(form, form.txtDestination))

            ' tf.Root exists, so validation now passes.
            form.txtDestination.Text = tf.Root
            form.chkCreateSingleFile.Checked = True
            Assert.True(form.ValidateForm())
            ' SaveSettings writes to ConfigManager, and the values are read back through
            ' GetConfigValue.
            form.SaveSettings()
            Assert.Equal(tf.Root, ConfigManager.GetConfigValue("SaveToDirectory", ""))
            Assert.Equal("True", ConfigManager.GetConfigValue("SingleOutputFile", ""))
        End Using
    End Sub

    ''' <summary>Right-clicks a node of the tree and returns the texts of the menu it then has.</summary>
    Private Shared Function RightClick(ByVal form As SettingsManager, ByVal node As TreeNode) As String()
        ' The point is 2 px inside the node's bounds so that the hit test lands on the node and
        ' not on its edge.
        Dim at As Drawing.Point = node.Bounds.Location + New Drawing.Size(2, 2)
        ' OnMouseDown is raised directly in place of a real click; the menu read next is the one
        ' the handler left on the node.
        DialogAnswers.Raise(form.lvSourceFolders, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
        Return node.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray
    End Function

    ''' <summary>Dialog1 answers: the name, then OK.</summary>
    Private Shared Sub AnswerName(ByVal answers As DialogAnswers, ByVal name As String)
        ' The answer is queued and runs when Dialog1 opens; it sets the name and confirms with OK.
        answers.Add(Of Dialog1)(Sub(d)
                                    d.TextValue = name
                                    d.OK_Button.PerformClick()
                                End Sub)
    End Sub

    <Fact>
    Public Sub TreeMenusAddAndDeleteDataSourcesAndSpecsWithTheirFolders()
        Using tf As New TestFolder, form As New SettingsManager, answers As New DialogAnswers
            form.Show()
            ' The same name is given twice so the test can check that the duplicate is refused.
            For Each name As String In {"Lab", "Lab"}
                AnswerName(answers, name)
                form.AddSourceFolderToolStripMenuItem.PerformClick()
            Next
            ' The second "Lab" is refused.
            Assert.Equal(1, form.lvSourceFolders.Nodes.Count)
            ' Nodes("Lab") looks the node up by key, so the node's key is the name that was
            ' entered.
            Dim source = CType(form.lvSourceFolders.Nodes("Lab"), SettingsManager.CSVTreeNode)
            Assert.Equal({"Add CSV Spec", "Delete Data Source"}, RightClick(form, source))
            AnswerName(answers, "Daily")
            ' Items(0) is "Add CSV Spec", following the menu order asserted above.
            source.ContextMenuStrip.Items(0).PerformClick()
            Dim spec = CType(source.Nodes("Daily"), SettingsManager.CSVTreeNode)
            Assert.True(Directory.Exists(Path.Combine(ConfigManager.DataSourcesDirectory, "Lab", "Daily")))
            ' ExpandAll makes the spec node visible, so its bounds fall inside the tree for
            ' RightClick.
            form.lvSourceFolders.ExpandAll()

            ' Every right-click offers the node's own items.
            Assert.Equal({"Edit CSV Spec", "Delete CSV Spec"}, RightClick(form, spec))
            ' Alternating between the nodes checks that each right-click replaces the menu and
            ' does not keep the previous node's items.
            Assert.Equal({"Add CSV Spec", "Delete Data Source"}, RightClick(form, source))
            Assert.Equal({"Edit CSV Spec", "Delete CSV Spec"}, RightClick(form, spec))
            ' Items(1) is "Delete CSV Spec", which should remove both the folder and the tree
            ' node.
            spec.ContextMenuStrip.Items(1).PerformClick()
            Assert.False(Directory.Exists(spec.FilePath))
            Assert.Equal(0, source.Nodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FilterClientsIsStoredAtOnceAndFlagsAMissingReportName()
        Using tf As New TestFolder, form As New SettingsManager
            ' Nothing is saved explicitly, yet the value is expected in the config right after the
            ' check.
            form.chkROIClients.Checked = True
            Assert.Equal("True", ConfigManager.GetConfigValue("UseROIMatchingField", ""))
            ' The fresh config has no ROIReportName, so the error is shown beside the configure
            ' link.
            Assert.Equal("Filter report name is not configured", ErrorOn(form, form.lnkConfigureROI))
        End Using
    End Sub


    <Fact>
    Public Sub EmailPanelChecksARecipientAndSendsTheTestEmail()
        ' The SMTP server is declared last, so it is disposed first and the form and folder are
        ' cleaned up after it.
        Using tf As New TestFolder, form As New SettingsManager, answers As New DialogAnswers, smtp As New SmtpServer(587)
            form.Show()
            form.CheckBox1.Checked = True
            Dim view As jEmailSetupView = form.JEmailSetupView1
            view.txtServer.Text = "127.0.0.1"
            view.txtFromEmail.Text = "dtm@example.org"
            ' An invalid address is tried first; only the valid one is expected in the list.
            For Each recipient As String In {"not an address", "admin@example.org"}
                view.txtRecipient.Text = recipient
                view.btnAddRecipient.PerformClick()
            Next
            Assert.Equal({"admin@example.org"}, view.Setup.RecipientList.Cast(Of String))

            view.btnSendTest.PerformClick()

            ' Received stops the server before reading its output, so the test mail must already
            ' have been sent when the click returned.
            Dim mail As String = smtp.Received()
            Assert.Contains("Subject: CAREWare test email", mail)
            Assert.Contains("To: admin@example.org", mail)
        End Using
    End Sub

    <Fact>
    Public Sub ManualImportCopiesTheChosenCsvInAndProcessesIt()
        Using tf As New TestFolder, form As New SettingsManager, answers As New DialogAnswers
            Dim csm As CSVSettingsManager = ProcessingTests.LabSpec(tf)
            ' Map writes the value into the spec's csv_setting row and saves the spec.
            TestFolder.Map(csm, "csv_setting", "FileMoveSourceFolder", ConfigManager.SourceFolder)
            TestFolder.Map(csm, "csv_setting", "FileMoveSearchPattern", "*.csv")
            ' The chosen file sits in Output, outside the source folder, so finding it in
            ' CompletedSuccess shows that it was copied in and processed.
            Dim chosen As String = Path.Combine(tf.Root, "Output", "labs.csv")
            File.WriteAllText(chosen, ProcessingTests.AnnsLab)
            form.Show()
            answers.AddFile(chosen)

            DialogAnswers.Click(form.lnkManualImport)

            Assert.True(File.Exists(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb")))
            Assert.True(File.Exists(Path.Combine(ConfigManager.CompletedSuccessDirectory, "labs.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub StartServiceRunsTheImportUnderMonoServiceAndStopServiceEndsIt()
        Using tf As New TestFolder, form As New SettingsManager, answers As New DialogAnswers
            Dim csm As CSVSettingsManager = ProcessingTests.LabSpec(tf)
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "labs.csv"), ProcessingTests.AnnsLab)
            form.Show()
            ' The Finally block stops the service even when an assertion fails, so it does not
            ' outlive the temp folder.
            Try
                form.btnStartService.PerformClick()
                Assert.Equal("RUNNING", form.lblStatus.Text)
                Dim done As String = Path.Combine(ConfigManager.CompletedSuccessDirectory, "labs.csv")
                ' The loop waits up to 150 × 100 ms = 15 s for the processed file; after a timeout
                ' the assertion below fails.
                For i As Integer = 1 To 150
                    If File.Exists(done) Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.True(File.Exists(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb")))

                form.btnStopService.PerformClick()
                Assert.Equal("STOPPED", form.lblStatus.Text)
                Assert.True(form.btnStartService.Enabled)
            Finally
                ' The status is refreshed first so that btnStopService.Enabled shows whether the
                ' service still runs.
                form.UpdateServiceStatus()
                If form.btnStopService.Enabled Then form.StopService()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CtrlJWritesANewScreenGrabEachTime()
        Dim folder As String = Path.Combine(FileIO.SpecialDirectories.Desktop, "screenshots")
        ' made records whether the test created the folder; only then is the folder deleted, so
        ' existing screenshots are kept.
        Dim made As Boolean = Not Directory.Exists(folder)
        Directory.CreateDirectory(folder)
        ' Files already in the folder are counted first so that they do not affect the check.
        Dim before As Integer = Directory.GetFiles(folder).Length
        Try
            Using tf As New TestFolder, form As New SettingsManager
                form.Show()
                ' The handler is called twice directly; the count must rise by 2, so the second
                ' grab must not overwrite the first.
                form.me_KeyDown(form, New KeyEventArgs(Keys.Control Or Keys.J))
                form.me_KeyDown(form, New KeyEventArgs(Keys.Control Or Keys.J))
                Assert.Equal(before + 2, Directory.GetFiles(folder).Length)
            End Using
        Finally
            If made Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClickingTheXImageOfAjRichTextboxClearsItsText()
        ' DefaulText is the property's own spelling.
        Using form As New Form, box As New jRichTextbox With {.DefaulText = "Search"}
            form.Controls.Add(box)
            form.Show()
            ' The placeholder is set, but Text is still "", so the placeholder is not part of
            ' Text.
            Assert.Equal("", box.Text)
            box.Text = "abc"
            Assert.Equal("abc", box.Text)

            DialogAnswers.Click(box.PictureBox1)

            Assert.Equal("", box.Text)
            Assert.Equal("", box.TextBox1.Text)

            ' Setting Text to "" clears typed text as the X does, and the placeholder shows.
            box.Text = "xyz"
            ' Counting starts only after "xyz" is set, so only the clearing is counted.
            Dim changes As Integer = 0
            AddHandler box.TextChanged, Sub(s, e) changes += 1
            box.Text = ""
            ' Clearing raises TextChanged exactly once.
            Assert.Equal(1, changes)
            Assert.Equal("Search", box.TextBox1.Text)
            Assert.True(box.TextBox1.Font.Italic)
            ' When the box is empty, the X image is removed.
            Assert.Null(box.PictureBox1.Image)
        End Using
    End Sub
End Class
