' Manages an Access .mdb output file through OLE DB. SetupTemplateFile copies the template over
' the destination path, checks that it opens and empties the export tables, after which
' AddProviderRecord and AddRecordsGeneric append rows. Reads go through GetData, which loads a
' whole table into a DataSet with a SELECT * query. Writes go through UpdateDatabase, which
' rebuilds an adapter on that same query so the command builder can derive the insert and delete
' statements. Each call opens and closes its own connection from DestinationFilePath, so no
' connection is held between calls.
Imports System.Data.OleDb

Public Class TDI_AccessDBManager
	''' <summary>
	''' Relative path, so the template is looked up in the process's current working directory.
	''' </summary>
	Public Const PDI_TEMPLATE_FILENAME As String = "PDI Template.mdb"
	Public DestinationFilePath As String
	Public Shared Event SendMessage(ByVal text As String)
	Public Sub New(ByVal pFilePath As String)
		DestinationFilePath = pFilePath
	End Sub

	Public Sub AddProviderRecord(ByVal ProviderName As String)
		Try
			Dim cmd As String = "Select * from exp_provider"
			' The whole table is loaded so the name check below runs in memory with
			' DataTable.Select; quotes in the name are doubled so a name like O'Neil stays a valid
			' filter literal.
			Dim ds As DataSet = GetData(cmd, "exp_provider")
			Dim row As DataRow

			'only add the provider record if we have one
			If ds.Tables(0).Select("prv_name = '" & Replace(ProviderName, "'", "''") & "'").Length = 0 Then
				row = ds.Tables(0).NewRow
				row("prv_name") = ProviderName
				ds.Tables(0).Rows.Add(row)
				' UpdateDatabase reissues the same SELECT so the command builder can generate the
				' INSERT for the new row.
				UpdateDatabase(ds, cmd)
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Copies each record into a new row, mapping columns to record properties through
	''' PropertyFieldMapManager and then adding the record's generic values by column name. A
	''' failing record is logged and skipped while the rest still go in. The return value counts
	''' failed records, not added ones.
	''' </summary>
	Public Function AddRecordsGeneric(recs As CSVRecordSet) As Integer
		Dim tally As Integer = 0
		Dim added As Integer = 0
		Dim errCount As Integer = 0
		Dim tableName As String = recs.TableName
		' Fetched once and used below to decide whether a missing value is allowed for a column.
		Dim tableSchema As DataTable = GetTableSchema(recs.TableName)
		Dim cmd As String = "Select * from " & tableName
		Dim ds As DataSet = GetData(cmd, tableName)
		Dim row As DataRow

		For Each rec In recs.Records
			Dim dcitem As DataColumn
			Dim tProp As String


			tally += 1

			Dim id As String = ""
			Try
				row = ds.Tables(0).NewRow
				For Each dcitem In ds.Tables(0).Columns
					' only update fields that we didn't explicitly add
					tProp = PropertyFieldMapManager.instance.PropertyName(recs.TableName, dcitem.ColumnName)
					' An empty property name means the column has no mapping and keeps its
					' default.
					If tProp <> "" Then
						' ValueorNull turns sentinels and empty strings into DBNull, e.g. an
						' Integer property holding Integer.MinValue becomes DBNull and falls to
						' the required-field check.
						Dim v As Object = ValueorNull(CallByName(rec, tProp, CallType.Get))
						Dim req As Boolean
						If Not IsNothing(v) AndAlso Not v Is DBNull.Value Then
							'it's assigned to something other than null, nothing, or an empty string
							row(dcitem.ColumnName) = v
						Else
							' IS_NULLABLE from this column's schema row; when it reads False the
							' column cannot take null, so the whole record is rejected.
							req = nzBool(tableSchema.Select("COLUMN_NAME = '" & dcitem.ColumnName & "'")(0)("IS_NULLABLE"), False)
							If Not req Then
								Throw New Exception("Missing value for required field: " & dcitem.ColumnName)
							End If
						End If
					End If
				Next

				'add custom vals
				If Not IsNothing(rec.GetValuesGeneric) Then
					' Generic values are written after the mapped columns, so a key naming a
					' mapped column overwrites it; a key with no matching column makes the DataRow
					' indexer throw and fails the record.
					For Each n As String In rec.GetValuesGeneric.Keys
						Dim val As Object = ValueorNull(rec.GetValuesGeneric(n))
						row(n) = val
					Next
				End If

				' The row joins the table only after every column succeeded, so a failed record
				' leaves no partial row behind.
				ds.Tables(0).Rows.Add(row)
				added += 1
			Catch ex As Exception
				jEventLogger.LogEvent("    Error on record " & nzStr(rec.PK & ": " & ex.Message, "", False))
				errCount += 1
			End Try

		Next

		' One batch write for the whole set, after all per-record errors have been logged.
		UpdateDatabase(ds, cmd)
		' E.g. 100 records with 2 failures logs "Added 98/100" and the method returns 2.
		jEventLogger.LogEvent(tableName & ": Added " & added & "/" & recs.RecordCount & " records")
		Return errCount
	End Function


	' table extension model
	Public Sub AddCustomFieldsIfNecessary(tableName As String, fields As Dictionary(Of String, Object))
		' Adds a column for each field name the table lacks, with the Access type chosen from the
		' runtime type of the sample value: Int32 and Double give Number, DateTime gives Date,
		' Boolean gives Bit, anything else, Nothing included, gives Text(255). Existing columns
		' are left as they are.
		Dim cmd As String = "Select * from " & tableName
		Dim ds As DataSet = GetData(cmd, tableName)
		For Each f In fields.Keys
			If Not ds.Tables(0).Columns.Contains(f) Then
				'add the column to the table
				Dim datatype As String = ""
				If TypeOf fields(f) Is Int32 Then
					datatype = "Number"
				ElseIf TypeOf fields(f) Is Double Then
					datatype = "Number"
				ElseIf TypeOf fields(f) Is DateTime Then
					datatype = "Date"
				ElseIf TypeOf fields(f) Is Boolean Then
					datatype = "Bit"
				Else
					datatype = "Text(255)"
				End If
				AddColumnToTable(tableName, f, datatype)
			End If
		Next

	End Sub

	''' <summary>
	''' The three Nothing restrictions leave catalog, schema and table open, so column metadata for
	''' every table comes back.
	''' </summary>
	Friend Function getColumnSchema() As DataTable
		Dim oleDBcnn As New OleDbConnection(ConnectionString)
		oleDBcnn.Open()

		Try
			Return oleDBcnn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object(2) {})

		Catch ex As Exception
			Throw ex
		Finally
			oleDBcnn.Close()
		End Try
	End Function
	Private ReadOnly Property ConnectionString As String
		Get
			Return Me.ConnectionString(Me.DestinationFilePath)
		End Get
	End Property


	''' <summary>
	''' Picks the provider by process bitness, ACE for a 64-bit process and Jet for a 32-bit one,
	''' and logs in as Admin with an empty password.
	''' </summary>
	Private ReadOnly Property ConnectionString(FilePathOrName As String) As String
		Get
			Dim retVal As String
			Dim prov As String

			If IsPlatformX64() = True Then
				prov = "Microsoft.ACE.OLEDB.12.0"
			Else
				prov = "Microsoft.Jet.OLEDB.4.0"
			End If

			retVal = "Provider=" & prov & "; Data Source=" & FilePathOrName & ";" + _
		   "User Id=Admin; Password=;"

			Return retVal
		End Get
	End Property

	''' <summary>
	''' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, so this reports the process, not
	''' the operating system.
	''' </summary>
	Public Function IsPlatformX64() As Boolean
		Dim retVal As Boolean = False
		Dim p As Integer = IntPtr.Size

		If p = 8 Then
			retVal = True
		End If
		Return retVal
	End Function

	''' <summary>
	''' Any failure to open is rethrown rather than reported as False.
	''' </summary>
	Private Function FileIsValid() As Boolean
		Dim oleDBcnn As New OleDbConnection
		Try
			oleDBcnn.ConnectionString = ConnectionString
			oleDBcnn.Open()
		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try

		Return True
	End Function

	''' <summary>
	''' Returns Nothing instead of an empty DataSet when the table is absent, so callers that index
	''' Tables(0) check for it first, as DeleteRecordsFromTable and GetProviderCode do.
	''' </summary>
	Public Function GetData(ByVal commandString As String, tableName As String) As DataSet
		Dim ds As New DataSet
		Dim oleDBcnn As New OleDbConnection
		Dim cmdGetPDIData As New OleDbCommand(commandString, oleDBcnn)

		Try
			Dim oleDBdar As New OleDbDataAdapter(cmdGetPDIData)
			oleDBcnn.ConnectionString = ConnectionString
			oleDBcnn.Open()

			' Checked before Fill so a missing table yields Nothing rather than an OLE DB error.
			If TableExists(oleDBcnn, tableName) Then
				oleDBdar.Fill(ds)
			Else
				ds = Nothing
			End If

		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then
				oleDBcnn.Close()
				oleDBcnn.Dispose()
			End If
		End Try
		Return ds
	End Function

	Private Function TableExists(ByVal cnn As OleDbConnection, ByVal tableName As String) As Boolean
		Dim sh As DataTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
		Dim row As DataRow
		Dim retVal As Boolean = False

		For Each row In sh.Rows
			' Compared upper-cased, so "EXP_CLIENT" matches exp_client.
			If nzStr(row("TABLE_NAME"), "", False).ToUpper = tableName.ToUpper Then
				retVal = True
				Exit For
			End If
		Next
		Return retVal
	End Function

	''' <summary>
	''' Integer.MinValue, Double.MinValue, Date.MinValue and anything whose text is empty become
	''' DBNull; Nothing stays Nothing; every other value is returned as its string form, leaving
	''' conversion to the DataRow column type.
	''' </summary>
	Private Function ValueorNull(ByVal value As Object) As Object
		If IsNothing(value) Then
			Return Nothing
		Else
			If TypeOf value Is Integer AndAlso CInt(value) = Integer.MinValue Then
				Return DBNull.Value
			ElseIf TypeOf value Is Double AndAlso CDbl(value) = Double.MinValue Then
				Return DBNull.Value
			ElseIf TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then
				Return DBNull.Value
			ElseIf TypeOf value Is Boolean AndAlso value.ToString = "" Then
				Return DBNull.Value
			ElseIf value.ToString = "" Then
				Return DBNull.Value
			Else
				Return value.ToString
			End If
		End If
	End Function

	Private Function GetTableSchema(Optional tableName As String = "") As DataTable
		Dim retVal As DataTable = Nothing
		Dim oleDBcnn As New OleDbConnection

		Try
			oleDBcnn.ConnectionString = ConnectionString
			oleDBcnn.Open()

			' With no name all four restrictions are Nothing and every table's columns come back;
			' otherwise the third restriction limits results to that table.
			If tableName = "" Then
				retVal = oleDBcnn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object(3) {})
			Else
				retVal = oleDBcnn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tableName, Nothing})
			End If

		Catch ex As Exception
			Throw New System.Exception("AccessDBManager.GetTableSchema: " & ex.Message)
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try
		Return retVal
	End Function

	''' <summary>
	''' Name from the first exp_provider row, or an empty string when the table is missing or has no
	''' rows.
	''' </summary>
	Private Function GetProviderCode() As String
		Dim ds As DataSet
		Dim retVal As String

		Try
			ds = GetData("SELECT * FROM exp_provider", "exp_provider")
			If IsNothing(ds) OrElse IsNothing(ds.Tables(0)) OrElse ds.Tables(0).Rows.Count = 0 Then
				retVal = ""
			Else
				retVal = ds.Tables(0).Rows(0).Item("prv_name").ToString
			End If
			Return retVal
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Order matters: the template replaces the destination, its attributes are reset, the
	''' connection is tested, and only then are the export tables emptied.
	''' </summary>
	Public Sub SetupTemplateFile(Optional fileNumber As String = "")
		Dim Err_msg As String

		If Not IO.File.Exists(PDI_TEMPLATE_FILENAME) Then
			Throw New Exception("Could not find the file 'PDI Template.mdb'.")
		Else
			IO.File.Copy(PDI_TEMPLATE_FILENAME, Me.DestinationFilePath, True)
			' Clears attributes such as read-only carried over from the template copy.
			IO.File.SetAttributes(DestinationFilePath, IO.FileAttributes.Normal)
		End If

		If Not Me.FileIsValid() Then
			Err_msg = "Could not make a connection to the specified file. Be sure:"
			Err_msg &= vbNewLine & " - the .mdb exists"
			Err_msg &= vbNewLine & " - it is NOT password protected"
			Err_msg &= vbNewLine & " - the 'Admin' user has full permission on all tables."
			Throw New Exception(Err_msg)
		End If

		ClearAllRecords()
	End Sub

	Private Sub UpdateRequiredColumnsInDB()
	End Sub

	Private Sub UpdateColumn(tableName As String, ByVal columnName As String, ByVal dataType As String)
		Dim strQuery As String = "ALTER TABLE " & tableName & " DROP COLUMN " + columnName + " " + dataType + " NULL "
		Dim oleDBcnn As OleDbConnection

		Try
			oleDBcnn = New OleDbConnection(ConnectionString)
			oleDBcnn.Open()
			Dim oleDBcmd As New System.Data.OleDb.OleDbCommand(strQuery, oleDBcnn)
			oleDBcmd.ExecuteNonQuery()
		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try
	End Sub

	''' <summary>
	''' Empties fourteen export tables one at a time; a table absent from the file is skipped
	''' because GetData returns Nothing for it.
	''' </summary>
	Private Sub ClearAllRecords()
		DeleteRecordsFromTable("exp_provider")
		DeleteRecordsFromTable("exp_diagnosis")
		DeleteRecordsFromTable("exp_medication")
		DeleteRecordsFromTable("exp_pregnancy")
		DeleteRecordsFromTable("exp_referral")
		DeleteRecordsFromTable("exp_service")
		DeleteRecordsFromTable("exp_test")
		DeleteRecordsFromTable("exp_immunization")
		DeleteRecordsFromTable("exp_annual_review")
		DeleteRecordsFromTable("exp_client")
		DeleteRecordsFromTable("exp_insurance_assessment")
		DeleteRecordsFromTable("exp_poverty_level_assessment")
		DeleteRecordsFromTable("exp_custom_subform")
		DeleteRecordsFromTable("exp_eligibility")
	End Sub

	Private Sub DeleteRecordsFromTable(ByVal tableName As String)
		Dim cmd As String = "Select * from " & tableName
		Dim ds As DataSet = GetData(cmd, tableName)
		Dim row As DataRow

		If IsNothing(ds) Then Return
		' Rows are only marked deleted here; UpdateDatabase sends the generated DELETE statements.
		For Each row In ds.Tables(0).Rows
			row.Delete()
		Next

		UpdateDatabase(ds, cmd)

	End Sub

	''' <summary>
	''' The command builder derives INSERT, UPDATE and DELETE from the adapter's SELECT, so
	''' queryString must be the same single-table query the DataSet was filled with, and updates and
	''' deletes need the table to have a primary key.
	''' </summary>
	Private Sub UpdateDatabase(ByVal ds As System.Data.DataSet, ByVal queryString As String)
		Dim oleDBcnn As OleDbConnection
		Dim sqlQuery As String = queryString
		Try
			oleDBcnn = New OleDbConnection(ConnectionString)
			'create the adapter, set the select command with a new OleDbCommand with the queryString and the connection.
			Dim oleDBdar As New System.Data.OleDb.OleDbDataAdapter
			oleDBdar.SelectCommand = New System.Data.OleDb.OleDbCommand(sqlQuery, oleDBcnn)

			'create the builder
			Dim bld As New System.Data.OleDb.OleDbCommandBuilder(oleDBdar)

			oleDBcnn.Open()
			'update the database through the adapter.
			oleDBdar.Update(ds)
		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try
	End Sub

	Private Sub AddColumnToTable(ByVal tableName As String, ByVal columnName As String, ByVal datatype As String)
		' The column name is bracketed so names with spaces work; the table name and type go in as
		' given.
		Dim strQuery As String = "ALTER TABLE " & tableName & " ADD [" + columnName + "] " + datatype
		Dim oleDBcnn As OleDbConnection

		Try
			oleDBcnn = New OleDbConnection(ConnectionString)
			oleDBcnn.Open()
			Dim oleDBcmd As OleDbCommand = New OleDbCommand(strQuery, oleDBcnn)
			oleDBcmd.ExecuteNonQuery()
		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try
	End Sub

	Private Sub AddNewTableWithPKField(ByVal tableName As String, ByVal PKFieldName As String)
		' Creates a table whose only column is a 38-character text primary key, with the
		' constraint named PK_ plus the field name.
		Dim strQuery As String = "CREATE TABLE " & tableName & " ([" & PKFieldName & "] TEXT(38) CONSTRAINT [PK_" & PKFieldName & "] PRIMARY KEY)"
		Dim oleDBcnn As OleDbConnection

		Try
			oleDBcnn = New OleDbConnection(ConnectionString)
			oleDBcnn.Open()
			Dim oleDBcmd As New System.Data.OleDb.OleDbCommand(strQuery, oleDBcnn)
			oleDBcmd.ExecuteNonQuery()
		Catch ex As Exception
			Throw ex
		Finally
			If Not IsNothing(oleDBcnn) AndAlso oleDBcnn.State <> 0 Then oleDBcnn.Close()
		End Try
	End Sub

	''' <summary>
	''' Column names come back upper-cased, read from a full SELECT of the table.
	''' </summary>
	Public Function ListFields(ByVal tableName As String) As List(Of String)
		Dim data As DataSet = GetData("SELECT * FROM " & tableName, tableName)
		Dim retVal As New List(Of String)
		For Each col As DataColumn In data.Tables(0).Columns
			retVal.Add(col.ColumnName.ToUpper)
		Next
		Return retVal
	End Function

End Class
