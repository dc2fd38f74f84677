// Stand-in for the Jet 4.0 / ACE 12.0 OLE DB providers, which this machine lacks: Mono's
// System.Data.OleDb throws NotImplementedException. It keeps the System.Data.OleDb names with
// only the members the C# plug-ins call, which read workbooks only: a workbook is read with
// ExcelDataReader, as the workbook part of OleDb.vb (the Visual Basic projects' copy) does.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using ExcelDataReader;

namespace System.Data.OleDb
{
    public static class OleDbSchemaGuid
    {
        public static readonly Guid Tables = Guid.NewGuid();
    }

    public class OleDbConnection : IDisposable
    {
        public string ConnectionString { get; set; } = "";
        public ConnectionState State { get; private set; } = ConnectionState.Closed;
        /// <summary>The sheets, named as Jet names them.</summary>
        internal DataSet Workbook;

        public void Open()
        {
            var csb = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
            var source = (string)csb["Data Source"];
            if (!File.Exists(source)) throw new FileNotFoundException("Could not find file '" + source + "'.", source);
            if (!csb.TryGetValue("Extended Properties", out var extended) || !extended.ToString().Trim().StartsWith("Excel", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("This stand-in opens workbooks only.");
            Workbook = ReadWorkbook(source);
            State = ConnectionState.Open;
        }

        public void Close()
        {
            Workbook = null;
            State = ConnectionState.Closed;
        }

        public void Dispose() => Close();

        /// <summary>
        /// Tables only: TABLE_NAME and TABLE_TYPE ("TABLE"), one row a sheet. The restrictions are
        /// catalog, schema, table and type; null matches all.
        /// </summary>
        public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
        {
            if (State != ConnectionState.Open) throw new InvalidOperationException("The connection is not open.");
            if (schema != OleDbSchemaGuid.Tables) throw new ArgumentException("Schema not supported: " + schema);
            var dt = new DataTable("Schema");
            foreach (var col in new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE" })
                dt.Columns.Add(col);
            foreach (DataTable sheet in Workbook.Tables)
                dt.Rows.Add(null, null, sheet.TableName, "TABLE");
            if (restrictions != null)
                for (int i = 0; i < Math.Min(restrictions.Length, dt.Columns.Count); i++)
                    if (restrictions[i] != null)
                        foreach (var row in dt.Select())
                            if (!string.Equals(row[i].ToString(), restrictions[i].ToString(), StringComparison.OrdinalIgnoreCase)) dt.Rows.Remove(row);
            return dt;
        }

        /// <summary>
        /// One table per sheet, named as Jet names it: "Sheet1$", or "'Case Mgr$'" for a name with
        /// other signs than letters, digits and underscores. The first row gives the column names
        /// (an empty one "F" and its number); the other rows, but wholly empty ones, the data. A
        /// column whose cells are all of one type keeps it, any other holds text.
        /// </summary>
        private static DataSet ReadWorkbook(string path)
        {
            var ds = new DataSet();
            using (var stream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (var reader = ExcelReaderFactory.CreateReader(stream))
            {
                do
                {
                    var rows = new List<object[]>();
                    while (reader.Read())
                    {
                        var cells = new object[reader.FieldCount];
                        for (int i = 0; i < reader.FieldCount; i++) cells[i] = reader.GetValue(i);
                        if (Array.Exists(cells, c => c != null)) rows.Add(cells);
                    }
                    var name = reader.Name + "$";
                    if (!Regex.IsMatch(reader.Name, @"^\w+$")) name = "'" + name + "'";
                    ds.Tables.Add(SheetTable(name, rows));
                } while (reader.NextResult());
            }
            return ds;
        }

        private static DataTable SheetTable(string name, List<object[]> rows)
        {
            var dt = new DataTable(name);
            if (rows.Count == 0) return dt;
            for (int i = 0; i < rows[0].Length; i++)
            {
                Type type = null;
                for (int r = 1; r < rows.Count; r++)
                {
                    var cell = rows[r][i];
                    if (cell == null) continue;
                    type = type == null ? cell.GetType() : type != cell.GetType() ? typeof(string) : type;
                }
                dt.Columns.Add(rows[0][i] == null ? "F" + (i + 1) : rows[0][i].ToString(), type ?? typeof(string));
            }
            for (int r = 1; r < rows.Count; r++)
            {
                var row = dt.NewRow();
                for (int i = 0; i < rows[r].Length; i++)
                    if (rows[r][i] != null) row[i] = dt.Columns[i].DataType == typeof(string) ? rows[r][i].ToString() : rows[r][i];
                dt.Rows.Add(row);
            }
            return dt;
        }
    }

    public class OleDbCommand
    {
        public string CommandText { get; set; }
        public OleDbConnection Connection { get; set; }

        public OleDbCommand(string commandText, OleDbConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }
    }

    public class OleDbDataAdapter
    {
        public OleDbCommand SelectCommand { get; set; }

        public OleDbDataAdapter(OleDbCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }

        /// <summary>Adds the sheet named in brackets (select * from [Sheet1$]) as the table "Table".</summary>
        public int Fill(DataSet ds)
        {
            var text = SelectCommand.CommandText;
            var sheet = text.Substring(text.IndexOf('[') + 1, text.LastIndexOf(']') - text.IndexOf('[') - 1);
            var workbook = SelectCommand.Connection.Workbook;
            if (workbook == null || !workbook.Tables.Contains(sheet)) throw new Exception("The Microsoft Jet database engine could not find the object '" + sheet + "'.");
            var dt = workbook.Tables[sheet].Copy();
            dt.TableName = "Table";
            ds.Tables.Add(dt);
            return dt.Rows.Count;
        }
    }
}
