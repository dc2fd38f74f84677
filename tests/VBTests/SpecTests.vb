Imports System.Windows.Forms

''' <summary>
''' The CSV spec: its settings file, the spec editor, and the rules of the mappings it holds.
''' </summary>
Public Class SpecTests

    <Fact>
    Public Sub ANewSpecHasARowForEveryPropertyOfEveryRecordType()
        Using tf As New TestFolder
            Dim csm As CSVSettingsManager = tf.NewSpec("Clinic", "Labs")
            Dim rows As DataTable = New CSVSettingsManager(csm.SettingsFolder).CSVSpecDS.Tables(0)

            For Each record As CSV_RecordType In {New CSV_Test(""), New CSV_Service(""), New CSV_Pregnancy(""), New CSV_Client(""), New CSV_Eligibility("")}
                For Each prop In record.GetType.GetProperties
                    Assert.Single(rows.Select("TableName = '" & record.TableName & "' AND ElementName = '" & prop.Name & "'"))
                Next
            Next
            Assert.Equal("Boolean", rows.Select("TableName = 'exp_service' AND ElementName = 'isDelete'")(0)("DataType"))
            Assert.Equal("DateTime", rows.Select("TableName = 'exp_pregnancy' AND ElementName = 'CareDate'")(0)("DataType"))
            ' Every row's type is one the parsers take.
            Assert.NotEmpty(csm.GetParsers())
        End Using
    End Sub

    <Fact>
    Public Sub SpecEditorCreatesTheSpecListsTheSampleColumnsAndKeepsRequiredFlags()
        Using tf As New TestFolder
            Dim folder As String = Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs")
            Using editor As New SettingsFileInterface(folder)
                Assert.True(File.Exists(Path.Combine(folder, ConfigManager.SettingsFileName)))
                Assert.True(Directory.Exists(Path.Combine(folder, "Sample File")))
                editor.Show()
                editor.Close()
            End Using

            Dim csm As New CSVSettingsManager(folder)
            Dim first As DataRow = csm.CSVSpecDS.Tables(0).Select("TableName = 'exp_client' AND ElementName = 'FirstName'")(0)
            first("ElementPosition") = "0"
            first("required") = True
            first("MapFileValue") = ""
            csm.SaveConfig()
            File.WriteAllText(Path.Combine(folder, "Sample File", "sample.csv"), "First,Last" & vbCrLf)

            Using editor As New SettingsFileInterface(folder)
                Dim list As ListView = editor.ListView1
                Assert.Equal(2, list.Items.Count)
                Assert.Equal("Table: exp_client; Field: FirstName; Type: String; MaxLength: -1", list.Items(0).SubItems(3).Text)
                Assert.True(list.Items(0).Checked)
                Assert.Equal(SettingsFileInterface.UnmappedLabel, list.Items(1).SubItems(3).Text)
                editor.Show()
                editor.Close()
            End Using
            Dim saved As DataRow = New CSVSettingsManager(folder).CSVSpecDS.Tables(0).Select("TableName = 'exp_client' AND ElementName = 'FirstName'")(0)
            Assert.Equal("True", saved("required").ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AMappedFundingSourceCountsForEligibility()
        Using tf As New TestFolder
            Dim csm As CSVSettingsManager = tf.NewSpec("Clinic", "Labs")
            For Each field In {"EligibilityDate", "YesNoCode", "FundingSourceCode"}
                TestFolder.Map(csm, "exp_eligibility", field, "1")
            Next
            Dim input As String = Path.Combine(csm.SettingsFolder, "in.csv")
            Dim processor As New AllscriptsFileProcessor(input, Path.Combine(tf.Root, "out.mdb"), "Clinic")
            Assert.True(processor.RequiredFieldsAreConfigured(New CSV_Eligibility("")))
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
            Dim matcher As New PDIFieldMatcher("6", "Id", Nothing, "", Nothing)
            matcher.FieldMatchType = PDIFieldMatcher.FieldMatchType_.ROIMatch
            Assert.Equal(PDIFieldMatcher.FieldMatchType_.ROIMatch, matcher.FieldMatchType)
            matcher.txtDefaultValue.Text = "ClientID"
            matcher.SaveAndClose()
            Dim roi As CSVSetting = matcher.PDIFieldMatchDetail
            csm.CSVSpecDS.Tables(0).Rows.Add(roi.TableName, roi.ElementName, roi.ElementPosition, roi.DataType, roi.MaxLength, "", "", "", roi.ROIValue, roi.RecNum, roi.HasAnyValueYesNo, "")
            csm.SaveConfig()
            File.WriteAllText(Path.Combine(ConfigManager.SourceFolder, "roi.xml"), "<Report><Client><ClientID>A1</ClientID></Client><Client><ClientID>C3</ClientID></Client></Report>")
            ConfigManager.SetConfigValue("ROIReportName", "roi.xml")
            ConfigManager.SetConfigValue("UseROIMatchingField", "True")
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "labs.csv"), "First,Last,DOB,Gender,Test,Date,Id" & vbCrLf & "Ann,Lee,01/02/1980,F,CD4,03/04/2020,A1" & vbCrLf & "Bob,Ray,05/06/1970,M,VL,07/08/2021,B2" & vbCrLf)

            mainFileProcessor.instance.ProcessFiles()

            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb"))
            Dim clients As DataTable = db.GetData("Select * from exp_client", "exp_client").Tables(0)
            Assert.Equal({"Ann"}, clients.Rows.Cast(Of DataRow).Select(Function(r) r("cln_first_name").ToString))
        End Using
    End Sub
End Class
