''' <summary>
''' The ServicePoint plug-in, loaded by mainFileProcessor.HandleExcelFile.
''' </summary>
Public Class ServicePointTests

    ''' <summary>
    ''' TestData is expected beside the test binaries, holding the workbook and a maps subfolder.
    ''' </summary>
    Private Shared ReadOnly Data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData")

    <Fact>
    Public Sub AWorkbookBecomesClientPovertyCaseAndServiceCsvs()
        Dim app As String = AppDomain.CurrentDomain.BaseDirectory
        Dim mapNames As String() = Directory.GetFiles(Path.Combine(Data, "maps")).Select(Function(f) Path.GetFileName(f)).ToArray
        ' Each map's shipped bytes are kept before the copy overwrites it; every name in
        ' TestData/maps must already exist in the application folder, or ReadAllBytes throws
        ' before the test starts.
        Dim shipped As Dictionary(Of String, Byte()) = mapNames.ToDictionary(Function(n) n, Function(n) File.ReadAllBytes(Path.Combine(app, n)))
        Using tf As New TestFolder
            Try
                For Each name As String In mapNames
                    File.Copy(Path.Combine(Data, "maps", name), Path.Combine(app, name), True)
                Next
                ' The converter plug-in is chosen by its file name in the configuration.
                ConfigManager.SetConfigValue("ExcelConverter", "ServicePointExcelToCSVConverter.dll")
                Dim book As String = Path.Combine(tf.Root, "export.xlsx")
                File.Copy(Path.Combine(Data, "ServicePoint.xlsx"), book)

                ' The returned list holds the paths of the CSV files written, one per sheet.
                Dim files As List(Of String) = mainFileProcessor.instance.HandleExcelFile(book)

                ' The order and names follow the sheets, and "Case Mgr" keeps its space.
                Assert.Equal({"Client.csv", "PovertyLevel.csv", "Case Mgr.csv", "Service.csv"}, files.Select(Function(f) Path.GetFileName(f)))
                ' Bob has no date of birth: he and his case and service rows are left out.
                Dim clients = ReadCsv(files(0))
                Assert.Equal({"C1", "C3"}, clients.Select(Function(r) r("Client Uid")))
                Dim ann = clients(0)
                ' Values are compared as text, so codes such as "06" and "079" must keep their
                ' leading zeros.
                Assert.Equal({"2", "1", "1", "06", "079", "1", "1", "3", "5"}, {ann("Gender(894)"), ann("RaceWhite"), ann("RaceAsian"), ann("State"), ann("County"), ann("HIVStatus"), ann("RiskHetero"), ann("PrimaryInsurance"), ann("EnrollStatus")})
                Dim cy = clients(1)
                Assert.Equal({"3", "3", "1", "1"}, {cy("EnrollStatus"), cy("VitalStatus"), cy("RiskMSM"), cy("RiskIDU")})
                Dim poverty = ReadCsv(files(1))
                Assert.Equal({"C1", "2", "12000"}, {poverty(0)("Client Uid"), poverty(0)("Household Size"), poverty(0)("Annual Income")})
                Assert.Equal(2, poverty.Count)
                Dim cases = ReadCsv(files(2))
                Assert.Equal({"C1", "Case Manager", "555-0100"}, {cases.Single()("Client Uid"), cases(0)("StaffType"), cases(0)("StaffTelNumber")})
                Dim services = ReadCsv(files(3))
                Assert.Equal({"Medical Case Mgmt", "RW A", "X-9"}, {services(0)("CWSubservice"), services(0)("CWContract"), services(1)("CWSubservice")})
                Assert.Equal(2, services.Count)
            Finally
                ' Restoring in Finally puts the shipped maps back even when an assertion fails.
                For Each name As String In mapNames
                    File.WriteAllBytes(Path.Combine(app, name), shipped(name))
                Next
            End Try
        End Using
    End Sub

    ''' <summary>The data rows of a CSV file the converter wrote, by column name.</summary>
    Private Shared Function ReadCsv(ByVal file As String) As List(Of Dictionary(Of String, String))
        Dim lines As String() = IO.File.ReadAllLines(file)
        Dim header As String() = lines(0).Split(","c)
        ' Every comma splits a value, so values must not contain commas; Zip stops at the shorter
        ' side, so a short line gives fewer keys, and looking up a missing key throws.
        Return lines.Skip(1).Select(Function(l) header.Zip(l.Split(","c), Function(h, v) New KeyValuePair(Of String, String)(h, v)).ToDictionary(Function(p) p.Key, Function(p) p.Value)).ToList
    End Function
End Class
