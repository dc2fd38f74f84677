''' <summary>
''' Lets the user edit the settings for one import folder, kept by a CSVSettingsManager, and map the
''' columns of a sample CSV file to settings. The constructor makes sure the folder and its "Sample
''' File" subfolder exist, adds any mapping columns the settings table lacks, fills the controls
''' from the csv_setting rows, and calls SetSampleFileStatus, which runs loadElements to list the
''' fields of the sample file's first record in ListView1. Each list item carries its CSVSetting in
''' Tag; the mapping dialog and the clear-mapping menu replace or reset these tags. Excel files are
''' split into CSV files on a BackgroundWorker while a busy window is shown modally. On closing,
''' settingsDataSet builds a new table from the controls and the tagged items, and the manager saves
''' it.
''' </summary>
Public Class SettingsFileInterface
    Inherits ScreenGrabForm

    ''' <summary>
    ''' Root settings folder given to the constructor; the constructor creates it if it does not
    ''' exist.
    ''' </summary>
    Private mFilepath As String = ""
    ''' <summary>
    ''' Stays Nothing when the form is built in the designer, which is why FormClosing checks it
    ''' before saving.
    ''' </summary>
    Private mCSM As CSVSettingsManager = Nothing
    ''' <summary>
    ''' Set by bgworker_DoWork to the CSV paths that HandleExcelFile returns; tryToGetSampleFile
    ''' reads it once the worker is done and deletes those files.
    ''' </summary>
    Private mParsedFiles As List(Of String)
    ''' <summary>
    ''' Full path of the "Sample File" subfolder, which holds the copied sample CSV.
    ''' </summary>
    Private mSampleFilePath As String = ""
    Private mSampleFileName As String = "" 'IMPORTANT - always set UNLESS doing an excel import
    ''' <summary>
    ''' True while a mouse button is held on ListView1, so mouse clicks cannot change the required
    ''' checkboxes; a change made while no button is down goes through.
    ''' </summary>
    Private inhibitAutoCheck As Boolean
    ''' <summary>
    ''' Filter text from the last mapping dialog closed with OK, passed to the next dialog so it
    ''' opens with the same filter.
    ''' </summary>
    Private mLastFilter As String = ""
    ''' <summary>
    ''' Gets a "position - field" label for each sample column that loadElements matches to a
    ''' setting.
    ''' </summary>
    Private mSourceFieldList As New List(Of String)
    ''' <summary>
    ''' Shown in the mapping column (subitem 3) for sample columns that have no setting.
    ''' </summary>
    Public Const UnmappedLabel As String = "<Double Click To Set>"
    ''' <summary>
    ''' Copies of the column items that loadElements builds, without NA items; the mapping dialog
    ''' gets these, and later edits to the list items do not show in them.
    ''' </summary>
    Private mSourceFileItems As List(Of ListViewItem) = Nothing

    ''' <summary>
    ''' Runs the Excel parse off the UI thread.
    ''' </summary>
    Friend WithEvents bgworker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Shown modally while bgworker runs; RunWorkerCompleted closes it, and control then returns to
    ''' tryToGetSampleFile.
    ''' </summary>
    Private busyWindow As jBusyWindow

    ''' <summary>
    ''' Setup runs only outside the designer. The order matters: the sample file name must be found
    ''' before SetSampleFileStatus, which fills the list. The settings readers throw if the
    ''' FileMoveSearchPattern, NumHeaderRows, FileMoveSourceFolder or UseHeaderRecord row is
    ''' missing, and that exception leaves the constructor.
    ''' </summary>
    Public Sub New(ByVal pFilePath As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If DesignMode = False Then
            mFilepath = pFilePath
            If Not System.IO.Directory.Exists(mFilepath) Then
                System.IO.Directory.CreateDirectory(mFilepath)
            End If
            mCSM = New CSVSettingsManager(mFilepath)
            ' The missing columns are added to the loaded table in memory only; existing rows hold
            ' DBNull in them.
            Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)

            'Put in mapping columns if they're not there (migration from limited versions, might get rid of this eventually)
            If Not tbl.Columns.Contains("required") Then
                tbl.Columns.Add(New DataColumn("required", GetType(System.Boolean)))
            End If
            If Not tbl.Columns.Contains("DefaultValue") Then
                tbl.Columns.Add(New DataColumn("DefaultValue", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("MergeValue") Then
                tbl.Columns.Add(New DataColumn("MergeValue", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("SplitValue") Then
                tbl.Columns.Add(New DataColumn("SplitValue", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("ROIValue") Then
                tbl.Columns.Add(New DataColumn("ROIValue", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("ClientMatchingStyle") Then
                tbl.Columns.Add(New DataColumn("ClientMatchingStyle", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("RecNum") Then
                tbl.Columns.Add(New DataColumn("RecNum", GetType(System.String)))
            End If
            If Not tbl.Columns.Contains("MapFileValue") Then
                tbl.Columns.Add(New DataColumn("MapFileValue", GetType(System.String)))
            End If

            mSampleFilePath = System.IO.Path.Combine(mFilepath, "Sample File")
            If Not System.IO.Directory.Exists(mSampleFilePath) Then
                System.IO.Directory.CreateDirectory(mSampleFilePath)
            End If
            ' Only .csv files in the subfolder are looked at, and the first path GetFiles returns
            ' is used.
            Dim al As String() = System.IO.Directory.GetFiles(mSampleFilePath, "*.csv")
            If al.Length > 0 Then
                mSampleFileName = System.IO.Path.GetFileName(al(0)) 'For now, we only allow one file in here
            End If
            ' When a sample file was found, this also loads ListView1.
            SetSampleFileStatus()
            txtSearchFilter.Text = searchFilterFromSettings()
            NumHeaderRows.Text = numHeaderRowsFromSettings()
            txtMovePath.Text = movePathFromSettings()
            ' The checkbox is set first because enableDisableDiffDest empties the text box
            ' whenever it is unchecked; the stored folder is written in afterwards. The first call
            ' can also add a missing DiffDestFolder row.
            If Not diffDestFolderFromSettings() = "" Then
                CheckBox2.Checked = True
            End If
            enableDisableDiffDest()
            txtDiffDestFolder.Text = diffDestFolderFromSettings()
            CheckBox1.Checked = usesHeaderFromSettings()
            ' Set explicitly because CheckedChanged fires only when the value changes, so it does
            ' not run when the stored value is already False.
            NumHeaderRows.Enabled = CheckBox1.Checked

            ' The stored style is selected only if it matches an item in the combo; anything else,
            ' including a blank value, falls back to the first item.
            Dim style As String = mCSM.GetMiscSetting("ClientMatchingStyle")
            If cmbClientMatchingStyle.Items.Contains(style) Then
                cmbClientMatchingStyle.SelectedItem = style
            Else
                cmbClientMatchingStyle.SelectedIndex = 0
            End If
            cmbClientMatchingStyle.Refresh()


            SetToolTips()
        End If
    End Sub

    ''' <summary>
    ''' Unchecking empties the folder text, so the next save writes a blank DiffDestFolder value.
    ''' </summary>
    Public Sub enableDisableDiffDest()
        txtDiffDestFolder.Enabled = CheckBox2.Checked
        Button2.Enabled = CheckBox2.Checked
        If Not CheckBox2.Checked Then
            txtDiffDestFolder.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads and writes the form's caption.
    ''' </summary>
    Public Property Title As String
        Set(value As String)
            Me.Text = value
        End Set
        Get
            Return Me.Text
        End Get
    End Property

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            ' The dialog opens at the current move path; Cancel leaves the text box unchanged.
            Dim f As New FolderBrowserDialog
            f.SelectedPath = txtMovePath.Text
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtMovePath.Text = f.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred trying to set the file move folder: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves on every close. The whole spec DataSet is rebuilt from the controls and list items,
    ''' replacing the loaded one, so any loaded row without a tagged list item is left out. An error
    ''' is shown, but the close is not cancelled.
    ''' </summary>
    Private Sub SettingsFileInterface_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not IsNothing(mCSM) Then
                mCSM.CSVSpecDS = settingsDataSet()
                mCSM.SaveConfig()
            End If
        Catch ex As Exception
            MessageBox.Show("Error closing form:" & ex.Message)
        End Try
    End Sub

    Private Sub lnkSampleFile_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSampleFile.LinkClicked
        Try
            ' Clears earlier error markers, because a new choice may succeed.
            ClearAllErrors()
            tryToGetSampleFile()
        Catch ex As Exception
            MessageBox.Show("Error setting template file:" & ex.Message)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Try
            ' Edits the selected item; with no single selection it adds a constant item instead
            ' (see OpenMappingForm).
            OpenMappingForm()
        Catch ex As Exception
            MessageBox.Show("An error occurred setting the matching PDI Field: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the tagged setting in place instead of dropping it. The next save then writes
    ''' ElementPosition "-1", and loadElements' filter skips that row on the next load. The item's
    ''' checkbox is not changed.
    ''' </summary>
    Private Sub ClearMappingToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ClearMappingToolStripMenuItem.Click
        If ListView1.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim lvi As ListViewItem = ListView1.SelectedItems(0)
        Dim pdiSetting As CSVSetting = lvi.Tag

        If (Not IsNothing(pdiSetting)) Then
            pdiSetting.ElementPosition = "-1"
            pdiSetting.DefaultValue = ""
            pdiSetting.MergeValue = ""
            pdiSetting.SplitValue = ""
            pdiSetting.ROIValue = ""
            pdiSetting.RecNum = "1"
        End If

        ' Subitem 1 holds the column position or "NA". An NA item has no sample column to fall
        ' back to, so it is removed, and its setting is then not saved.
        If lvi.SubItems(1).Text.ToUpper = "NA" Then
            ListView1.Items.Remove(lvi)
        Else
            lvi.SubItems(3).Text = UnmappedLabel
        End If
        ListView1.Refresh()
    End Sub

    Private Sub listView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDown
        ' Mouse-driven check changes are blocked from here until MouseUp.
        inhibitAutoCheck = True
    End Sub

    Private Sub listView1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseUp
        inhibitAutoCheck = False
    End Sub

    Private Sub listView1_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        If inhibitAutoCheck = True Then
            ' Keeps the current state, so the check change becomes a no-op.
            e.NewValue = e.CurrentValue
        End If
    End Sub

    ''' <summary>
    ''' Mono's ListView applies a mouse toggle whatever ItemCheck set, so it is undone here.
    ''' </summary>
    Private Sub listView1_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        If inhibitAutoCheck = True Then
            ' The flag is cleared during the flip because setting Checked raises ItemCheck again,
            ' which would otherwise cancel it; the flag is set back because the button is still
            ' down.
            inhibitAutoCheck = False
            e.Item.Checked = Not e.Item.Checked
            inhibitAutoCheck = True
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first record of the sample file, header or not, and adds one item per field.
    ''' An item takes a setting when a row's ElementPosition equals the field's zero-based index.
    ''' Then one item is added for each setting whose position is NA. With no sample file the list
    ''' is left as it was.
    ''' </summary>
    Private Sub loadElements()
        If mSampleFileName = "" Then
            Exit Sub
        End If
        ' The file is opened outside the Try, so a failure to open it goes to the caller.
        Dim s As System.IO.FileStream = New IO.FileStream(System.IO.Path.Combine(mSampleFilePath, mSampleFileName), IO.FileMode.Open, IO.FileAccess.Read)
        Dim parser As Microsoft.VisualBasic.FileIO.TextFieldParser = New Microsoft.VisualBasic.FileIO.TextFieldParser(s)
        ListView1.Items.Clear()

        Try
            Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
            ' Skips csv_setting rows and cleared mappings ("-1"); rows holding a number or NA
            ' remain.
            Dim rows() As DataRow = tbl.Select("TableName <> 'csv_setting' AND ElementPosition <> '-1'")
            mSourceFileItems = New List(Of System.Windows.Forms.ListViewItem)

            ' The comment token and delimiter come from the application config and default to "#"
            ' and ",".
            Dim commentToken As String = ConfigManager.GetConfigValue("CommentToken", "#")
            Dim delimiter As String = ConfigManager.GetConfigValue("FileDelimiter", ",")
            parser.CommentTokens = New String() {commentToken}
            parser.SetDelimiters(New String() {delimiter})
            ' A quoted field may contain the delimiter.
            parser.HasFieldsEnclosedInQuotes = True

            ' For an empty file, no column items are made, but NA items are still added below.
            If Not parser.EndOfData Then
                Dim fields As String() = parser.ReadFields()

                For Each field As String In fields
                    ' The list was cleared and only column items have been added so far, so this
                    ' is the field's index: 0, 1, 2 and so on.
                    Dim pos As Integer = ListView1.Items.Count
                    Dim lvi As ListViewItem
                    Dim templateFieldString As String = UnmappedLabel
                    Dim pdiSetting As CSVSetting = Nothing
                    Dim RecNumber As String = "1"

                    ' The first matching row wins, and later rows with the same position are
                    ' ignored. For example, field "DOB" at index 2 with a row whose
                    ' ElementPosition is "2" gets the label "2 - DOB" and that row's setting.
                    For Each row As DataRow In rows
                        Try
                            If row.Item("ElementPosition").ToString = pos.ToString Then
                                Dim strName As String = pos.ToString & " - " & field
                                ' A blank header field still gets a label: at index 4 it becomes
                                ' "4 - Column 4".
                                If field = "" Then strName = strName & "Column " & pos.ToString
                                mSourceFieldList.Add(strName)
                                pdiSetting = New CSVSetting(row)
                                templateFieldString = pdiSetting.PDITemplateFieldString()
                                RecNumber = pdiSetting.RecNum
                                Exit For
                            End If
                        Catch ex As Exception
                            MsgBox("Error creating setting: " & ex.Message)
                        End Try
                    Next
                    ' Subitems are: blank (checkbox column), position, field text, mapping text,
                    ' RecNum. An unmatched column shows UnmappedLabel and RecNum "1".
                    lvi = New ListViewItem(New String() {"", pos, field, templateFieldString, RecNumber})
                    lvi.Tag = pdiSetting
                    ' Checked only when a setting exists and is marked Required.
                    lvi.Checked = Not IsNothing(pdiSetting) AndAlso pdiSetting.Required
                    ListView1.Items.Add(lvi)
                    mSourceFileItems.Add(lvi.Clone)
                Next
            End If

            ' The ToUpper makes "na" and "NA" both count as settings tied to no column.
            For Each row As DataRow In rows
                If row.Item("ElementPosition").ToString.ToUpper = "NA" Then
                    Dim pdiSetting As New CSVSetting(row)
                    Dim lvi As New ListViewItem(New String() {"", "NA", "NA", pdiSetting.PDITemplateFieldString(), pdiSetting.RecNum})
                    lvi.Tag = pdiSetting
                    lvi.Checked = pdiSetting.Required
                    ListView1.Items.Add(lvi)
                End If
            Next
        Catch ex As Exception
            ' The list is left with whatever items were added before the error.
            MsgBox("Error loading elements: " & ex.Message)
        Finally
            s.Flush()
            parser.Close()
        End Try
    End Sub

    Public Sub SetToolTips()
        Dim filterToolTip As String = "Moves files that have this search string in the file name. Wildcards (*) are allowed."
        filterToolTip = filterToolTip & vbCrLf
        filterToolTip = filterToolTip & " For example, using *client* moves any file with 'client' anywhere in the file name, while client* moves only files that begin with 'client'. "
        GetToolTip.SetToolTip(txtSearchFilter, filterToolTip)
        GetToolTip.SetToolTip(Me.Label1, filterToolTip)
        GetToolTip.SetToolTip(CheckBox1, "Check if the first line of this file is a header record")
        GetToolTip.SetToolTip(lnkSampleFile, "Click to set template file")
    End Sub

    ''' <summary>
    ''' The value is stored in the ElementPosition field of the csv_setting row; a blank value
    ''' becomes "*.*".
    ''' </summary>
    Private Function searchFilterFromSettings() As String
        Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
        Dim rows() As DataRow = tbl.Select("ElementName = 'FileMoveSearchPattern'")
        If rows.Length = 0 Then
            Throw New Exception("Settings file is missing element: FileMoveSearchPattern")
        End If
        Dim searchFilter As String = nzStr(rows(0).Item("ElementPosition"))
        If searchFilter = "" Then
            searchFilter = "*.*"
        End If
        Return searchFilter
    End Function

    ''' <summary>
    ''' Uses the same lookup and blank fallback as searchFilterFromSettings. When the constructor
    ''' assigns a non-integer result, NumHeaderRows_TextChanged replaces it with "1".
    ''' </summary>
    Private Function numHeaderRowsFromSettings() As String
        Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
        Dim rows() As DataRow = tbl.Select("ElementName = 'NumHeaderRows'")
        If rows.Length = 0 Then
            Throw New Exception("Settings file is missing element: NumHeaderRows")
        End If
        Dim searchFilter As String = nzStr(rows(0).Item("ElementPosition"))
        If searchFilter = "" Then
            searchFilter = "*.*"
        End If
        Return searchFilter
    End Function

    ''' <summary>
    ''' Has no fallback, so a blank stored path stays blank.
    ''' </summary>
    Private Function movePathFromSettings() As String
        Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
        Dim rows() As DataRow = tbl.Select("ElementName = 'FileMoveSourceFolder'")
        If rows.Length = 0 Then
            Throw New Exception("Settings file is missing element: FileMoveSourceFolder")
        End If
        Dim searchFilter As String = nzStr(rows(0).Item("ElementPosition"))
        Return searchFilter
    End Function

    ''' <summary>
    ''' Unlike the other readers, a missing row is not an error. A blank DiffDestFolder row is added
    ''' to the loaded table so later reads find it, and "" is returned.
    ''' </summary>
    Private Function diffDestFolderFromSettings() As String
        Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
        Dim rows() As DataRow = tbl.Select("ElementName = 'DiffDestFolder'")
        If rows.Length = 0 Then
            Dim newRow = mCSM.CSVSpecDS.Tables(0).NewRow
            newRow("TableName") = "csv_setting"
            newRow("ElementName") = "DiffDestFolder"
            newRow("ElementPosition") = ""
            newRow("MaxLength") = -1
            mCSM.CSVSpecDS.Tables(0).Rows.Add(newRow)
            Return ""
        End If
        Dim diffDestFolder As String = nzStr(rows(0).Item("ElementPosition"))
        Return diffDestFolder
    End Function

    ''' <summary>
    ''' Only "1" means True; "0", blank or any other text gives False.
    ''' </summary>
    Private Function usesHeaderFromSettings() As Boolean
        Dim tbl As DataTable = mCSM.CSVSpecDS.Tables(0)
        Dim rows() As DataRow = tbl.Select("ElementName = 'UseHeaderRecord'")
        If rows.Length = 0 Then
            Throw New Exception("Settings file is missing element: UseHeaderRecord")
        End If
        Dim usesHeader As String = nzStr(rows(0).Item("ElementPosition"))
        If usesHeader = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A CSV is copied over any file of the same name in the Sample File folder, the other CSVs
    ''' there are deleted, and the list is reloaded. An Excel file is first split into CSV files,
    ''' one of which the user picks. Any other extension does nothing. The extension checks ignore
    ''' case.
    ''' </summary>
    Private Sub tryToGetSampleFile()
        Dim f As New OpenFileDialog
        f.Filter = "CSV Files |*.csv|Excel files |*.xls*|All files |*.*"
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Not f.FileName = "" Then
                If f.FileName.ToUpper.EndsWith(".CSV") Then
                    mSampleFileName = System.IO.Path.GetFileName(f.FileName)
                    System.IO.File.Copy(f.FileName, System.IO.Path.Combine(mSampleFilePath, mSampleFileName), True)
                    ClearOutExtraFiles(mSampleFilePath, mSampleFileName)
                    SetSampleFileStatus()
                ElseIf f.FileName.ToUpper.EndsWith(".XLS") OrElse f.FileName.ToUpper().EndsWith(".XLSX") Then
                    ' The worker starts before ShowDialog. The modal busy window blocks this
                    ' method until RunWorkerCompleted closes it, so mParsedFiles is read only
                    ' after parsing has finished.
                    bgworker.RunWorkerAsync(f.FileName)
                    busyWindow = New jBusyWindow("Parsing Excel file")
                    busyWindow.ShowDialog()
                    ' Nothing here means this parse did not set the list: DoWork clears the field
                    ' first, and leaves it cleared when parsing throws.
                    If Not IsNothing(mParsedFiles) Then
                        Dim fDialog2 As New OpenFileDialog
                        fDialog2.Filter = "CSV Files |*.csv"
                        fDialog2.Title = "Choose a template file"
                        ' The second dialog opens in the folder of the first parsed file.
                        fDialog2.InitialDirectory = System.IO.Path.GetDirectoryName(mParsedFiles(0))
                        fDialog2.Multiselect = False
                        If fDialog2.ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim fn2 As String = fDialog2.FileName
                            If Not fn2 = "" Then
                                Dim newFn2 As String = System.IO.Path.Combine(mSampleFilePath, System.IO.Path.GetFileName(fDialog2.FileName))
                                System.IO.File.Copy(fDialog2.FileName, newFn2, True)
                                mSampleFileName = System.IO.Path.GetFileName(newFn2)
                                ' Other CSVs in the Sample File folder are removed only when a
                                ' template was chosen; on cancel the previous sample name stays.
                                ClearOutExtraFiles(mSampleFilePath, System.IO.Path.GetFileName(fDialog2.FileName))
                            End If
                        End If

                        'Clear out other parsed files
                        For Each sFile As String In mParsedFiles
                            System.IO.File.Delete(sFile)
                        Next
                        ' A sample taken from Excel is treated as having a header record.
                        CheckBox1.Checked = True
                        SetSampleFileStatus()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called on every change of sample file and is the only caller of loadElements. With no sample
    ''' name it marks the link with an error and disables GroupBox2. Otherwise it moves the link 4
    ''' pixels right of the file name label and reloads the list.
    ''' </summary>
    Public Sub SetSampleFileStatus()
        If mSampleFileName = "" Then
            SetError(lnkSampleFile, "Sample File is not set. You must select one to process files.")
            lblTemplateFileName.Text = "No sample file"
            GroupBox2.Enabled = False
        Else
            lblTemplateFileName.Text = mSampleFileName
            GroupBox2.Enabled = True
            lnkSampleFile.Left = lblTemplateFileName.Left + lblTemplateFileName.Width + 4
            SetError(lblTemplateFileName, "")
            loadElements()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every .csv in the folder except fileToKeep, ignoring case; files with other
    ''' extensions stay. With a.csv, B.CSV and notes.txt and fileToKeep "b.csv", only a.csv is
    ''' deleted.
    ''' </summary>
    Public Sub ClearOutExtraFiles(ByVal directoryPath As String, ByVal fileToKeep As String)
        Dim sa() As String = System.IO.Directory.GetFiles(directoryPath)
        For Each sFile As String In sa
            If Not System.IO.Path.GetFileName(sFile).ToUpper = fileToKeep.ToUpper Then
                If System.IO.Path.GetExtension(sFile).ToUpper() = ".CSV" Then
                    System.IO.File.Delete(sFile)
                End If
            End If
        Next
    End Sub

    Private Sub bgworker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgworker.DoWork
        ' Reset first so that a failed parse leaves Nothing behind, not the list from an earlier
        ' import.
        mParsedFiles = Nothing
        Try
            mParsedFiles = mainFileProcessor.instance.HandleExcelFile(e.Argument)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error parsing file")
        End Try
    End Sub

    Private Sub bgworker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgworker.RunWorkerCompleted
        ' Closing the busy window ends its ShowDialog in tryToGetSampleFile.
        If Not IsNothing(busyWindow) Then
            busyWindow.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the table to save: the csv_setting rows from the controls come first, then one row
    ''' per tagged list item. Only "required" is typed (Boolean); the other columns hold strings.
    ''' </summary>
    Private Function settingsDataSet() As DataSet
        Dim table As New DataTable("DataElementsConfig")
        table.Columns.Add(New System.Data.DataColumn("TableName"))
        table.Columns.Add(New System.Data.DataColumn("ElementName"))
        table.Columns.Add(New System.Data.DataColumn("ElementPosition"))
        table.Columns.Add(New System.Data.DataColumn("DataType"))
        table.Columns.Add(New System.Data.DataColumn("MaxLength"))
        table.Columns.Add(New System.Data.DataColumn("required", GetType(System.Boolean)))
        table.Columns.Add(New System.Data.DataColumn("DefaultValue"))
        table.Columns.Add(New System.Data.DataColumn("MergeValue"))
        table.Columns.Add(New System.Data.DataColumn("SplitValue"))
        table.Columns.Add(New System.Data.DataColumn("ROIValue"))
        table.Columns.Add(New System.Data.DataColumn("RecNum"))
        table.Columns.Add(New System.Data.DataColumn("HasAnyValueYesNo"))
        table.Columns.Add(New System.Data.DataColumn("MapFileValue"))

        addCSVSettingRows(table)
        addPDIMappingRows(table)

        Dim ds As New DataSet
        ds.Tables.Add(table)
        Return ds
    End Function

    ''' <summary>
    ''' Follows list order. Untagged items, which are columns shown as UnmappedLabel, are skipped.
    ''' Cleared mappings still have tags and are written with position "-1".
    ''' </summary>
    Private Sub addPDIMappingRows(ByVal table As DataTable)
        For Each lvi As ListViewItem In ListView1.Items
            If Not IsNothing(lvi.Tag) Then
                Dim row As DataRow = table.NewRow
                Dim pdiSetting As CSVSetting = lvi.Tag
                row.Item("TableName") = pdiSetting.TableName
                row.Item("ElementName") = pdiSetting.ElementName
                row.Item("ElementPosition") = pdiSetting.ElementPosition
                row.Item("DataType") = pdiSetting.DataType
                row.Item("MaxLength") = pdiSetting.MaxLength
                ' The checkbox, not the setting's Required value, decides this; the "True"/"False"
                ' text goes into the Boolean column.
                row.Item("required") = lvi.Checked.ToString
                row.Item("DefaultValue") = pdiSetting.DefaultValue
                row.Item("MergeValue") = pdiSetting.MergeValue
                row.Item("SplitValue") = pdiSetting.SplitValue
                row.Item("ROIValue") = pdiSetting.ROIValue
                row.Item("RecNum") = pdiSetting.RecNum
                row.Item("HasAnyValueYesNo") = pdiSetting.HasAnyValueYesNo
                row.Item("MapFileValue") = pdiSetting.MapFileValue
                table.Rows.Add(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes nine csv_setting rows with the same shape, each value in ElementPosition and
    ''' MaxLength -1. Six take their values from controls and three are fixed at "1".
    ''' </summary>
    Private Sub addCSVSettingRows(ByVal table As DataTable)
        Dim row As DataRow = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "UseHeaderRecord"
        ' Stored as "1"/"0", which usesHeaderFromSettings reads back.
        Dim val As String = "0"
        If CheckBox1.Checked Then
            val = "1"
        End If
        row.Item("ElementPosition") = val
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "NumHeaderRows"
        row.Item("ElementPosition") = NumHeaderRows.Text
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "FileMoveSearchPattern"
        row.Item("ElementPosition") = txtSearchFilter.Text
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "FileMoveSourceFolder"
        row.Item("ElementPosition") = txtMovePath.Text
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "DiffDestFolder"
        row.Item("ElementPosition") = txtDiffDestFolder.Text
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)


        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "ClientMatchingStyle"
        ' The combo's text is saved; on load the constructor reselects it only if it matches one
        ' of the items.
        row.Item("ElementPosition") = cmbClientMatchingStyle.Text
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "RecNum"
        row.Item("ElementPosition") = "1"
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "HasAnyValueYesNo"
        row.Item("ElementPosition") = "1"
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

        row = table.NewRow
        row.Item("TableName") = "csv_setting"
        row.Item("ElementName") = "MapFileValue"
        row.Item("ElementPosition") = "1"
        row.Item("DataType") = "String"
        row.Item("MaxLength") = -1
        table.Rows.Add(row)

    End Sub

    ''' <summary>
    ''' Nothing and DBNull both become ""; any other value uses its ToString.
    ''' </summary>
    Private Function nzStr(ByVal value As Object) As String
        If IsNothing(value) OrElse value Is DBNull.Value Then
            Return ""
        Else
            Return value.ToString
        End If
    End Function

    ''' <summary>
    ''' Only an actual Boolean passes through; anything else, including the string "True", gives
    ''' False.
    ''' </summary>
    Private Function nzBool(ByVal value As Object) As Boolean
        If TypeOf (value) Is Boolean Then
            Return value
        Else
            Return False
        End If
    End Function

    Private Sub AddDefaultValueMapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AddDefaultValueMapToolStripMenuItem.Click
        Try
            ' Opens the same dialog as double-clicking the list.
            OpenMappingForm()
        Catch ex As Exception
            MsgBox("Error adding default value map: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' With exactly one item selected, the dialog edits that item; with none or several selected,
    ''' it starts a new constant NA mapping. On OK the filter is remembered and the dialog's setting
    ''' replaces the tag and display text; a new item is added when none was selected. On Cancel
    ''' nothing changes.
    ''' </summary>
    Public Sub OpenMappingForm()
        Dim pdiFieldMatchForm As PDIFieldMatcher
        Dim lvi As ListViewItem = Nothing
        If ListView1.SelectedItems.Count = 1 Then
            lvi = ListView1.SelectedItems(0)
            pdiFieldMatchForm = New PDIFieldMatcher(lvi.SubItems(1).Text, lvi.SubItems(2).Text, lvi.Tag, mLastFilter, mSourceFileItems)
        Else
            pdiFieldMatchForm = New PDIFieldMatcher("NA", "NA", Nothing, mLastFilter, mSourceFileItems)
            pdiFieldMatchForm.FieldMatchType = PDIFieldMatcher.FieldMatchType_.Constant
        End If
        pdiFieldMatchForm.FilePath = System.IO.Path.Combine(mFilepath, "Sample File")

        If pdiFieldMatchForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            mLastFilter = pdiFieldMatchForm.txtFilterText.Text
            Dim pdiFM As CSVSetting = pdiFieldMatchForm.PDIFieldMatchDetail
            If IsNothing(lvi) Then
                ' The new item's field column shows "NA" for an NA position, otherwise the
                ' setting's ElementName.
                lvi = New ListViewItem(New String() {"", pdiFM.ElementPosition, _
                                   IIf(pdiFM.ElementPosition = "NA", "NA", pdiFM.ElementName), pdiFM.PDITemplateFieldString(), _
                                    pdiFM.RecNum})
                lvi.Tag = pdiFM
                ListView1.Items.Add(lvi)
            End If
            ' For an existing item this replaces the old setting, so the next save writes the
            ' dialog's result.
            lvi.Tag = pdiFM
            lvi.SubItems(3).Text = pdiFM.PDITemplateFieldString()
            lvi.SubItems(4).Text = pdiFM.RecNum
            ListView1.Refresh()
        End If
    End Sub

    Private Sub NumHeaderRows_TextChanged(sender As System.Object, e As System.EventArgs) Handles NumHeaderRows.TextChanged
        Dim num As Integer
        ' Any non-integer text, such as "" or "2a", becomes "1". Setting Text raises this event
        ' again, but "1" parses, so it stops there.
        If Not Int32.TryParse(NumHeaderRows.Text, num) Then
            NumHeaderRows.Text = "1"
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        NumHeaderRows.Enabled = CheckBox1.Checked
        ' Without a header record the count goes back to "1" and the box is disabled.
        If Not CheckBox1.Checked Then
            NumHeaderRows.Text = "1"
        End If
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox2.CheckedChanged
        ' Keeps the folder box and its browse button in step with the checkbox.
        enableDisableDiffDest()
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtDiffDestFolder.TextChanged

    End Sub

    Private Sub SettingsFileInterface_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            Dim f As New FolderBrowserDialog
            ' The dialog opens at the current destination folder; Cancel keeps it.
            f.SelectedPath = txtDiffDestFolder.Text
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtDiffDestFolder.Text = f.SelectedPath
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred trying to set the file move folder: " & ex.Message)
        End Try
    End Sub

End Class
