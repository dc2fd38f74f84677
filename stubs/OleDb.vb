' Stand-in for the Jet 4.0 / ACE 12.0 OLE DB providers, which this machine lacks: Mono's
' System.Data.OleDb throws NotImplementedException. It keeps the System.Data.OleDb names with
' only the members the program calls. A workbook (Extended Properties "Excel ...") is read with
' ExcelDataReader; a database (.mdb) is a SQLite file, handed on to Mono.Data.Sqlite.
' The C# plug-ins, which only read workbooks, have the same workbook part in OleDb.cs.
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports ExcelDataReader
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
        Public Shared ReadOnly Columns As Guid = Guid.NewGuid()
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String = ""
        Private mState As ConnectionState = ConnectionState.Closed
        ''' <summary>The sheets, named as Jet names them, when the source is a workbook.</summary>
        Friend Workbook As DataSet
        ''' <summary>The open database, when the source is not a workbook.</summary>
        Friend Database As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal pConnectionString As String)
            ConnectionString = pConnectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return mState
            End Get
        End Property

        Public Sub Open()
            Dim csb As New DbConnectionStringBuilder()
            csb.ConnectionString = ConnectionString
            Dim source As String = CStr(csb("Data Source"))
            If Not File.Exists(source) Then Throw New FileNotFoundException("Could not find file '" & source & "'.", source)
            Dim extended As Object = Nothing
            If csb.TryGetValue("Extended Properties", extended) AndAlso CStr(extended).Trim.StartsWith("Excel", StringComparison.OrdinalIgnoreCase) Then
                Workbook = ReadWorkbook(source)
            Else
                Database = New SqliteConnection("Data Source=" & source)
                Database.Open()
            End If
            mState = ConnectionState.Open
        End Sub

        Public Sub Close()
            If Not IsNothing(Database) Then Database.Dispose()
            Database = Nothing
            Workbook = Nothing
            mState = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' Tables: TABLE_NAME and TABLE_TYPE ("TABLE"). Columns: TABLE_NAME, COLUMN_NAME,
        ''' IS_NULLABLE, DATA_TYPE (OLE DB type code) and CHARACTER_MAXIMUM_LENGTH. The
        ''' restrictions are catalog, schema, table, then type or column; Nothing matches all.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            If mState <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            Dim dt As New DataTable("Schema")
            For Each col As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME"}
                dt.Columns.Add(col)
            Next
            Dim names As New List(Of String)
            If Not IsNothing(Workbook) Then
                For Each sheet As DataTable In Workbook.Tables
                    names.Add(sheet.TableName)
                Next
            Else
                Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name", Database)
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            names.Add(reader.GetString(0))
                        End While
                    End Using
                End Using
            End If

            If schema = OleDbSchemaGuid.Tables Then
                dt.Columns.Add("TABLE_TYPE")
                For Each name As String In names
                    dt.Rows.Add(Nothing, Nothing, name, "TABLE")
                Next
            ElseIf schema = OleDbSchemaGuid.Columns AndAlso IsNothing(Workbook) Then
                dt.Columns.Add("COLUMN_NAME")
                dt.Columns.Add("ORDINAL_POSITION", GetType(Long))
                dt.Columns.Add("IS_NULLABLE", GetType(Boolean))
                dt.Columns.Add("DATA_TYPE", GetType(Integer))
                dt.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                For Each name As String In names
                    Using cmd As New SqliteCommand("PRAGMA table_info([" & name & "])", Database)
                        Using reader As SqliteDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                Dim declared As String = reader("type").ToString.ToUpper
                                Dim code As Integer = OleDbTypeCode(declared)
                                Dim length As Object = DBNull.Value
                                If code = 130 Then length = If(declared.Contains("("), CLng(declared.Split("("c, ")"c)(1)), 0L)
                                dt.Rows.Add(Nothing, Nothing, name, reader("name").ToString, CLng(reader("cid")) + 1, CLng(reader("notnull")) = 0, code, length)
                            End While
                        End Using
                    End Using
                Next
            Else
                Throw New ArgumentException("Schema not supported: " & schema.ToString)
            End If

            If Not IsNothing(restrictions) Then
                For i As Integer = 0 To Math.Min(restrictions.Length, dt.Columns.Count) - 1
                    If IsNothing(restrictions(i)) Then Continue For
                    For Each row As DataRow In dt.Select()
                        If Not String.Equals(row(i).ToString, restrictions(i).ToString, StringComparison.OrdinalIgnoreCase) Then dt.Rows.Remove(row)
                    Next
                Next
            End If
            Return dt
        End Function

        ''' <summary>
        ''' The OLE DB type code of a declared SQLite column type.
        ''' </summary>
        Private Shared Function OleDbTypeCode(ByVal declared As String) As Integer
            Select Case declared.Split("("c)(0).Trim
                Case "DATETIME", "DATE" : Return 7
                Case "BIT", "YESNO", "BOOLEAN" : Return 11
                Case "CURRENCY", "MONEY" : Return 6
                Case "SMALLINT", "SHORT" : Return 2
                Case "INTEGER", "INT", "LONG", "COUNTER" : Return 3
                Case "SINGLE", "REAL" : Return 4
                Case "DOUBLE", "FLOAT", "NUMBER" : Return 5
                Case Else : Return 130
            End Select
        End Function

        ''' <summary>
        ''' One table per sheet, named as Jet names it: "Sheet1$", or "'Case Mgr$'" for a name
        ''' with other signs than letters, digits and underscores. The first row gives the column
        ''' names (an empty one "F" and its number); the other rows, but wholly empty ones, the
        ''' data. A column whose cells are all of one type keeps it, any other holds text.
        ''' </summary>
        Private Shared Function ReadWorkbook(ByVal path As String) As DataSet
            Dim ds As New DataSet
            Using stream As FileStream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        Dim rows As New List(Of Object())
                        While reader.Read()
                            Dim cells(reader.FieldCount - 1) As Object
                            For i As Integer = 0 To reader.FieldCount - 1
                                cells(i) = reader.GetValue(i)
                            Next
                            If Array.Exists(cells, Function(c) Not IsNothing(c)) Then rows.Add(cells)
                        End While
                        Dim name As String = reader.Name & "$"
                        If Not System.Text.RegularExpressions.Regex.IsMatch(reader.Name, "^\w+$") Then name = "'" & name & "'"
                        ds.Tables.Add(SheetTable(name, rows))
                    Loop While reader.NextResult()
                End Using
            End Using
            Return ds
        End Function

        Private Shared Function SheetTable(ByVal name As String, ByVal rows As List(Of Object())) As DataTable
            Dim dt As New DataTable(name)
            If rows.Count = 0 Then Return dt
            For i As Integer = 0 To rows(0).Length - 1
                Dim type As Type = Nothing
                For r As Integer = 1 To rows.Count - 1
                    Dim cell As Object = rows(r)(i)
                    If IsNothing(cell) Then Continue For
                    If IsNothing(type) Then
                        type = cell.GetType
                    ElseIf type IsNot cell.GetType Then
                        type = GetType(String)
                    End If
                Next
                Dim header As String = If(IsNothing(rows(0)(i)), "F" & (i + 1), rows(0)(i).ToString)
                dt.Columns.Add(header, If(type, GetType(String)))
            Next
            For r As Integer = 1 To rows.Count - 1
                Dim row As DataRow = dt.NewRow
                For i As Integer = 0 To rows(r).Length - 1
                    If Not IsNothing(rows(r)(i)) Then row(i) = If(dt.Columns(i).DataType Is GetType(String), rows(r)(i).ToString, rows(r)(i))
                Next
                dt.Rows.Add(row)
            Next
            Return dt
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Sub New(ByVal pCommandText As String, ByVal pConnection As OleDbConnection)
            CommandText = pCommandText
            Connection = pConnection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            If IsNothing(Connection) OrElse IsNothing(Connection.Database) Then Throw New InvalidOperationException("ExecuteNonQuery requires an open database connection.")
            Using cmd As New SqliteCommand(CommandText, Connection.Database)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        ''' <summary>Set by an OleDbCommandBuilder, which Update needs.</summary>
        Friend Builder As OleDbCommandBuilder

        Public Sub New()
        End Sub

        Public Sub New(ByVal pSelectCommand As OleDbCommand)
            SelectCommand = pSelectCommand
        End Sub

        ''' <summary>
        ''' Adds the result as the table "Table". From a workbook, the select names the sheet in
        ''' brackets: select * from [Sheet1$].
        ''' </summary>
        Public Function Fill(ByVal ds As DataSet) As Integer
            Dim cnn As OleDbConnection = SelectCommand.Connection
            If Not IsNothing(cnn.Workbook) Then
                Dim text As String = SelectCommand.CommandText
                Dim sheet As String = text.Substring(text.IndexOf("["c) + 1, text.LastIndexOf("]"c) - text.IndexOf("["c) - 1)
                If Not cnn.Workbook.Tables.Contains(sheet) Then Throw New Exception("The Microsoft Jet database engine could not find the object '" & sheet & "'.")
                Dim dt As DataTable = cnn.Workbook.Tables(sheet).Copy()
                dt.TableName = "Table"
                ds.Tables.Add(dt)
                Return dt.Rows.Count
            End If
            Using da As New SqliteDataAdapter(New SqliteCommand(SelectCommand.CommandText, cnn.Database))
                Return da.Fill(ds)
            End Using
        End Function

        ''' <summary>
        ''' Writes the added, changed and deleted rows of the table "Table" through commands the
        ''' builder derives from the select.
        ''' </summary>
        Public Function Update(ByVal ds As DataSet) As Integer
            If IsNothing(Builder) Then Throw New InvalidOperationException("Update requires a valid InsertCommand when passed DataRow collection with new rows.")
            Using da As New SqliteDataAdapter(New SqliteCommand(SelectCommand.CommandText, SelectCommand.Connection.Database))
                Using bld As New SqliteCommandBuilder(da)
                    Return da.Update(ds)
                End Using
            End Using
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
            adapter.Builder = Me
        End Sub
    End Class

End Namespace
