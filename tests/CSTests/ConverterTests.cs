/*
 * Runs the Excel plug-ins on sample workbooks and checks the CSV files they write next to each
 * workbook. Each test works inside a disposable TestFolder and copies a workbook into it. It then
 * runs the full processor or calls a plug-in directly, and reads the output back line by line.
 * Line counts include the header. Date fields that vary with culture are read from the output or
 * built with ToShortDateString, not written as literals.
 */
using System;
using System.IO;
using System.Linq;
using CAREWare_Translator_Utility;
using Xunit;

namespace CSTests
{
    /// <summary>The C# Excel plug-ins, loaded by mainFileProcessor.HandleExcelFile.</summary>
    public class ConverterTests
    {
        [Fact]
        public void DorvaVanWorkbookInASpecFolderBecomesOneCsvWithMergedFills()
        {
            using (var tf = new TestFolder())
            {
                ConfigManager.SetConfigValue("ExcelConverter", "DorvaVan.dll");
                var book = tf.CopyData("DorvaVan.xls", Path.Combine("DataSources", "Pharmacy", "Claims"));

                mainFileProcessor.instance.ProcessFiles();

                // The CSV keeps the workbook's folder and name; only the extension changes.
                var lines = File.ReadAllLines(Path.ChangeExtension(book, "csv"));
                Assert.Equal("LASTNAME,FIRSTNAME,DOB,SEX,PLAN,FILL DATE,NDC,QTY,COPAY", lines[0]);
                Assert.Equal(3, lines.Length);
                // The two fills of one patient and date are one row: quantity 1, copays summed.
                Assert.StartsWith("DOE,JANE,", lines[1]);
                Assert.EndsWith(",1234567890,1,7.5", lines[1]);
                // A blank copay starts a group at 0; a name without a comma is logged and left out.
                Assert.StartsWith("ROE,RICK,", lines[2]);
                Assert.EndsWith(",1,0", lines[2]);
                Assert.Contains("Incorrect PatientName format for patient: SMITH JOHN", tf.Log);
                // A successful run leaves the source workbook in the completed-success folder.
                Assert.True(File.Exists(Path.Combine(ConfigManager.CompletedSuccessDirectory(), "DorvaVan.xls")));
            }
        }

        [Fact]
        public void DorvaVanMergesFillsWhoseSexCellsAreEmpty()
        {
            using (var tf = new TestFolder())
            {
                var book = tf.CopyData("DorvaVanBlankSex.xlsx", "in");

                var lines = File.ReadAllLines(new DorvaVan.DorvaVan().CreateCSVFilesFromExcelFile(book)[0]);

                Assert.Equal(3, lines.Length);
                Assert.EndsWith(",1234567890,1,7.5", lines[1]);
                Assert.StartsWith("ROE,RICK,", lines[2]);
            }
        }

        [Fact]
        public void GalteNiaWorkbookBecomesNdcEnrollmentAndTestCsvs()
        {
            using (var tf = new TestFolder())
            {
                ConfigManager.SetConfigValue("ExcelConverter", "GalteNia.dll");
                var book = tf.CopyData("GalteNia.xlsx", "in");

                var files = mainFileProcessor.instance.HandleExcelFile(book);

                // The order follows the list built in CreateCSVFilesFromExcelFile, and each name
                // follows SetupResultFile's "<name>_<suffix>.csv" pattern.
                Assert.Equal(new[] { "GalteNia_NDC.csv", "GalteNia_Enrollment.csv", "GalteNia_Test.csv" }, files.Select(Path.GetFileName));
                var ndc = File.ReadAllLines(files[0]);
                // The header plus one line per source row, so the sample sheet has two data rows.
                Assert.Equal(3, ndc.Length);
                // Field 21 is DispDate, taken from the line itself so the check does not depend on
                // date formatting; "00012345678" is the NDC after padding to 11 characters.
                Assert.EndsWith(",00012345678," + ndc[1].Split(',')[21] + ",30,60,12.5,Default Dispenser,ADAP", ndc[1]);
                // Enrolled: the latest begin date of the groups marked 1; otherwise Disenrolled at the dispense date.
                var enrollment = File.ReadAllLines(files[1]);
                // Skip(5).Take(2) picks EnrollmentStatus and EnrollmentDate, the sixth and seventh
                // columns.
                Assert.Equal("1," + new DateTime(2021, 6, 1).ToShortDateString(), string.Join(",", enrollment[1].Split(',').Skip(5).Take(2)));
                Assert.Equal("Disenrolled," + new DateTime(2022, 2, 2).ToShortDateString(), string.Join(",", enrollment[2].Split(',').Skip(5).Take(2)));
                var tests = File.ReadAllLines(files[2]);
                // Each of the two data rows gives two lines, CD4 then ViralLoad, plus the header:
                // 1 + 2 × 2 = 5.
                Assert.Equal(5, tests.Length);
                // Field 6 is TestDate, which comes from DispDate.
                Assert.EndsWith(",CD4," + tests[1].Split(',')[6] + ",500", tests[1]);
                Assert.Contains(",ViralLoad,", tests[2]);
                // A value holding quotes and a comma stays one field, as the processing reads it.
                using (var parser = new Microsoft.VisualBasic.FileIO.TextFieldParser(files[0]) { Delimiters = new[] { "," }, HasFieldsEnclosedInQuotes = true })
                {
                    // The first call reads the header and the second the first data row; the third
                    // returns the row whose status text holds quotes and a comma.
                    parser.ReadFields();
                    parser.ReadFields();
                    var fields = parser.ReadFields();
                    // The field count matches the header only if the quoted comma is not read as a
                    // separator; field 6 is MedicalStatusDesc.
                    Assert.Equal(ndc[0].Split(',').Length, fields.Length);
                    Assert.Equal("Said \"no\", twice", fields[6]);
                }
            }
        }

        [Fact]
        public void GalteNiaRefusesAnUnknownExtension()
        {
            // The file does not exist. The extension check throws before the connection opens and
            // outside the try, so the message arrives unwrapped.
            var ex = Assert.Throws<Exception>(() => new GalteNia.GalteNia().CreateCSVFilesFromExcelFile("book.ods"));
            Assert.Equal("Unknown Excel file extension: .ods", ex.Message);
        }
    }
}
