''' <summary>
''' The import pass (mainFileProcessor.ProcessFiles) on CSV input, and the spec settings it reads.
''' </summary>
Public Class ProcessingTests

    ''' <summary>A lab file for LabSpec: a header and one row.</summary>
    Friend Const AnnsLab As String = "First,Last,DOB,Gender,Test,Date" & vbCrLf & "Ann,Lee,01/02/1980,F,CD4,03/04/2020" & vbCrLf

    ''' <summary>Maps First,Last,DOB,Gender to the client and Test,Date to exp_test.</summary>
    Friend Shared Function LabSpec(ByVal tf As TestFolder) As CSVSettingsManager
        ' The spec lives under the spec folder for provider "Clinic" and source "Labs"; the later
        ' assertions look for output named from these, such as Clinic_labs.mdb.
        Dim csm As CSVSettingsManager = tf.NewSpec("Clinic", "Labs")
        ' With the header record flag on, the first CSV line is taken as column names, so the data
        ' starts on the second line.
        TestFolder.Map(csm, "csv_setting", "UseHeaderRecord", "1")
        Dim fields As String() = {"exp_client", "FirstName", "exp_client", "LastName", "exp_client", "DOB", "exp_client", "Gender", "exp_test", "TestDefinition", "exp_test", "TestDate"}
        For i As Integer = 0 To fields.Length - 1 Step 2
            ' Pairs are read two at a time and the pair index gives the CSV column: FirstName gets
            ' "0", LastName "1", and so on up to TestDate "5", matching the order of the AnnsLab
            ' header.
            TestFolder.Map(csm, fields(i), fields(i + 1), CStr(i \ 2))
        Next
        Return csm
    End Function

    <Fact>
    Public Sub ProcessFilesTurnsACsvIntoADatabaseWithProviderClientsAndRecords()
        Using tf As New TestFolder
            Dim csm As CSVSettingsManager = LabSpec(tf)
            ' A blank header row count still skips the one header row.
            TestFolder.Map(csm, "csv_setting", "NumHeaderRows", "")
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "labs.csv"), "First,Last,DOB,Gender,Test,Date" & vbCrLf & "Ann,Lee,01/02/1980,F,CD4,03/04/2020" & vbCrLf & "Bob,Ray,05/06/1970,M,VL,07/08/2021" & vbCrLf & "Ann,Lee,01/02/1980,F,VL,09/10/2021" & vbCrLf)

            ' A run over this one file is expected to report 0.
            Assert.Equal(0, mainFileProcessor.instance.ProcessFiles())

            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb"))
            Assert.Equal("Clinic", db.GetData("Select * from exp_provider", "exp_provider").Tables(0).Rows(0)("prv_name"))
            Dim clients As DataTable = db.GetData("Select * from exp_client", "exp_client").Tables(0)
            ' Ann's two rows share name, date of birth and gender, so the three rows are expected
            ' to give only two clients.
            Assert.Equal(2, clients.Rows.Count)
            Dim tests As DataTable = db.GetData("Select * from exp_test", "exp_test").Tables(0)
            Assert.Equal(3, tests.Rows.Count)
            Dim ann As Object = clients.Select("cln_first_name = 'Ann'")(0)("cln_pk")
            ' Both of Ann's tests point to the single Ann client through tst_cln_fk, so her second
            ' row reuses her key rather than adding a client.
            Assert.Equal(2, tests.Select("tst_cln_fk = '" & ann.ToString & "'").Length)
            ' "03/04/2020" is expected to read month first, as March 4.
            Assert.Equal(New Date(2020, 3, 4), tests.Select("tst_test_definition_code = 'CD4'")(0)("tst_date"))
            ' A processed file is moved, not copied: it is found in the success folder and is gone
            ' from the spec folder.
            Assert.True(File.Exists(Path.Combine(ConfigManager.CompletedSuccessDirectory, "labs.csv")))
            Assert.False(File.Exists(Path.Combine(csm.SettingsFolder, "labs.csv")))
            ' Only the first file in the log folder is read, so this check relies on the run
            ' writing a single log there.
            Assert.DoesNotContain("Error on line", File.ReadAllText(Directory.GetFiles(jEventLogger.LogFileDirectory)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub AnOlderSpecWithoutTheNewerColumnsKeepsItsMappingsAndOldStyleSplit()
        Using tf As New TestFolder
            Dim folder As String = Path.Combine(ConfigManager.DataSourcesDirectory, "Clinic", "Labs")
            Directory.CreateDirectory(folder)
            ' The older layout: no required, DefaultValue, RecNum... columns, and a split written
            ' as "delimiter^table.element" (column 0 split on "-" into FirstName and LastName).
            Dim older As New DataTable("DataElementsConfig")
            For Each column As String In {"TableName", "ElementName", "ElementPosition", "DataType", "MaxLength", "SplitValue"}
                older.Columns.Add(column)
            Next
            ' SplitValue is kept as text in the older layout, as every column here is added
            ' untyped.
            older.Rows.Add("exp_client", "FirstName", "0", "String", "-1", "-^exp_client.LastName")
            older.Rows.Add("exp_client", "Gender", "2", "String", "-1", "")
            Dim ds As New DataSet
            ds.Tables.Add(older)
            ds.WriteXml(Path.Combine(folder, ConfigManager.SettingsFileName), XmlWriteMode.WriteSchema)
            ' The file has no header line and the spec sets no header flag, so this single line is
            ' expected to be read as Ann's data row.
            File.WriteAllText(Path.Combine(folder, "labs.csv"), "Ann-Lee,01/02/1980,F" & vbCrLf)

            mainFileProcessor.instance.ProcessFiles()

            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_labs.mdb"))
            Dim ann As DataRow = db.GetData("Select * from exp_client", "exp_client").Tables(0).Rows(0)
            Assert.Equal({"Ann", "Lee", "F"}, {ann("cln_first_name"), ann("cln_last_name"), ann("cln_gender")})
        End Using
    End Sub

    <Fact>
    Public Sub ASecondFileIntoTheSingleOutputDatabaseTakesKeysAfterTheHighest()
        Using tf As New TestFolder
            Dim csm As CSVSettingsManager = LabSpec(tf)
            ' Columns 6 and 7 add the medication code and its start date to the columns the lab
            ' spec already maps.
            TestFolder.Map(csm, "exp_medication", "MedicationCode", "6")
            TestFolder.Map(csm, "exp_medication", "StartDate", "7")
            ' With one output file, both runs write into Clinic_FileTranslation.mdb instead of a
            ' database named after each CSV.
            ConfigManager.SetConfigValue("SingleOutputFile", "True")
            Dim header As String = "First,Last,DOB,Gender,Test,Date,Med,Start" & vbCrLf
            ' Ann's row has no medication: a key is drawn for it, but no record is kept.
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "one.csv"), header & "Ann,Lee,01/02/1980,F,CD4,03/04/2020,," & vbCrLf & "Bob,Ray,05/06/1970,M,VL,07/08/2021,ABC,07/08/2021" & vbCrLf)
            mainFileProcessor.instance.ProcessFiles()
            File.WriteAllText(Path.Combine(csm.SettingsFolder, "two.csv"), header & "Cy,Doe,03/03/1990,M,VL,01/02/2022,XYZ,01/02/2022" & vbCrLf)
            mainFileProcessor.instance.ProcessFiles()

            Assert.True(File.Exists(Path.Combine(ConfigManager.CompletedSuccessDirectory, "two.csv")))
            Dim db As New TDI_AccessDBManager(Path.Combine(tf.Root, "Output", "Clinic_FileTranslation.mdb"))
            ' Two clients from the first file and one from the second: three rows in the shared
            ' database.
            Assert.Equal(3, db.GetData("Select * from exp_client", "exp_client").Tables(0).Rows.Count)
            Dim meds As DataTable = db.GetData("Select * from exp_medication", "exp_medication").Tables(0)
            ' The codes are sorted before comparing, so the test does not depend on row order;
            ' Ann's empty medication adds no row, leaving two.
            Assert.Equal({"ABC", "XYZ"}, meds.Rows.Cast(Of DataRow).Select(Function(r) r("mdc_medication_code").ToString).OrderBy(Function(c) c))
        End Using
    End Sub

End Class
