/*
 * Reads the first table listed in an .xls or .xlsx workbook's schema through OLE DB and splits its
 * rows into three CSV files next to the workbook: an NDC file, an Enrollment file and a Test file.
 * CreateCSVFilesFromExcelFile opens the connection, picks the sheet, fills a DataSet, then calls
 * SetupResultFile three times so each file exists with its header before any row is written. For
 * each row, WriteNDCFromLine, WriteEnrollmentFromLine and WriteTestsFromLine build lines by column
 * name, pass values through SafeString and append them with WriteLine, which requires the file to
 * exist already. The FileColumns_ methods supply the header lists, whose order must match the
 * order in which the writers append fields, because readers can only match columns by position.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using ExcelToCSVConverter;


namespace GalteNia
{


    /// <summary>
    /// Supplies the workbook-to-CSV conversion for the base converter by overriding its
    /// CreateCSVFilesFromExcelFile.
    /// </summary>
    public class GalteNia : ExcelToCSVConverter.ExcelToCSVConverter
    {

        /// <summary>
        /// Constructor for GalteNia
        /// </summary>
        public GalteNia()
        {
        }

        /// <summary>
        /// Main interface
        /// </summary>
        public override List<string> CreateCSVFilesFromExcelFile(string fileToProcess)
        {
            // An unknown extension throws before the try block below, so this connection is never
            // opened in that case and needs no closing.
            var cnn = new OleDbConnection();
            string cnnStr = "";

            // The extension alone decides the OLE DB provider; any extension other than the two
            // cases leaves cnnStr empty.
            switch (Path.GetExtension(fileToProcess).ToLower())
            {
                // The Jet provider reads the older binary format, and HDR=Yes makes the first
                // worksheet row the column names that the writers look up, such as "ClientID".
                case ".xls":
                // Connection string for Excel 97 or 2003  
                    cnnStr = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fileToProcess + ";Extended Properties=\"Excel 8.0;HDR=Yes;\"";
                    break;
                // The ACE provider reads the newer format; either provider must be installed on
                // the machine for Open to succeed.
                case ".xlsx":
                // connection string for Excel 2007
                    cnnStr = @"Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + fileToProcess + ";Extended Properties=Excel 12.0;";
                    break;
            }

            // Extensions are compared without regard to case, so ".XLS" or ".Xlsx" is read too.
            if (cnnStr == "")
                throw new Exception("Unknown Excel file extension: " + Path.GetExtension(fileToProcess));

            try
            {

                cnn.ConnectionString = cnnStr;
                cnn.Open();

                // get full schema information for the workbook (really just want sheet names)
                DataTable schemaTable = null;
                try
                {
                    // The restriction array is catalog, schema, table name and table type, so only
                    // entries of type "TABLE" are returned, which is how worksheets are listed.
                    schemaTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
                    if (schemaTable == null || schemaTable.Rows.Count == 0)
                        throw new Exception("No schema data");
                }
                catch (Exception ex)
                {
                    // The outer catch wraps this again, so a caller sees both prefixes, for
                    // example "ExcelDataFetcher.GetData: Error getting dataset: Error getting
                    // schema information from Excel file:No schema data".
                    throw new Exception("Error getting schema information from Excel file:" + ex.Message);
                }

                // Only the first schema row is used, so a workbook with several sheets is read
                // from just this one.
                var sheetName = schemaTable.Rows[0]["Table_Name"].ToString();

                // Sheet names come back with a trailing "$" and may contain spaces, which is why
                // the name is wrapped in brackets.
                var query = "select * from [" + sheetName + "]";

                var cmd = new OleDbCommand(query, cnn);
                var da = new OleDbDataAdapter(cmd);
                var ds = new DataSet();
                // Fill puts all rows of the sheet into ds.Tables[0]; a header the writers expect
                // but the sheet lacks makes dr["..."] throw later, and that error is wrapped by
                // the outer catch.
                da.Fill(ds);

                // All three result files are created, with headers, before the row loop, because
                // WriteLine refuses to write to a file that does not exist.
                string ndcFileName = SetupResultFile(fileToProcess, "NDC", this.FileColumns_NDC());
                string enrollmentFileName = SetupResultFile(fileToProcess, "Enrollment", this.FileColumns_Enrollment());
                string testFileName = SetupResultFile(fileToProcess, "Test", this.FileColumns_Test());

                // Each source row yields one NDC line, one enrollment line and two test lines,
                // written in that order.
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    WriteNDCFromLine(dr, ndcFileName);
                    WriteEnrollmentFromLine(dr, enrollmentFileName);
                    WriteTestsFromLine(dr, testFileName);
                }

                // The caller receives the full paths in the fixed order NDC, Enrollment, Test.
                var result = new List<string>();
                result.Add(ndcFileName);
                result.Add(enrollmentFileName);
                result.Add(testFileName);
                return result;

            }
            catch (Exception ex)
            {
                // Only the inner message is carried into the new exception; the original exception
                // object and its stack trace are not attached.
                throw new Exception("ExcelDataFetcher.GetData: Error getting dataset: " + ex.Message);
            }
            finally
            {
                // The finally block closes the connection on both success and failure; the state
                // check skips the call when Open never succeeded.
                if (cnn != null && cnn.State != ConnectionState.Closed)
                    cnn.Close();
            }
        }

        /// <summary>
        /// Appends one line plus a newline to an existing result file, opening and closing the file
        /// on each call so lines land in the order the writers call it.
        /// </summary>
        private void WriteLine(string pFileName, string pLineToWrite)
        {
            if (!File.Exists(pFileName))
                throw new Exception("File does not exist: " + pFileName);

            StreamWriter aWriter = null;
            try
            {
                // The second argument true opens the file for appending, which keeps the header
                // and every earlier line.
                aWriter = new StreamWriter(pFileName, true);
                aWriter.WriteLine(pLineToWrite);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (aWriter != null)
                    aWriter.Close();
            }

        }


        private string SafeString(string pOriginalValue)
        {
            // Case-insensitive "NULL" becomes an empty field. A value with a comma, a quote or a
            // line break is wrapped in quotes, and quotes already inside the value are doubled.
            if (pOriginalValue.ToUpper() == "NULL")
                return "";

            // For example, He said "hi" becomes "He said ""hi""", and a,b becomes "a,b".
            if (pOriginalValue.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0)
                return "\"" + pOriginalValue.Replace("\"", "\"\"") + "\"";

            return pOriginalValue;
        }

        /// <summary>
        /// Setup the file that the results will be placed in
        /// </summary>
        private string SetupResultFile(string pSourceFile, string pExtendedFileName, List<string> pHeaderColumns)
        {
            // For a source of C:\data\Jan.xlsx and pExtendedFileName "NDC" this gives Jan_NDC.csv,
            // and the next line places it in C:\data.
            string theNewFileName = Path.GetFileNameWithoutExtension(pSourceFile) + "_" + pExtendedFileName + ".csv";
            string theResultPath = Path.Combine(Path.GetDirectoryName(pSourceFile), theNewFileName);

            if (File.Exists(theResultPath))
                File.Delete(theResultPath);

            var headerLine = new System.Text.StringBuilder();

            foreach (string theColumn in pHeaderColumns)
            {
                // Only a comma causes a header name to be quoted here; quotes inside a name are
                // not doubled as SafeString does for data.
                if (theColumn.Contains(","))
                    headerLine.Append("\"" + theColumn + "\",");
                else
                    headerLine.Append(theColumn + ",");
            }

            // Every name was appended with a trailing comma, so the last one is swapped for a line
            // break: names A and B give "A,B," and then "A,B\r\n". Each caller passes a non-empty
            // list, so Length - 1 is a valid index.
            headerLine.Replace(",", "\r\n", headerLine.Length - 1, 1);
            // WriteAllText creates the file that WriteLine later requires to exist.
            File.WriteAllText(theResultPath, headerLine.ToString());

            return theResultPath;
        }

        private void WriteNDCFromLine(DataRow dr, string pFileName)
        {
            var theLine = new System.Text.StringBuilder();
            theLine.Append(SafeString(dr["ClientLastName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientFirstName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientDOB"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientGender"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientID"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumBeginDate"].ToString()) + ",");
            // The NDC is padded by ValidNDCFromString after SafeString has turned "NULL" into an
            // empty string, so an empty NDC becomes all zeros.
            theLine.Append(ValidNDCFromString(SafeString(dr["NDCNum"].ToString())) + ",");
            theLine.Append(SafeString(dr["DispDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["DaysQty"].ToString()) + ",");
            theLine.Append(SafeString(dr["UnitsQty"].ToString()) + ",");
            theLine.Append(SafeString(dr["PayAmt"].ToString()) + ",");
            // These two constants fill the DrugDispenserCode and DrugFundingCode header columns,
            // giving 27 fields to match the 27 header names.
            theLine.Append("Default Dispenser,");
            theLine.Append("ADAP");
            WriteLine(pFileName, theLine.ToString());
        }

        /// <summary>
        /// Left-pads with zeros to a length of 11. For "12345" (length 5) the loop runs for i = 5
        /// through 10, adding six zeros and giving "00000012345"; a string of 11 or more characters
        /// comes back unchanged.
        /// </summary>
        private string ValidNDCFromString(string origStr)
        {
            string NDCStr = "";

            for (int i = origStr.Length; i <= 10; i++)
            {
                NDCStr += "0";
            }

            NDCStr += origStr;

            return NDCStr;

        }


        /// <summary>
        /// Turns cell text into a date, using DateTime.MinValue to mean no usable date: blank or
        /// whitespace text, "NULL" in any case, and text that fails to parse all give MinValue.
        /// </summary>
        private DateTime SafeDate(string val)
        {
            DateTime retVal;

            if (val.Trim() == "" || val.ToUpper() == "NULL")
                retVal = DateTime.MinValue;
            else
            {
                try
                {
                    // Visual Basic's Conversions.ToDate parses the text and throws when it cannot,
                    // which the catch turns into MinValue.
                    retVal = Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(val);
                }
                catch (Exception ex)
                {
                    retVal = DateTime.MinValue;
                }
            }

            return retVal;
        }

        private void WriteEnrollmentFromLine(DataRow dr, string pFileName)
        {
            // computed Field: MAX(Medical, RX, Dental, Mental, Premium Assistance Eligible Begin Date)
            string theEnrollmentStatus = "Disenrolled";
            // MinValue is both the starting point for the latest-date search and the sentinel that
            // later prints as an empty field.
            DateTime theEnrollmentDate = DateTime.MinValue;

            // A group counts as enrolled only when its cell text is exactly "1"; each enrolled
            // group then sets the status to "1" and offers its begin date.
            if (dr["MedicalGroup"].ToString() == "1")
            {
                theEnrollmentStatus = "1";
                DateTime aStartTime = SafeDate(dr["MedicalBeginDate"].ToString());
                // Keeping only later dates makes the result the latest begin date among enrolled
                // groups: if Medical begins earlier than RX and both are "1", the RX date wins. An
                // unparseable begin date is MinValue and never wins.
                if (DateTime.Compare(aStartTime, theEnrollmentDate) > 0)
                    theEnrollmentDate = aStartTime;
            }

            if (dr["RXGroup"].ToString() == "1")
            {
                theEnrollmentStatus = "1";
                DateTime aStartTime = SafeDate(dr["RXBeginDate"].ToString());
                if (DateTime.Compare(aStartTime, theEnrollmentDate) > 0)
                    theEnrollmentDate = aStartTime;
            }

            if (dr["DentalGroup"].ToString() == "1")
            {
                theEnrollmentStatus = "1";
                DateTime aStartTime = SafeDate(dr["DentalBeginDate"].ToString());
                if (DateTime.Compare(aStartTime, theEnrollmentDate) > 0)
                    theEnrollmentDate = aStartTime;
            }

            if (dr["MentalGroup"].ToString() == "1")
            {
                theEnrollmentStatus = "1";
                DateTime aStartTime = SafeDate(dr["MentalBeginDate"].ToString());
                if (DateTime.Compare(aStartTime, theEnrollmentDate) > 0)
                    theEnrollmentDate = aStartTime;
            }

            if (dr["PremiumGroup"].ToString() == "1")
            {
                theEnrollmentStatus = "1";
                DateTime aStartTime = SafeDate(dr["PremiumBeginDate"].ToString());
                if (DateTime.Compare(aStartTime, theEnrollmentDate) > 0)
                    theEnrollmentDate = aStartTime;
            }

            // With no group equal to "1", the status stays "Disenrolled" and the dispense date
            // stands in as the enrollment date.
            if (theEnrollmentStatus != "1")
                theEnrollmentDate = SafeDate(dr["DispDate"].ToString());

            var theLine = new System.Text.StringBuilder();
            theLine.Append(SafeString(dr["ClientLastName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientFirstName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientDOB"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientGender"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientID"].ToString()) + ",");
            theLine.Append(theEnrollmentStatus + ",");
            // The computed date is printed with ToShortDateString, whose format follows the
            // current culture, or left empty when it is still MinValue.
            theLine.Append((DateTime.Compare(theEnrollmentDate, DateTime.MinValue) == 0 ? "" : theEnrollmentDate.ToShortDateString()) + ",");
            theLine.Append(SafeString(dr["MedicalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["MedicalEndDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["RXEndDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["DentalEndDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalBeginDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["MentalEndDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumGroup"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumStatusDesc"].ToString()) + ",");
            theLine.Append(SafeString(dr["PremiumBeginDate"].ToString()) + ",");
            // The last field has no trailing comma because WriteLine adds the line ending; the
            // line has 27 fields to match FileColumns_Enrollment.
            theLine.Append(SafeString(dr["PremiumEndDate"].ToString()));
            WriteLine(pFileName, theLine.ToString());
        }

        /// <summary>
        /// Builds a seven-field line of the five client identity fields plus the status and date
        /// columns named by the caller, returned without a line ending.
        /// </summary>
        private string EnrollmentLine(DataRow dr, string StatusField, string DateField)
        {
            var theLine = new System.Text.StringBuilder();
            theLine.Append(SafeString(dr["ClientLastName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientFirstName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientDOB"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientGender"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientID"].ToString()) + ",");
            theLine.Append(SafeString(dr[StatusField].ToString()) + ",");
            theLine.Append(SafeString(dr[DateField].ToString()));
            return theLine.ToString();
        }


        /// <summary>
        /// Each source row becomes two test rows, CD4 and ViralLoad, both dated with the dispense
        /// date; a row is written even when its count is empty or "NULL".
        /// </summary>
        private void WriteTestsFromLine(DataRow dr, string pFileName)
        {
            var theLine = new System.Text.StringBuilder();
            theLine.Append(SafeString(dr["ClientLastName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientFirstName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientDOB"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientGender"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientID"].ToString()) + ",");
            // SafeString leaves this literal unchanged because it has no comma, quote or line
            // break.
            theLine.Append(SafeString("CD4") + ",");
            theLine.Append(SafeString(dr["DispDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["CD4Cnt"].ToString()));
            WriteLine(pFileName, theLine.ToString());

            theLine = new System.Text.StringBuilder();
            theLine.Append(SafeString(dr["ClientLastName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientFirstName"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientDOB"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientGender"].ToString()) + ",");
            theLine.Append(SafeString(dr["ClientID"].ToString()) + ",");
            theLine.Append(SafeString("ViralLoad") + ",");
            theLine.Append(SafeString(dr["DispDate"].ToString()) + ",");
            theLine.Append(SafeString(dr["ViralLoadCnt"].ToString()));
            WriteLine(pFileName, theLine.ToString());
        }



        /// <summary>
        /// Defines column details for the csv file
        /// </summary>
        private class CSVColumn
        {
            /// <summary>
            /// Column's order position
            /// </summary>
            public int OrdinalPosition;
        }

        /// <summary>
        /// The header order here must match the append order in WriteNDCFromLine, since the written
        /// fields are matched to headers only by position.
        /// </summary>
        private List<string> FileColumns_NDC()
        {
            var lst = new List<string>();

            lst.Add("ClientLastName");
            lst.Add("ClientFirstName");
            lst.Add("ClientDOB");
            lst.Add("ClientGender");
            lst.Add("ClientID");
            lst.Add("MedicalGroup");
            lst.Add("MedicalStatusDesc");
            lst.Add("MedicalBeginDate");
            lst.Add("RXGroup");
            lst.Add("RXStatusDesc");
            lst.Add("RXBeginDate");
            lst.Add("DentalGroup");
            lst.Add("DentalStatusDesc");
            lst.Add("DentalBeginDate");
            lst.Add("MentalGroup");
            lst.Add("MentalStatusDesc");
            lst.Add("MentalBeginDate");
            lst.Add("PremiumGroup");
            lst.Add("PremiumStatusDesc");
            lst.Add("PremiumBeginDate");
            lst.Add("NDCNum");
            lst.Add("DispDate");
            lst.Add("DaysQty");
            lst.Add("UnitsQty");
            lst.Add("PayAmt");
            lst.Add("DrugDispenserCode");
            lst.Add("DrugFundingCode");

            return lst;
        }

        /// <summary>
        /// These names differ from the source column names, for example MedicalStatus for
        /// MedicalStatusDesc, so only the position ties each header to the field
        /// WriteEnrollmentFromLine writes.
        /// </summary>
        private List<string> FileColumns_Enrollment()
        {
            var lst = new List<string>();

            lst.Add("ClientLastName");
            lst.Add("ClientFirstName");
            lst.Add("ClientDOB");
            lst.Add("ClientGender");
            lst.Add("ClientID");
            lst.Add("EnrollmentStatus");
            lst.Add("EnrollmentDate");
            lst.Add("MedicalGroup");
            lst.Add("MedicalStatus");
            lst.Add("MedicalBegin");
            lst.Add("MedicalEnd");
            lst.Add("RXGroup");
            lst.Add("RXStatus");
            lst.Add("RXBegin");
            lst.Add("RXEnd");
            lst.Add("DentalGroup");
            lst.Add("DentalStatus");
            lst.Add("DentalBegin");
            lst.Add("DentalEnd");
            lst.Add("MentalGroup");
            lst.Add("MentalStatus");
            lst.Add("MentalBegin");
            lst.Add("MentalEnd");
            lst.Add("PremiumGroup");
            lst.Add("PremiumStatus");
            lst.Add("PremiumBegin");
            lst.Add("PremiumEnd");

            return lst;
        }

        /// <summary>
        /// The eight headers match the eight fields written on each line by WriteTestsFromLine.
        /// </summary>
        private List<string> FileColumns_Test()
        {
            var lst = new List<string>();

            lst.Add("ClientLastName");
            lst.Add("ClientFirstName");
            lst.Add("ClientDOB");
            lst.Add("ClientGender");
            lst.Add("ClientID");
            lst.Add("TestCode");
            lst.Add("TestDate");
            lst.Add("TestResult");

            return lst;
        }
    }

}
