Imports System.Windows.Forms

''' <summary>
''' The CSV spec: its settings file, the spec editor, and the rules of the mappings it holds.
''' </summary>
Public Class SpecTests

    ''' <summary>
    ''' Two editor sessions check the spec's round trip: the first creates the settings file and the
    ''' sample folder, and the second reads back an edit that was saved through CSVSettingsManager
    ''' in between.
    ''' </summary>
    <Fact>
    Public Sub SpecEditorCreatesTheSpecListsTheSampleColumnsAndKeepsRequiredFlags()
        Using tf As New TestFolder
            ' The spec folder is not created beforehand, so the first editor is expected to create
            ' it along with its settings file and its "Sample File" subfolder.
            Dim folder As String = Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs")
            Using editor As New SettingsFileInterface(folder)
                Assert.True(File.Exists(Path.Combine(folder, ConfigManager.SettingsFileName)))
                Assert.True(Directory.Exists(Path.Combine(folder, "Sample File")))
                editor.Show()
                editor.Close()
            End Using

            ' A new CSVSettingsManager reads the settings file from disk after the editor has
            ' closed, so the edit below starts from what the editor actually saved.
            Dim csm As New CSVSettingsManager(folder)
            ' Select returns an array and (0) takes its first match, so this throws if the spec
            ' has no exp_client FirstName row.
            Dim first As DataRow = csm.CSVSpecDS.Tables(0).Select("TableName = 'exp_client' AND ElementName = 'FirstName'")(0)
            ' Position "0" maps FirstName to the sample's first column, "First", which is why the
            ' editor later shows this mapping on item 0.
            first("ElementPosition") = "0"
            first("required") = True
            csm.SaveConfig()
            ' The sample header has two columns, so the list should hold exactly two items: column
            ' 0 mapped and column 1 unmapped.
            File.WriteAllText(Path.Combine(folder, "Sample File", "sample.csv"), "First,Last" & vbCrLf)

            Using editor As New SettingsFileInterface(folder)
                Dim list As ListView = editor.ListView1
                Assert.Equal(2, list.Items.Count)
                ' SubItems(3) holds the mapping's description; the MaxLength of -1 is the value
                ' the spec row already holds.
                Assert.Equal("Table: exp_client; Field: FirstName; Type: String; MaxLength: -1", list.Items(0).SubItems(3).Text)
                ' The item's check box mirrors the required flag that was set to True and saved
                ' above.
                Assert.True(list.Items(0).Checked)
                Assert.Equal(SettingsFileInterface.UnmappedLabel, list.Items(1).SubItems(3).Text)
                editor.Show()
                ' A click that toggles a box while the mouse is down on the list is undone.
                DialogAnswers.Raise(list, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                ' The box is unchecked between the mouse-down and mouse-up events, just as a click
                ' on the box would do it.
                list.Items(0).Checked = False
                DialogAnswers.Raise(list, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                ' After mouse-up the box is checked again, so the required flag was not cleared.
                Assert.True(list.Items(0).Checked)
                editor.Close()
            End Using
            ' A third manager reads the file after the editor closed, which shows that closing did
            ' not save required as False.
            Dim saved As DataRow = New CSVSettingsManager(folder).CSVSpecDS.Tables(0).Select("TableName = 'exp_client' AND ElementName = 'FirstName'")(0)
            Assert.Equal("True", saved("required").ToString)
        End Using
    End Sub

    ''' <summary>
    ''' Filter Clients: a column mapped as the filter matching field keeps the rows whose value is
    ''' on the ROI report and leaves the others out.
    ''' </summary>
    <Fact>
    Public Sub RoiFilterKeepsOnlyClientsOnTheReport()
        Using tf As New TestFolder
            Dim csm As CSVSettingsManager = ProcessingTests.LabSpec(tf)
            ' "6" is the Id column's index in the labs.csv header written below (First=0 … Id=6);
            ' the same value comes back as roi.ElementPosition.
            Dim matcher As New PDIFieldMatcher("6", "Id", Nothing, "", Nothing)
            matcher.FieldMatchType = PDIFieldMatcher.FieldMatchType_.ROIMatch
            ' The property is read back to check that the setter took the ROI match type.
            Assert.Equal(PDIFieldMatcher.FieldMatchType_.ROIMatch, matcher.FieldMatchType)
            ' This value matches the ClientID element in the roi.xml report written below.
            matcher.txtDefaultValue.Text = "ClientID"
            ' SaveAndClose fills PDIFieldMatchDetail, which the next line reads.
            matcher.SaveAndClose()
            Dim roi As CSVSetting = matcher.PDIFieldMatchDetail
            ' Rows.Add takes its values in the spec table's column order, so this list must follow
            ' that layout; the empty strings fill the columns this mapping leaves blank.
            csm.CSVSpecDS.Tables(0).Rows.Add(roi.TableName, roi.ElementName, roi.ElementPosition, roi.DataType, roi.MaxLength, "", "", "", roi.ROIValue, roi.RecNum, roi.HasAnyValueYesNo, "")
            csm.SaveConfig()
            ' The report lists A1 and C3: Ann (A1) is on it, Bob (B2) is not, and C3 has no CSV
            ' row.
            File.WriteAllText(Path.Combine(ConfigManager.SourceFolder, "roi.xml"), "<Report><Client><ClientID>A1</ClientID></Client><Client><ClientID>C3</ClientID></Client></Report>")
            ' The report name is the bare file name, and roi.xml was written into SourceFolder
            ' above; the next setting turns the filter on.
            ConfigManager.SetConfigValue("ROIReportName", "roi.xml")
            ConfigManager.SetConfigValue("UseROIMatchingField", "True")
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "labs.csv"), "First,Last,DOB,Gender,Test,Date,Id" & vbCrLf & "Ann,Lee,01/02/1980,F,CD4,03/04/2020,A1" & vbCrLf & "Bob,Ray,05/06/1970,M,VL,07/08/2021,B2" & vbCrLf)

            ' The results are read right after this call, so the test expects the whole processing
            ' pass to finish before it returns.
            mainFileProcessor.instance.ProcessFiles()

            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb"))
            Dim clients As DataTable = db.GetData("Select * from exp_client", "exp_client").Tables(0)
            ' Only Ann's row remains, because Bob's Id B2 is not on the report.
            Assert.Equal({"Ann"}, clients.Rows.Cast(Of DataRow).Select(Function(r) r("cln_first_name").ToString))
        End Using
    End Sub

    <Fact>
    Public Sub SampleFileChangeConvertsAWorkbookWithThePlugInAndTakesTheChosenCsv()
        ' The file answers are queued in order: first the workbook for the sample-file prompt,
        ' then the name of the converted CSV to keep.
        Using tf As New TestFolder, answers As New DialogAnswers
            ' ExcelConverter names the plug-in DLL that turns the workbook into CSV files.
            ConfigManager.SetConfigValue("ExcelConverter", "GalteNia.dll")
            Dim book As String = Path.Combine(tf.Root, "GalteNia.xlsx")
            ' The workbook is copied into the temp root, so the check below for leftover CSV files
            ' applies to that folder.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData", "GalteNia.xlsx"), book)
            answers.AddFile(book)
            ' The second answer is a bare file name that picks one of the converted files.
            answers.AddFile("GalteNia_Test.csv")
            Using editor As New SettingsFileInterface(Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs"))
                editor.Show()

                ' Clicking the link runs the whole chain: file prompt, conversion and choice of
                ' CSV.
                DialogAnswers.Click(editor.lnkSampleFile)

                Assert.Equal("GalteNia_Test.csv", editor.lblTemplateFileName.Text)
                Assert.True(editor.CheckBox1.Checked)
                ' SubItems(2) holds the column names of the chosen CSV's header, which are
                ' expected to be these eight in this order.
                Assert.Equal({"ClientLastName", "ClientFirstName", "ClientDOB", "ClientGender", "ClientID", "TestCode", "TestDate", "TestResult"}, editor.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
                ' The converted files are deleted; the chosen one stays as the sample.
                Assert.Empty(Directory.GetFiles(tf.Root, "*.csv"))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Opens the mapping form on a row of the list (-1: a new constant row, as with no row
    ''' selected); the answer fills the form and Save closes it.
    ''' </summary>
    Private Shared Sub MapRow(ByVal editor As SettingsFileInterface, ByVal answers As DialogAnswers, ByVal row As Integer, ByVal answer As Action(Of PDIFieldMatcher))
        ' The selection is cleared first so that -1 really means "no row"; otherwise an earlier
        ' selection would stay and the form would open on that row.
        editor.ListView1.SelectedItems.Clear()
        If row >= 0 Then editor.ListView1.Items(row).Selected = True
        ' The handler is queued before OpenMappingForm shows the form; it fills the form through
        ' answer and then clicks Button1 to save.
        answers.Add(Of PDIFieldMatcher)(Sub(m)
                                            answer(m)
                                            m.Button1.PerformClick()
                                        End Sub)
        editor.OpenMappingForm()
    End Sub

    ''' <summary>Selects a template field in the mapping form.</summary>
    Private Shared Sub Pick(ByVal m As PDIFieldMatcher, ByVal table As String, ByVal field As String)
        ' First throws if the table and field pair is not listed, so the test fails at the Pick
        ' call.
        m.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = table AndAlso i.SubItems(1).Text = field).Selected = True
    End Sub

    <Fact>
    Public Sub ConstantMergeSplitAndMappedValueReachTheDatabaseAndDeleteMappingDropsOne()
        Using tf As New TestFolder, answers As New DialogAnswers
            Dim csm As CSVSettingsManager = ProcessingTests.LabSpec(tf)
            ' The eight columns have indexes 0 to 7 (First=0, Last=1 … Fund=6, Code=7), and the
            ' positions chosen below refer to these.
            Dim header As String = "First,Last,DOB,Gender,Test,Date,Fund,Code" & vbCrLf
            Directory.CreateDirectory(Path.Combine(csm.SettingsFolder, "Sample File"))
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "Sample File", "sample.csv"), header)
            ' fund.csv is the lookup table for the mapped value: a source value "A" becomes "RWA".
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "Sample File", "fund.csv"), "A,RWA" & vbCrLf)
            Using editor As New SettingsFileInterface(csm.SettingsFolder)
                editor.Show()
                ' A constant row has no source column; Concord is the value expected in cln_city.
                MapRow(editor, answers, -1, Sub(m)
                                                Pick(m, "exp_client", "City")
                                                m.txtDefaultValue.Text = "Concord"
                                            End Sub)
                ' Columns 1 and then 0 (Last, First) are merged, which gives "Lee Ann" as asserted
                ' below, so the order of the AddRemoveSourceField calls sets the order of the
                ' parts.
                MapRow(editor, answers, -1, Sub(m)
                                                m.FieldMatchType = PDIFieldMatcher.FieldMatchType_.Merge
                                                Pick(m, "exp_client", "Notes")
                                                m.AddRemoveSourceField("1")
                                                m.AddRemoveSourceField("0")
                                            End Sub)
                MapRow(editor, answers, -1, Sub(m)
                                                m.FieldMatchType = PDIFieldMatcher.FieldMatchType_.Split
                                                Pick(m, "exp_client", "MiddleName")
                                                ' The Splitter answer is queued before the click
                                                ' that opens it; it takes column 7 (Code), splits it
                                                ' on "-" and keeps the last part, so "A-B-C" gives
                                                ' "C".
                                                answers.Add(Of CAREWare_Translator_Utility.Splitter)(Sub(s)
                                                                                                         s.cmbFieldPos.SelectedIndex = 7
                                                                                                         s.txtDelimiter.Text = "-"
                                                                                                         s.cmbElementPos.SelectedItem = "Last"
                                                                                                         s.OkBtn.PerformClick()
                                                                                                     End Sub)
                                                DialogAnswers.Click(m.txtDelimiter)
                                            End Sub)
                ' A funding source alone makes an eligibility record.
                MapRow(editor, answers, 6, Sub(m)
                                               ' Row 6 is Fund, so its value "A" goes through
                                               ' fund.csv and comes out as "RWA".
                                               m.FieldMatchType = PDIFieldMatcher.FieldMatchType_.MappedValue
                                               Pick(m, "exp_eligibility", "FundingSourceCode")
                                               m.txtDefaultValue.Text = "fund.csv"
                                           End Sub)
                ' Item 4 is the Test column; clearing its mapping leaves tst_test_definition_code
                ' null, as checked at the end.
                editor.ListView1.Items(4).Selected = True
                editor.ClearMappingToolStripMenuItem.PerformClick()
                editor.Close()
            End Using
            ' One data row follows the header; Code "A-B-C" feeds the split and Fund "A" feeds the
            ' lookup.
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "labs.csv"), header & "Ann,Lee,01/02/1980,F,CD4,03/04/2020,A,A-B-C" & vbCrLf)

            mainFileProcessor.instance.ProcessFiles()

            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb"))
            Dim ann As DataRow = db.GetData("Select * from exp_client", "exp_client").Tables(0).Rows(0)
            ' These are the constant, the merge (Last then First, joined by a space) and the last
            ' part of the split.
            Assert.Equal({"Concord", "Lee Ann", "C"}, {ann("cln_city"), ann("cln_notes"), ann("cln_middle_name")})
            Assert.Equal("RWA", db.GetData("Select * from exp_eligibility", "exp_eligibility").Tables(0).Rows(0)("elg_fnd_sr_code"))
            ' The test definition's mapping was deleted.
            Assert.Equal(DBNull.Value, db.GetData("Select * from exp_test", "exp_test").Tables(0).Rows(0)("tst_test_definition_code"))
        End Using
    End Sub
End Class
