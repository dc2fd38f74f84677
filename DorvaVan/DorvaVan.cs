/*
 * Converts the first worksheet of an Excel workbook into one CSV file in the same folder.
 * CreateCSVFilesFromExcelFile picks an OLE DB provider by file extension and reads the whole sheet
 * into a DataSet. It then writes the header with SetupResultFile, which must run before any row is
 * appended. If the sheet has a COPAY column, rows are written as insurance records, with adjacent
 * fills for the same patient merged into one line and their copays summed. Otherwise each row that
 * has a patient and a DOB is written as it stands.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;

namespace DorvaVan
{
    public class DorvaVan : ExcelToCSVConverter.ExcelToCSVConverter
    {
        private double mDefaultDispenseFee;

        public DorvaVan()
        {
            mDefaultDispenseFee = double.MinValue;
            SetDefaultDispenseFee(Conversions.ToDouble(CAREWare_Translator_Utility.ConfigManager.GetConfigValue("DefaultDispenseFee", "0")));
        }

        public void SetDefaultDispenseFee(double val)
        {
            mDefaultDispenseFee = val;
        }

        // Takes a excel file, processes it, and returns a list of resulting file names processed
        public override List<string> CreateCSVFilesFromExcelFile(string fileToProcess)
        {
            // Created outside the try so that the finally block can close it whichever path fails.
            var cnn = new OleDbConnection();
            DataSet ds = new DataSet();

            try
            {
                string connectionString = "";
                // The extension check ignores case, so ".XLS" or ".XLSX" is read too.
                if (Path.GetExtension(fileToProcess).ToLower() == ".xls")
                    connectionString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fileToProcess + @";Extended Properties=""Excel 8.0;HDR=Yes;""";
                else if (Path.GetExtension(fileToProcess).ToLower() == ".xlsx")
                    connectionString = @"Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + fileToProcess + @";Extended Properties=Excel 12.0;";

                // Any extension other than xls or xlsx ends here. The outer catch logs the error
                // and raises it again.
                if (connectionString == "")
                    throw new Exception("Unknown Excel file extension: " + Path.GetExtension(fileToProcess));

                try
                {
                    // Get the data from the excel sheet.  Slurp the entire thing into a dataset to avoid locks
                    cnn.ConnectionString = connectionString;
                    cnn.Open();

                    DataTable userTables = null;

                    try
                    {
                        // The restrictions are catalog, schema, table name and table type. Only
                        // the type is set, to "TABLE", which filters the schema rows down to
                        // worksheet tables.
                        userTables = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
                        if (userTables is null || userTables.Rows.Count == 0)
                            throw new Exception("No schema data");
                    }
                    catch (Exception ex)
                    {
                        // The message is wrapped here and wrapped again by each outer catch, so a
                        // logged error carries nested prefixes.
                        throw new Exception("Error getting schema information from Excel file:" + ex.Message);
                    }

                    // Get the first sheet
                    string sheetName = userTables.Rows[0]["Table_Name"].ToString();
                    // The sheet name comes from the first schema row. Brackets let names with
                    // spaces or a trailing $ be queried.
                    string selectString = "select * from [" + sheetName + "]";
                    var cmd = new OleDbCommand(selectString, cnn);
                    var da = new OleDbDataAdapter(cmd);
                    // Fill loads every row into ds.Tables[0], which all later methods index. The
                    // workbook is not read again after this.
                    da.Fill(ds);
                }
                catch (Exception ex)
                {
                    throw new Exception("Error getting data from Excel file:" + ex.Message);
                }

                // Names are upper-cased, so the COPAY test and the header ignore case. dr[c] still
                // finds each column because DataTable name lookup falls back to case-insensitive
                // matching.
                var FileColumns = GetFileColumns(ds);
                string resultFileName = SetupResultFile(fileToProcess, FileColumns);

                // Does file have COPAY?  Then it is Insurance, else DrugPayment
                if (FileColumns.Contains("COPAY"))
                    WriteInsuranceRecords(ds, resultFileName, FileColumns);
                else
                    WriteDrugPaymentRecords(ds, resultFileName, FileColumns);

                // At the end, return a list of the files processed
                var tmpResults = new List<string>();
                // A successful call always returns exactly one file name.
                tmpResults.Add(resultFileName);
                return tmpResults;
            }
            catch (Exception ex)
            {
                // Every failure is logged and then raised again with this method's name as a
                // prefix.
                CAREWare_Translator_Utility.jEventLogger.LogEvent("DorvaVan.CreateCSVFilesFromExcelFile: Error getting dataset: " + ex.Message);
                throw new Exception("DorvaVan.CreateCSVFilesFromExcelFile: Error getting dataset: " + ex.Message);
            }
            finally
            {
                // Runs on success and on failure alike. The DataSet already holds the data, so the
                // file is no longer needed.
                if (cnn != null && cnn.State != ConnectionState.Closed)
                    cnn.Close();
            }
        }

        // Writes Insurance records out to the result file, sums the Copay, and changes the Qty to 1.
        private void WriteInsuranceRecords(DataSet ds, string pFileName, List<string> FileColumns)
        {
            // Holds the pending merged row. It is written only when a row with a different key
            // appears, or after the loop ends.
            DataRow lastPatientRow = null;

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                // Rows missing PATIENT or DOB are skipped without flushing the pending row. A
                // matching row that follows a blank one therefore still merges.
                if (dr["PATIENT"].ToString() != "" && dr["DOB"].ToString() != "")
                {
                    // Sums the COPAY for patients that have more than one drug
                    if (lastPatientRow is null)
                    {
                        // The DataRow is changed in place. A sheet without a QTY column makes this
                        // assignment throw, which fails the whole conversion. This first row's
                        // COPAY keeps its read value until a matching row is added to it.
                        lastPatientRow = dr;
                        lastPatientRow["QTY"] = 1;
                    }
                    else
                    {
                        // Only adjacent rows are merged, so the sheet must already list each
                        // patient's fills next to each other. Two lines that match on patient,
                        // DOB, sex, plan and fill date but are split by another row come out as
                        // separate records. The comparison is binary, so case differences count as
                        // a mismatch, and two empty cells (DBNull) match.
                        if (Equals(dr["PATIENT"], lastPatientRow["PATIENT"]) &&
                                Equals(dr["DOB"], lastPatientRow["DOB"]) &&
                                Equals(dr["SEX"], lastPatientRow["SEX"]) &&
                                Equals(dr["PLAN"], lastPatientRow["PLAN"]) &&
                                Equals(dr["FILL DATE"], lastPatientRow["FILL DATE"]))
                        {
                            // nzDbl turns blank copays into 0, so copays 5, blank and 7.5 on three
                            // matching adjacent rows give 12.5. Text that is not numeric makes
                            // nzDbl throw and aborts the file.
                            lastPatientRow["COPAY"] = nzDbl(lastPatientRow["COPAY"], 0) + nzDbl(dr["COPAY"], 0);
                        }
                        else
                        {
                            WriteRecordFromRow(lastPatientRow, FileColumns, pFileName);
                            lastPatientRow = dr;
                            lastPatientRow["QTY"] = 1;
                            // The new pending row's copay is normalised so that a blank cell is
                            // written as 0.
                            lastPatientRow["COPAY"] = nzDbl(lastPatientRow["COPAY"], 0);
                        }
                    }
                }
            }
            // This flushes the final group. If no row qualified, the row passed is null,
            // WriteRecordFromRow logs the resulting error, and no data line is written.
            WriteRecordFromRow(lastPatientRow, FileColumns, pFileName);
        }

        /// <summary>
        /// Unlike the insurance path, rows are neither merged nor changed, so QTY passes through as
        /// read.
        /// </summary>
        private void WriteDrugPaymentRecords(DataSet ds, string pFileName, List<string> FileColumns)
        {
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (dr["PATIENT"].ToString() != "" && dr["DOB"].ToString() != "")
                    WriteRecordFromRow(dr, FileColumns, pFileName);
            }
        }

        /// <summary>
        /// Fields are emitted in the order of pColumns, matching the header that SetupResultFile
        /// built. PATIENT expands to two fields, so "SMITH, JOHN" becomes SMITH,JOHN. Any
        /// exception, such as a name without exactly one comma, is logged, only that row is
        /// dropped, and the caller carries on.
        /// </summary>
        public void WriteRecordFromRow(DataRow dr, List<string> pColumns, string pFileName)
        {
            try
            {
                var str = new StringBuilder();

                foreach (string c in pColumns)
                {
                    if (c.ToUpper() == "PATIENT")
                    {
                        if (str.Length > 0)
                            str.Append(",");
                        str.Append(ParseLastName(Conversions.ToString(dr["PATIENT"])));
                        str.Append("," + ParseFirstName(Conversions.ToString(dr["PATIENT"])));
                    }
                    else if (c.ToUpper() == "NDC")
                    {
                        string val = dr["NDC"].ToString();
                        // The dashes are stripped, so 1234-5678-90 is written as 1234567890.
                        if (val.Contains("-"))
                            val = val.Replace("-", "");
                        if (str.Length > 0)
                            str.Append(",");
                        str.Append(val);
                    }
                    else
                    {
                        if (str.Length > 0)
                            str.Append(",");
                        // A DBNull cell's ToString is empty, so empty cells become empty fields.
                        str.Append(SafeString(dr[c].ToString()));
                    } 
                }

                // The file is reopened and closed for each row.
                WriteLine(pFileName, str.ToString());
            }
            catch (Exception ex)
            {
                CAREWare_Translator_Utility.jEventLogger.LogEvent("DorvaVan: Error writing client row: " + ex.Message);
            }
        }

        // Creates an emtpy file with the passed in name, and write the headers to it
        private string SetupResultFile(string pSourceFile, List<string> pHeaderColumns)
        {
            // For example, C:\in\claims.xlsx gives C:\in\claims.csv. Any existing file with that
            // name is deleted, so a re-run replaces the earlier output.
            string SourceFileWithoutPath = Path.GetFileNameWithoutExtension(pSourceFile) + ".csv";
            string csvFile = Path.Combine(Path.GetDirectoryName(pSourceFile), SourceFileWithoutPath);
            if (File.Exists(csvFile))
                File.Delete(csvFile);

            var str = new StringBuilder();
            foreach (string s in pHeaderColumns)
            {
                // PATIENT becomes two header columns, matching the two fields that
                // WriteRecordFromRow writes.
                if (s.ToUpper() == "PATIENT")
                    str.Append("LASTNAME,FIRSTNAME,");
                else
                {
                    // A header that contains a comma is quoted so that it stays one field.
                    if (s.Contains(","))
                        str.Append("\"" + s + "\",");
                    else
                        str.Append(s + ",");
                } 
            }

            // Each name was followed by a comma. The final comma is swapped for CRLF to end the
            // header line, which assumes at least one column, since an empty builder makes the
            // index -1 and throws.
            str.Replace(",", "\r\n", str.Length - 1, 1);

            File.WriteAllText(csvFile, str.ToString());

            return csvFile;
        }

        /// <summary>
        /// This requires exactly one comma. "DOE, JANE" gives "JANE", while "DOE" or "DOE, JANE, A"
        /// throws.
        /// </summary>
        public string ParseFirstName(string PatientName)
        {
            string[] tmp = PatientName.Split(',');
            if (tmp.Length != 2)
                throw new Exception("Incorrect PatientName format for patient: " + PatientName);

            return tmp[1].Trim();
        }

        /// <summary>
        /// It applies the same one-comma rule as ParseFirstName and returns the trimmed part before
        /// the comma.
        /// </summary>
        public string ParseLastName(string PatientName)
        {
            string[] tmp = PatientName.Split(',');
            if (tmp.Length != 2)
                throw new Exception("Incorrect PatientName format for patient: " + PatientName);

            return tmp[0].Trim();
        }

        /// <summary>
        /// Names keep the sheet's column order, which fixes the field order of both the header and
        /// the rows.
        /// </summary>
        private List<string> GetFileColumns(DataSet ds)
        {
            var tmpList = new List<string>();

            foreach (DataColumn dc in ds.Tables[0].Columns)
                tmpList.Add(dc.ColumnName.ToUpper());
            return tmpList;
        }

        private void WriteLine(string pFileName, string pLineToWrite)
        {
            // SetupResultFile must have created the file first, otherwise every row write fails
            // here.
            if (!File.Exists(pFileName))
                throw new Exception("File does not exist: " + pFileName);

            StreamWriter sw = null;
            try
            {
                // The second argument, true, opens the file in append mode, so rows accumulate
                // after the header.
                sw = new StreamWriter(pFileName, true);
                sw.WriteLine(pLineToWrite);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (sw != null)
                    sw.Close();
            }
        }
        private DateTime SafeDate(string val)
        {
            DateTime output;

            // A blank value, the text NULL in any case, or one that cannot be parsed all map to
            // DateTime.MinValue instead of throwing.
            if (val.Trim() == "" || val.ToUpper() == "NULL")
                output = DateTime.MinValue;
            else
            {
                try
                {
                    output = Conversions.ToDate(val);
                }
                catch (Exception)
                {
                    output = DateTime.MinValue;
                }
            }

            return output;
        }

        private string SafeString(string pOriginalValue)
        {
            // The text NULL becomes an empty field, and any value containing a comma, a quote or a
            // line break is quoted, its quotes doubled, so it stays one CSV field.
            if (pOriginalValue.ToUpper() == "NULL")
                return "";
            else
            {
                // For example, 5" tube is written as "5"" tube", and plain values are returned
                // unchanged.
                if (pOriginalValue.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0)
                    return "\"" + pOriginalValue.Replace("\"", "\"\"") + "\"";
                else
                    return pOriginalValue;
            }
        }

        public double nzDbl(object Value, double defaultValue = double.MinValue)
        {
            if (Value is null)
                return defaultValue;
            else if (Value.GetType() == typeof(DBNull))
                return defaultValue;
            else if (Value.ToString() == "")
                return defaultValue;
            else if (Value is double && Conversions.ToDouble(Value) == double.MinValue)
                return defaultValue;
            else if (Value is float && Conversions.ToSingle(Value) == float.MinValue)
                return defaultValue;
            else if (Value is int && Conversions.ToInteger(Value) == int.MinValue)
                return defaultValue;
            else
                return Conversions.ToDouble(Value);
        }
    }
}
