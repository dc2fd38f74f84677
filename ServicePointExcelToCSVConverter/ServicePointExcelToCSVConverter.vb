' Converts a multi-sheet Excel export of client records into four CSV files, Client, PovertyLevel,
' Case Mgr and Service, written next to the source workbook. getDataSetFromExcelFile loads every
' worksheet into one DataSet. CreateCSVFilesFromExcelFile removes clients without a usable date of
' birth or gender, then runs a fixed chain of steps that recode values, copy data from related
' sheets into new Client columns and build or enrich the other tables. writeFile then serialises
' each table. Codes come from state and county dictionaries cached in fields and from lookup
' workbooks in the application folder.
Imports System.Data.OleDb
Imports System.IO
Imports ExcelToCSVConverter
Imports System.Text

''' <summary>
''' Reads a multi-sheet workbook into one DataSet and rewrites it as CSV files. The only overridden
''' member is CreateCSVFilesFromExcelFile, and the other members support it. The state and county
''' dictionaries are cached in the two fields below, so they are built once per instance rather than
''' once per file.
''' </summary>
Public Class ServicePointExcelToCSVConverter
	Inherits ExcelToCSVConverter.ExcelToCSVConverter

	''' <summary>
	''' Backing store for stateMap. It stays Nothing until the property is first read, then holds
	''' the filled dictionary for the life of this instance.
	''' </summary>
	Private mStateMap As Dictionary(Of String, String)
	''' <summary>
	''' Backing store for countyMap, built lazily on first read in the same way as mStateMap.
	''' </summary>
	Private mCountyMap As Dictionary(Of String, String)


	''' <summary>
	''' Returns one DataTable per worksheet or named range reported by the provider. Only the
	''' extensions ".xls" and ".xlsx", in any case, are accepted; any other extension
	''' throws. Every failure is rethrown with only the message text kept.
	''' </summary>
	Public Function getDataSetFromExcelFile(fileToProcess As String) As DataSet

		' Declared outside the Try so the Finally block can close it whichever step fails,
		' including Open itself.
		Dim connection As New OleDbConnection
		Dim sSQL As String
		Dim dt As DataTable
		Dim ds As DataSet

		Try
			sSQL = ""

			' The extension is lowercased before comparing, so '.XLS' takes this branch too.
			' HDR=Yes makes the provider use the first sheet row as column names, and every later
			' lookup such as dr("Client Uid") depends on that. IMEX=1 asks the provider to read
			' mixed-content columns as text.
			If Path.GetExtension(fileToProcess).ToLower = ".xls" Then
				sSQL = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & fileToProcess & ";" & "Extended Properties=" & Chr(34) & "Excel 8.0;" & "HDR=Yes;" & "IMEX=1" & Chr(34)
			ElseIf Path.GetExtension(fileToProcess).ToLower = ".xlsx" Then
				' The .xlsx branch uses the ACE 12.0 provider and sets no HDR or IMEX option, so
				' header and type handling are left to that provider's defaults.
				sSQL = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & fileToProcess & ";" & "Extended Properties=Excel 12.0;"
			End If

			' sSQL is still empty only when neither extension matched. The message thrown here is
			' later wrapped again by the outer Catch.
			If sSQL = "" Then
				Throw New Exception("Unknown Excel file extension: " & Path.GetExtension(fileToProcess))
			End If

			connection.ConnectionString = sSQL
			connection.Open()

			dt = Nothing
			Try
				'	Get schema information from spreadsheet so data from ALL worksheets will be returned (not just the first one)
				dt = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
				' The Tables schema, restricted to type 'TABLE', lists worksheets and named
				' ranges. An empty list is treated as a failure, so the loop below never runs over
				' nothing.
				If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
					Throw New Exception("No schema data")
				End If
			Catch ex As Exception
				' Both this wrapper and the outer Catch add a prefix, so a schema failure surfaces
				' as 'ExcelDataFetcher.GetData: Error getting dataset: Error getting schema
				' information from Excel file:No schema data'.
				Throw New Exception("Error getting schema information from Excel file:" & ex.Message)
			End Try

			ds = New DataSet

			'	Now get the data from each worksheet
			For Each dr As DataRow In dt.Rows
				' Table_Name is the provider's name for the sheet or range, such as 'Client$' for
				' a worksheet. The square brackets in the query let names containing spaces be
				' selected.
				Dim sheet As String = dr("Table_Name").ToString
				sSQL = "select * from [" & sheet & "]"
				Dim command As OleDbCommand = New OleDbCommand(sSQL, connection)
				Dim adapter As OleDbDataAdapter = New OleDbDataAdapter(command)
				Dim sheetDS As New DataSet
				' Each sheet is filled into its own temporary DataSet, so the new table is always
				' at index 0, whatever name the adapter gives it.
				adapter.Fill(sheetDS)
				Dim dataSheet As DataTable = sheetDS.Tables(0)
				' Removing every '$' turns 'Client$' into 'Client', the exact name that
				' ds.Tables("Client") uses elsewhere. If the provider wraps a name in apostrophes,
				' they are kept here. Other methods find such tables by a Contains test, and
				' writeFile strips apostrophes from the file name.
				dataSheet.TableName = sheet.Replace("$", "")
				' A DataTable can belong to only one DataSet, so it must be detached from sheetDS
				' before ds.Tables.Add will accept it.
				sheetDS.Tables.Remove(dataSheet)

				'	If a table with this name already exists, then add a 1
				If ds.Tables.Contains(dataSheet.TableName) Then
					dataSheet.TableName = dataSheet.TableName & "1"
				End If

				ds.Tables.Add(dataSheet)
			Next

			'	Good to go
			Return ds

		Catch ex As Exception
			Throw New Exception("ExcelDataFetcher.GetData: Error getting dataset: " & ex.Message)
		Finally
			' Runs on success and on failure alike. The state test skips Close for a connection
			' that never opened, for example when the extension check or Open failed.
			If Not IsNothing(connection) AndAlso Not connection.State = ConnectionState.Closed Then
				connection.Close()
			End If
		End Try

	End Function

	''' <summary>
	''' Order matters here. Incomplete clients are removed before any step runs, so the later client
	''' lookups in the income, Case Mgr and Service steps no longer find them. Gender is recoded
	''' before those steps copy Gender(894), so they receive the numeric code. Every added column
	''' exists before writeFile serialises the tables. Returns the four written paths in the order
	''' Client, PovertyLevel, Case Mgr, Service.
	''' </summary>
	Public Overrides Function CreateCSVFilesFromExcelFile(fileToProcess As String) As List(Of String)
		Try
			'	Load all the Excel data into a dataset
			Dim dsExcelData As DataSet
			' Each worksheet becomes a DataTable. The steps below address tables either by exact
			' name (Client, Enrollment, EntryExit, Address, Diagnosis, Household, Income,
			' Insurance) or by a name fragment (Risk, Case, Service, Cert).
			dsExcelData = getDataSetFromExcelFile(fileToProcess)

			'	Get a list of incomplete Client records
			Dim lstIncompleteClients As List(Of DataRow) = New List(Of DataRow)
			' Scanning stops at the first row whose Client UID is blank, so rows below it are
			' never checked and stay in the table. DataRow column lookup falls back to a
			' case-insensitive match, so 'Client UID' here and 'Client Uid' elsewhere refer to the
			' same column.
			For Each drClient As DataRow In dsExcelData.Tables("Client").Rows
				'	Read until we hit a blank row
				If nzStr(drClient("Client UID"), "") = "" Then Exit For

				'	Get a list of client rows which don't have all the required fields populated
				Try
					' If the check itself throws, for example because a column is absent, the row
					' is neither judged nor removed, and it stays in the output.
					If Not requiredFieldsCompleted(drClient) Then lstIncompleteClients.Add(drClient)
				Catch ex As Exception
					'	Unable to test this Client record
				End Try
			Next
			' Rows are removed only after the scan, because removing rows from the Rows collection
			' while a For Each runs over it would throw.
			For Each drIncompleteClient In lstIncompleteClients
				dsExcelData.Tables("Client").Rows.Remove(drIncompleteClient)
			Next

			'	Go through the Excel file and make any column value code conversions, new table definitions, etc.
			Try
				' Each step is wrapped so that its failure message names the step. The outer Catch
				' then adds its own prefix, giving for example 'An error occurred converting files
				' to CSV: An error occurred in setGenderCodes: ...'.
				setGenderCodes(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in setGenderCodes: " & ex.Message)
			End Try

			Try
				formatRaces(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in formatRaces: " & ex.Message)
			End Try

			Try
				' The enrollment, address, diagnosis, risk and insurance steps each add columns to
				' the Client table. They must run after the incomplete-client removal and before
				' writeFile("Client").
				addEnrollmentDateToClients(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in addEnrollmentDateToClients: " & ex.Message)
			End Try

			Try
				addAddressInfoToClients(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in addAddressInfoToClients: " & ex.Message)
			End Try

			Try
				addHIVDiagnosisToClients(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in addHIVDiagnosisToClients: " & ex.Message)
			End Try

			Try
				addRiskExposureToClients(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in addRiskExposureToClients: " & ex.Message)
			End Try

			Try
				addInsuranceToClients(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in addInsuranceToClients: " & ex.Message)
			End Try

			Try
				' Reads the EntryExit sheet and the enrollment map workbook. A missing workbook or
				' sheet ends the whole conversion with this step's prefix.
				setClientEnrollmentAndVitalStatus(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in setClientEnrollmentAndVitalStatus: " & ex.Message)
			End Try

			Try
				' Creates the PovertyLevel table that writeFile("PovertyLevel") looks for. Without
				' this step that call finds no table.
				setupIncomeTable(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in setupIncomeTable: " & ex.Message)
			End Try

			Try
				' The Case Mgr and Service steps run last, so the client names, date of birth and
				' recoded gender they copy are already final.
				setupCaseMgrTable(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in setupCaseMgrTable: " & ex.Message)
			End Try

			Try
				setupServiceTable(dsExcelData)
			Catch ex As Exception
				Throw New Exception("An error occurred in setupServiceTable: " & ex.Message)
			End Try


			Dim lstReturn As List(Of String)
			lstReturn = New List(Of String)
			' writeFile picks the first table whose name contains the given text, so 'Case Mgr'
			' and 'Service' still match decorated sheet names. Each call writes its file
			' immediately, so if a later table fails, the earlier CSV files remain on disk.
			lstReturn.Add(writeFile("Client", dsExcelData, fileToProcess))
			lstReturn.Add(writeFile("PovertyLevel", dsExcelData, fileToProcess))
			lstReturn.Add(writeFile("Case Mgr", dsExcelData, fileToProcess))
			lstReturn.Add(writeFile("Service", dsExcelData, fileToProcess))

			Return lstReturn
		Catch ex As Exception
			Throw New Exception("An error occurred converting files to CSV: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Decides whether a Client row is kept. The row needs a non-null date of birth that nzDate
	''' turns into a real date, and a non-null gender. Returns False at the first missing item and
	''' True only when all three tests pass.
	''' </summary>
	Private Function requiredFieldsCompleted(dr As DataRow)

		'	DOB and gender are required to import to CAREWare
		'		(actually, many more fields, but these are all that are populated in this dataset.)

		'	Return false if missing

		If dr("Date of Birth(893)") Is DBNull.Value Then Return False

		'	If we can't interpret the date of birth, then the record is incomplete
		Dim dtDOB As Date = Date.MinValue
		' nzDate parses strings with DateTime.Parse and casts other values. An unparseable value
		' throws and is caught here, which leaves dtDOB at Date.MinValue so the row counts as
		' incomplete. A cell holding an empty string also yields Date.MinValue.
		Try
			dtDOB = nzDate(dr("Date of Birth(893)"))
		Catch ex As Exception
			'	do nothing because dtDOB will already = Date.MinValue
		End Try

		' Date.MinValue stands for 'no usable date' here. The gender test that follows rejects
		' only DBNull, so a gender cell holding an empty string still passes.
		If dtDOB = Date.MinValue Then Return False
		'	Client Date of Birth is blank

		If dr("Gender(894)") Is DBNull.Value Then Return False
		'	Client Gender is blank

		Return True
	End Function

	''' <summary>
	''' Serialises one table to '&lt;input folder&gt;\&lt;table name&gt;.csv' and returns the path
	''' written. Fields are joined with commas, and a header or value is wrapped in double quotes
	''' only when it contains a comma. Values are written with ToString, so dates and numbers follow
	''' the current culture's formatting.
	''' </summary>
	Private Function writeFile(tableName As String, ds As DataSet, fileToProcess As String) As String

		Dim dt As DataTable
		Dim fieldList As StringBuilder
		fieldList = New StringBuilder

		'	Get the table
		For Each dt2 As DataTable In ds.Tables
			' The match is a case-sensitive substring test, and the first table in DataSet order
			' wins. For example, a table named 'Case Mgr Notes' placed before 'Case Mgr' would be
			' chosen instead.
			If dt2.TableName.Contains(tableName) Then
				dt = dt2
				Exit For
			End If
		Next

		'	Write the header line
		For Each dc As DataColumn In dt.Columns
			If dc.ColumnName.Contains(",") Then
				fieldList.Append(Chr(34) & dc.ColumnName & Chr(34) & ",")
			Else
				fieldList.Append(dc.ColumnName & ",")
			End If
		Next
		' Turns only the final trailing comma into CRLF. Replace is limited to the single
		' character at Length - 1, so commas inside earlier fields are untouched.
		fieldList.Replace(",", vbCrLf, fieldList.Length - 1, 1)

		'	Write each line of data
		For Each dr As DataRow In dt.Rows
			Dim s As String = ""

			'	Exit if the entire row is blank
			Dim allItemsBlank As Boolean
			allItemsBlank = True
			' ToString of a DBNull cell is empty, so a row made only of nulls and empty strings
			' counts as blank.
			For Each item As Object In dr.ItemArray
				If item.ToString <> "" Then allItemsBlank = False

			Next
			' Writing ends at the first entirely blank row, and no row after it is written, even a
			' non-blank one.
			If allItemsBlank = True Then Exit For


			For Each item As Object In dr.ItemArray
				If item.ToString.Contains(",") Then
					fieldList.Append(Chr(34) & item.ToString & Chr(34) & ",")
				Else
					fieldList.Append(item.ToString & ",")
				End If
			Next
			fieldList.Replace(",", vbCrLf, fieldList.Length - 1, 1)
		Next

		'	Get the final filename for the table
		Dim fileNameBase As String
		Dim i As Integer
		Dim filename As String

		' Apostrophes are removed from the table name, so a name the provider wrapped in
		' apostrophes still yields a plain file name such as 'Case Mgr.csv'.
		fileNameBase = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(fileToProcess), dt.TableName.Replace("'", ""))
		filename = fileNameBase
		i = 1
		' Existing files are never overwritten. If 'Client.csv' exists the name becomes
		' 'Client(1).csv', then 'Client(2).csv', and so on, always counting from the unsuffixed
		' base kept in filename.
		Do Until File.Exists(fileNameBase & ".csv") = False
			fileNameBase = filename & "(" & i & ")"
			i = i + 1
		Loop

		' File.WriteAllText without an encoding argument writes UTF-8 without a byte order mark.
		File.WriteAllText(fileNameBase & ".csv", fieldList.ToString)
		Return fileNameBase & ".csv"
	End Function

	''' <summary>
	''' Replaces the Gender(894) text with a numeric code string in place. The text is trimmed and
	''' uppercased first, so ' female ' becomes '2'. Any value not listed, including a blank,
	''' becomes '9'. Because the column is overwritten, a second run would turn every code, such as
	''' '1', into '9'.
	''' </summary>
	Private Sub setGenderCodes(excelDS As DataSet)
		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows
			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			'	Set gender codes
			'		*	Male = 1
			'		*	Female = 2
			'		*	Transgender male-to-female = 4
			'		*	Transgender female-to-male = 5
			'		*	Refused = 6
			'		*	Other = 9

			Dim gender As String
			gender = nzStr(drExcelClient("Gender(894)"), "").Trim.ToUpper

			Select Case gender
				Case "MALE"
					drExcelClient("Gender(894)") = "1"
				Case "FEMALE"
					drExcelClient("Gender(894)") = "2"
				Case "REFUSED"
					drExcelClient("Gender(894)") = "6"
				Case "TRANSGENDERED MALE TO FEMALE"
					drExcelClient("Gender(894)") = "4"
				Case "TRANSGENDERED FEMALE TO MALE"
					drExcelClient("Gender(894)") = "5"
				Case Else
					drExcelClient("Gender(894)") = "9"
			End Select
		Next
	End Sub

	''' <summary>
	''' Replaces the two race text columns with seven '0'/'1' flag columns. Race(895) and
	''' Race-Additional(1213) are each looked up in the race map workbook, and the mapped name picks
	''' the flag to set. A client therefore carries at most two flags, or one if both values map to
	''' the same race. Rows after the first blank Client Uid keep DBNull flags. The original columns
	''' are dropped at the end, so they never reach the CSV.
	''' </summary>
	Private Sub formatRaces(excelDS As DataSet)
		Dim dtClient As DataTable = excelDS.Tables("Client")

		'---------------------------------------------------------
		'Create new race fields
		'---------------------------------------------------------
		'RaceWhite	10144 -1 1 0 FALSE
		'RaceBlack	10145 -1 1 0 FALSE
		'RaceAsian	10146 -1 1 0 FALSE
		'RaceAmericanIndian	10147 -1 1 0 FALSE
		'RacePacific	10148 -1 1 0 FALSE
		'RaceOther	10149 -1 1 0 FALSE
		'RaceUnknown	10150 -1 1 0 FALSE


		dtClient.Columns.Add(New DataColumn("RaceWhite", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RaceBlack", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RaceAsian", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RaceAmericanIndian", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RacePacific", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RaceOther", GetType(System.String)))
		dtClient.Columns.Add(New DataColumn("RaceUnknown", GetType(System.String)))

		Dim dctRaceMap As Dictionary(Of String, String)
		' The map's keys are trimmed, uppercased source race names and its values are uppercased
		' target names. That is why the Select Case labels below are uppercased.
		dctRaceMap = loadRaceMap()

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For


			drExcelClient("RaceWhite") = "0"
			drExcelClient("RaceBlack") = "0"
			drExcelClient("RaceAsian") = "0"
			drExcelClient("RaceAmericanIndian") = "0"
			drExcelClient("RacePacific") = "0"
			drExcelClient("RaceOther") = "0"
			drExcelClient("RaceUnknown") = "0"

			Dim race1 As String
			Dim race2 As String
			race1 = ""
			race2 = ""
			' The cell is uppercased but not trimmed before the lookup, whereas the map keys were
			' trimmed when loaded. A value with no map entry leaves race1 empty and sets no flag.
			If dctRaceMap.ContainsKey(nzStr(drExcelClient("Race(895)"), "").ToUpper) Then race1 = dctRaceMap(nzStr(drExcelClient("Race(895)"), "").ToUpper)
			If dctRaceMap.ContainsKey(nzStr(drExcelClient("Race-Additional(1213)"), "").ToUpper) Then race2 = dctRaceMap(nzStr(drExcelClient("Race-Additional(1213)"), "").ToUpper)

			Select Case race1
				Case "White".ToUpper()
					drExcelClient("RaceWhite") = "1"
				Case "Black or African American".ToUpper()
					drExcelClient("RaceBlack") = "1"
				Case "Other".ToUpper()
					drExcelClient("RaceOther") = "1"
				Case "Asian".ToUpper()
					drExcelClient("RaceAsian") = "1"
				Case "American Indian or Alaska Native".ToUpper()
					drExcelClient("RaceAmericanIndian") = "1"
				Case "Native Hawaiian or Other Pacific Islander".ToUpper()
					drExcelClient("RacePacific") = "1"
				Case "Unknown".ToUpper()
					drExcelClient("RaceUnknown") = "1"
			End Select

			' Uses the same labels as race1 and runs after it, so flags only accumulate. For
			' example, a primary race mapping to 'WHITE' and an additional race mapping to 'ASIAN'
			' give RaceWhite=1 and RaceAsian=1.
			Select Case race2
				Case "White".ToUpper()
					drExcelClient("RaceWhite") = "1"
				Case "Black or African American".ToUpper()
					drExcelClient("RaceBlack") = "1"
				Case "Other".ToUpper()
					drExcelClient("RaceOther") = "1"
				Case "Asian".ToUpper()
					drExcelClient("RaceAsian") = "1"
				Case "American Indian or Alaska Native".ToUpper()
					drExcelClient("RaceAmericanIndian") = "1"
				Case "Native Hawaiian or Other Pacific Islander".ToUpper()
					drExcelClient("RacePacific") = "1"
				Case "Unknown".ToUpper()
					drExcelClient("RaceUnknown") = "1"
			End Select
		Next

		excelDS.Tables("Client").Columns.Remove("Race(895)")
		excelDS.Tables("Client").Columns.Remove("Race-Additional(1213)")
	End Sub

	''' <summary>
	''' Fills EnrollDate from the first Enrollment row, in sheet order, whose Client Uid matches the
	''' client. A client with no such row keeps DBNull.
	''' </summary>
	Private Sub addEnrollmentDateToClients(excelDS As DataSet)
		'	Add the column to receive the Enrollment Date
		excelDS.Tables("Client").Columns.Add(New DataColumn("EnrollDate", GetType(System.DateTime)))

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			Dim drsEnrollment() As DataRow
			' DataTable.Select with a quoted literal returns the rows whose Client Uid text equals
			' this client's. Every step that joins a sheet to the Client table uses this same
			' pattern.
			drsEnrollment = excelDS.Tables("Enrollment").Select("[Client Uid] = '" & drExcelClient("Client Uid").ToString & "'")

			Dim dtStartDate As Date
			dtStartDate = Date.MinValue
			If drsEnrollment.Length > 0 Then
				' CDate converts the cell directly, so a DBNull or non-date value in that first
				' match throws and ends the conversion through this step's wrapper.
				dtStartDate = CDate(drsEnrollment(0)("Service Provide Start Date (MIN)"))
			End If
			If dtStartDate <> Date.MinValue Then
				drExcelClient("EnrollDate") = dtStartDate
			End If
		Next
	End Sub

	''' <summary>
	''' Sets EnrollStatus, ExitDate, VitalStatus and DateOfDeath from the client's EntryExit rows.
	''' VitalStatus starts at '1'. A client with no recorded exit, or whose latest entry is after
	''' the exit, gets EnrollStatus '1' and no ExitDate. Otherwise the exit date is written and the
	''' reason for leaving picks the codes, with 'DEATH' and a blank reason overriding the map.
	''' </summary>
	Private Sub setClientEnrollmentAndVitalStatus(excelDS As DataSet)

		excelDS.Tables("Client").Columns.Add(New DataColumn("EnrollStatus", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("ExitDate", GetType(System.DateTime)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("VitalStatus", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("DateOfDeath", GetType(System.DateTime)))

		Dim dctEnrollmentMap As Dictionary(Of String, String)
		dctEnrollmentMap = loadEnrollmentMap()

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			'	Get rows from EntryExit for this Client
			Dim drsEntryExit() As DataRow
			drsEntryExit = excelDS.Tables("EntryExit").Select("[Client Uid] = '" & drExcelClient("Client Uid").ToString & "'")

			'	Get latest Entry Date
			Dim dtLatestEntry As DateTime = Date.MinValue

			'	Get latest Exit Date
			Dim dtLastExitDate As DateTime
			Dim sReasonForLeaving As String
			dtLastExitDate = Date.MinValue
			sReasonForLeaving = ""


			' Entry dates keep a running maximum. An exit date is kept, together with its reason,
			' when it is later than the latest entry found so far in row order, and a later row
			' passing that test replaces it. Example: rows (entry day 10, exit day 40) then (entry
			' day 50, no exit) give latest entry 50 and exit 40, so the client counts as enrolled.
			For Each drEntryExit As DataRow In drsEntryExit
				If Not drEntryExit("Entry Exit Entry Date") Is DBNull.Value Then
					If CDate(drEntryExit("Entry Exit Entry Date")) > dtLatestEntry Then
						dtLatestEntry = CDate(drEntryExit("Entry Exit Entry Date"))
					End If
				End If

				If Not drEntryExit("Entry Exit Exit Date") Is DBNull.Value Then
					If CDate(drEntryExit("Entry Exit Exit Date")) > dtLatestEntry Then
						dtLastExitDate = CDate(drEntryExit("Entry Exit Exit Date"))
						sReasonForLeaving = nzStr(drEntryExit("Entry Exit Reason Leaving"), "")
					End If
				End If
			Next

			drExcelClient("VitalStatus") = "1"
			' The OrElse covers a client with no EntryExit rows or no exit dates: dtLastExitDate
			' stays Date.MinValue and the client is treated as enrolled. An exit on the same day
			' as the latest entry is never recorded by the loop above, because that test requires
			' a strictly later date.
			If dtLatestEntry > dtLastExitDate OrElse dtLastExitDate = Date.MinValue Then
				drExcelClient("EnrollStatus") = "1"
			Else
				drExcelClient("ExitDate") = dtLastExitDate
				' The lookup trims and uppercases the reason, and an unlisted reason gives '9'.
				' The checks below run after the map lookup and can overwrite its result.
				If dctEnrollmentMap.ContainsKey(sReasonForLeaving.Trim.ToUpper) = True Then
					drExcelClient("EnrollStatus") = dctEnrollmentMap(sReasonForLeaving.Trim.ToUpper)
				Else
					drExcelClient("EnrollStatus") = "9"
				End If

				If sReasonForLeaving.Trim.ToUpper() = "UNKNOWN/DISAPPEARED" Then
					drExcelClient("VitalStatus") = "4"
				End If

				If sReasonForLeaving = "" Then
					'	No reason for leaving - use 9 (Unknown reason for leaving) for the enrollment status
					drExcelClient("EnrollStatus") = "9"
				End If

				' A death overrides both the mapped status and the vital status set for
				' 'UNKNOWN/DISAPPEARED', and the exit date is reused as the date of death.
				If sReasonForLeaving.Trim.ToUpper = "DEATH" Then
					drExcelClient("VitalStatus") = "3"
					drExcelClient("EnrollStatus") = "3"
					drExcelClient("DateOfDeath") = dtLastExitDate
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Copies address, phone and housing fields from the client's first Address row into ten new
	''' Client columns, and converts state and county names to numeric codes. A client without an
	''' Address row gets empty strings in every text column and no HousingStatusDate.
	''' </summary>
	Private Sub addAddressInfoToClients(excelDS As DataSet)
		excelDS.Tables("Client").Columns.Add(New DataColumn("Address", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("City", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("County", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("State", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Zip", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Phone", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("AdditionalPhone", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("HousingStatus", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("HousingStatusDate", GetType(System.DateTime)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("HousingScreening", GetType(System.String)))

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			'	Get rows from Address for this Client
			Dim drsAddress() As DataRow
			drsAddress = excelDS.Tables("Address").Select("[Client Uid] = '" & nzStr(drExcelClient("Client Uid"), "") & "'")

			Dim ClientAddress As String = ""
			Dim City As String = ""
			Dim County As String = ""
			Dim State As String = ""
			Dim Zip As String = ""
			Dim Phone As String = ""
			Dim Phone2 As String = ""
			Dim HousingStatus As String = ""
			Dim StatusDate As Date = Date.MinValue
			Dim ScreeningCode As String = ""

			If drsAddress.Length > 0 Then
				ClientAddress = nzStr(drsAddress(0)("Address(1108)"), "")
				City = nzStr(drsAddress(0)("City(3461)"), "")
				' stateMap accepts a two-letter abbreviation or a full uppercase name, and the
				' cell is uppercased but not trimmed. One-digit codes are padded to two digits, so
				' 'Alabama' gives '1' and then '01'. This keeps State in the same two-digit form
				' as the prefixes of countyMap keys.
				If stateMap.ContainsKey(nzStr(drsAddress(0)("State(3462)"), "").ToUpper) Then
					Dim stateCode As String
					stateCode = stateMap(nzStr(drsAddress(0)("State(3462)"), "").ToUpper)
					If stateCode.Length = 1 Then stateCode = "0" & stateCode
					State = stateCode
				End If
				' The county key joins the padded state code and the uppercased county, for
				' example '41^MULTNOMAH'. If the state was not found, State is empty and the key
				' starts with '^'. No map entry starts that way, so County stays empty.
				If countyMap.ContainsKey(State & "^" & nzStr(drsAddress(0)("County(3464)"), "").ToUpper) Then
					Dim countyCode As String
					countyCode = countyMap(State & "^" & nzStr(drsAddress(0)("County(3464)"), "").ToUpper)
					' Pads the county code to three digits: '1' becomes '001', '51' becomes '051',
					' and '101' is unchanged.
					If countyCode.Length = 1 Then countyCode = "00" & countyCode
					If countyCode.Length = 2 Then countyCode = "0" & countyCode
					County = countyCode
				End If
				Zip = nzStr(drsAddress(0)("Zip Code(3463)"), "")
				Phone = nzStr(drsAddress(0)("Phone Number(1682)"), "")
				Phone2 = nzStr(drsAddress(0)("Phone Number (Additional )(1822)"), "")
				HousingStatus = nzStr(drsAddress(0)("Housing Status(3478)"), "")
				' The housing status date is the client's latest certification date, not a value
				' from the Address sheet. Date.MinValue means none was found, and in that case the
				' column is left DBNull by the check at the end of the loop.
				StatusDate = findLatestCertDate(nzStr(drExcelClient("Client Uid"), ""), excelDS)
				' A fixed identifier string, written only for clients that have an Address row;
				' other clients get an empty string.
				ScreeningCode = "3AF46192-E55B-435E-9FF6-65BF3380C3A5"
			End If

			drExcelClient("Address") = ClientAddress
			drExcelClient("City") = City
			drExcelClient("County") = County
			drExcelClient("State") = State
			drExcelClient("Zip") = Zip
			drExcelClient("Phone") = Phone
			drExcelClient("AdditionalPhone") = Phone2
			drExcelClient("HousingStatus") = HousingStatus
			drExcelClient("HousingScreening") = ScreeningCode
			If StatusDate <> Date.MinValue Then drExcelClient("HousingStatusDate") = StatusDate
		Next

	End Sub

	''' <summary>
	''' Derives one HIVStatus code per client from the first matching Diagnosis row, or '9' when
	''' there is no row. The tests run in order, so an AIDS Diagnosis of 'YES' wins over the HIV +
	''' Diagnosis field.
	''' </summary>
	Private Sub addHIVDiagnosisToClients(excelDS As DataSet)
		excelDS.Tables("Client").Columns.Add(New DataColumn("HIVStatus", GetType(System.String)))

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			Dim drsDiagnoses() As DataRow
			drsDiagnoses = excelDS.Tables("Diagnosis").Select("[Client Uid] = '" & drExcelClient("Client Uid").ToString & "'")

			Dim newField As String = "9"
			If drsDiagnoses.Length > 0 Then
				'HIVStatus	10186 -1 1 0 FALSE	1 = Positive, AIDS diagnosis unknown or not yet reported, 
				'										2 = Positive, AIDS diagnosis made by physician, 
				'										3 = Positive, AIDS diagnosis confirmed in writing to have been made by physician, 
				'										4 = HIV-affected small child of one or both parents, caregivers, or legal guardians who are themselves HIV-infected 
				'										9 = Unknown
				If nzStr(drsDiagnoses(0)("AIDS Diagnosis(3453)"), "").ToUpper = "YES" Then
					'3 = Positive, AIDS diagnosis confirmed in writing to have been made by physician, 
					newField = "3"
				ElseIf nzStr(drsDiagnoses(0)("HIV + Diagnosis(3449)"), "").ToUpper = "YES" Then
					' Only an explicit 'NO' in AIDS Diagnosis gives '1'. A blank or any other
					' value, together with HIV + Diagnosis 'YES', gives '2'. Values are uppercased
					' but not trimmed.
					If nzStr(drsDiagnoses(0)("AIDS Diagnosis(3453)"), "").ToUpper = "NO" Then
						'1 = Positive, AIDS diagnosis unknown or not yet reported, 
						newField = "1"
					Else
						'2 = Positive, AIDS diagnosis made by physician, 
						newField = "2"
					End If
				ElseIf nzStr(drsDiagnoses(0)("HIV Affected(3448)"), "").ToUpper = "YES" Then
					'4 = HIV-affected small child of one or both parents, caregivers, or legal guardians who are themselves HIV-infected 
					newField = "4"
				End If
			End If

			drExcelClient("HIVStatus") = newField
		Next
	End Sub

	''' <summary>
	''' Adds eight risk columns and, for each client, sets them to '0' (RiskOtherText to empty)
	''' before scanning. Every matching row of the risk sheet can set further flags, so several
	''' risks may be '1' at once. A risk text that matches no case leaves the defaults in place.
	''' </summary>
	Private Sub addRiskExposureToClients(excelDS As DataSet)
		'	ExposureCategory	10129 -1 1 0 FALSE	0 = Undetermined, 
		'												1 = Men having sex with men, 
		'												2 = Injection drug use, 
		'												3 = Men having sex with men and injection drug use, 
		'												4 = Heterosexual contact, 
		'												5 = Hemophiliac contact, 
		'												6 = Blood transfusion recipient, 
		'												7 = Perinatal

		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskHetero", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskMSM", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskIDU", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskUndetermined", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskTransfusion", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskPerinatal", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskOther", GetType(System.String)))
		excelDS.Tables("Client").Columns.Add(New DataColumn("RiskOtherText", GetType(System.String)))

		For Each drExcelClient As DataRow In excelDS.Tables("Client").Rows

			'	Read until we hit a blank row
			If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

			'	Set default values
			drExcelClient("RiskHetero") = "0"
			drExcelClient("RiskMSM") = "0"
			drExcelClient("RiskUndetermined") = "0"
			drExcelClient("RiskIDU") = "0"
			drExcelClient("RiskMSM") = "0"
			drExcelClient("RiskIDU") = "0"
			drExcelClient("RiskPerinatal") = "0"
			drExcelClient("RiskTransfusion") = "0"
			drExcelClient("RiskOther") = "0"
			drExcelClient("RiskOtherText") = ""

			'	Find the Risk worksheet
			Dim dtRisk As DataTable
			For Each dt As DataTable In excelDS.Tables
				' The risk sheet is found by an uppercase substring test on table names, so any
				' table whose name contains 'risk' in any letter case qualifies, and the first one
				' wins. The search is repeated for every client.
				If dt.TableName.ToUpper.Contains("RISK") Then
					dtRisk = dt
					Exit For
				End If
			Next

			'	Find rows in Risk worksheet that match the current Client record
			Dim drExcelRisks() As DataRow
			drExcelRisks = dtRisk.Select("[Client Uid] = '" & drExcelClient("Client Uid").ToString & "'")

			'	Skip if no corresponding client records
			If IsNothing(drExcelRisks) Then Continue For

			' Each row's Risk Exposure(3510) value is uppercased, but not trimmed, before
			' matching. 'MEN HAVING SEX W/MEN AND IDU' sets both RiskMSM and RiskIDU.
			For Each drExcelRisk As DataRow In drExcelRisks
				Select Case nzStr(drExcelRisk("Risk Exposure(3510)"), "").ToUpper
					Case "HETEROSEXUAL CONTACT"
						'	Risk4    10132 -1 1 0 FALSE
						drExcelClient("RiskHetero") = "1"
					Case "MEN HAVING SEX W/MEN"
						'	Risk1    10133 -1 1 0 FALSE
						drExcelClient("RiskMSM") = "1"
					Case "UNDETERMINED"
						'	Risk0    10130 -1 1 0 FALSE
						drExcelClient("RiskUndetermined") = "1"
					Case "INJECTION DRUG USE"
						'	Risk2    10134 -1 1 0 FALSE
						drExcelClient("RiskIDU") = "1"
					Case "MEN HAVING SEX W/MEN AND IDU"
						'	Risk1    10133 -1 1 0 FALSE
						'	Risk2    10134 -1 1 0 FALSE
						drExcelClient("RiskMSM") = "1"
						drExcelClient("RiskIDU") = "1"
					Case "PERINATAL"
						'	Risk7	10137	-1	1	0	FALSE	
						drExcelClient("RiskPerinatal") = "1"
					Case "HEMOPHILIAC/BLOOD TRANSFUSION"
						'	Risk5	10135	-1	1	0	FALSE	
						drExcelClient("RiskTransfusion") = "1"

						'	Note: The meaning of Risk 5 and 6 are opposite between ServicePoint and CAREWare
						'	In ServicePoint:	A client doesn't have hemophilia, but their cause of HIV may have been due to contaminated 
						'							blood products or a blood transfusion.
						'	In CAREWare:		An HIV+ client has hemophilia, and became HIV infected through administration of clotting 
						'							factor in blood products.
						'	For all intents and purposes, this is a blood transfusion.

					Case "OCCUPATIONAL EXPOSURE"
						' Occupational exposure has no flag of its own, so it sets RiskOther and
						' supplies fixed text for RiskOtherText.
						drExcelClient("RiskOther") = "1"
						drExcelClient("RiskOtherText") = "Occupational Exposure"
				End Select
			Next
		Next
	End Sub

	''' <summary>
	''' Builds the PovertyLevel table, with one row per client in each household carrying the
	''' household's size and annual income. The table is added to the DataSet before it is filled,
	''' so writeFile can find it by name. Clients are joined through the Household_Uid column of the
	''' Client table, so clients removed as incomplete do not appear.
	''' </summary>
	Private Sub setupIncomeTable(excelDS As DataSet)

		Dim dtExcelHousehold As DataTable
		dtExcelHousehold = excelDS.Tables("Household")

		'	Build new table
		Dim dtPovertyLevel As DataTable
		dtPovertyLevel = New DataTable("PovertyLevel")
		excelDS.Tables.Add(dtPovertyLevel)

		dtPovertyLevel.Columns.Add(New DataColumn("Client Uid"))
		dtPovertyLevel.Columns.Add(New DataColumn("Client First Name"))
		dtPovertyLevel.Columns.Add(New DataColumn("Client Last Name"))
		dtPovertyLevel.Columns.Add(New DataColumn("Date of Birth", GetType(Date)))
		dtPovertyLevel.Columns.Add(New DataColumn("Gender"))
		dtPovertyLevel.Columns.Add(New DataColumn("Household Size", GetType(Integer)))
		dtPovertyLevel.Columns.Add(New DataColumn("Annual Income", GetType(Double)))
		dtPovertyLevel.Columns.Add(New DataColumn("PovertyLevelDate", GetType(Date)))

		' Household rows are read until the first blank Household_Uid. Each household is processed
		' independently of the others.
		For Each dr As DataRow In dtExcelHousehold.Rows
			Dim hhUID As String
			hhUID = nzStr(dr("Household_Uid"), "")

			'	Blank "stop searching" row
			If hhUID = "" Then Exit For

			Dim drsClients() As DataRow
			drsClients = excelDS.Tables("Client").Select("[Household_Uid] = '" & nzStr(dr("Household_Uid"), "") & "'")

			Dim drsIncome() As DataRow
			drsIncome = excelDS.Tables("Income").Select("[Household_Uid] = '" & nzStr(dr("Household_Uid"), "") & "'")

			Dim dblIncome As Double
			Dim dtCertDate As Date

			dblIncome = 0.0
			dtCertDate = Date.MinValue

			' Sums the 30-day income of the household's income rows until one has a blank Client
			' Uid. The certification date is replaced on every row, so the value kept comes from
			' the last income row processed. With no income rows the total is 0 and no date is
			' set.
			For Each drExcelIncome In drsIncome
				If nzStr(drExcelIncome("Client Uid"), "") = "" Then Exit For

				' nzDbl maps a blank cell to 0.0 here. Non-numeric text would make the conversion
				' throw.
				dblIncome = dblIncome + nzDbl(drExcelIncome("Last 30 Day Income(142)"), 0.0)
				dtCertDate = findLatestCertDate(nzStr(drExcelIncome("Client Uid"), ""), excelDS)
			Next

			'	Convert the 30-day income to annual income
			dblIncome = dblIncome * 12

			Dim drsHouseholds() As DataRow
			drsHouseholds = excelDS.Tables("Household").Select("[Household_Uid] = '" & nzStr(dr("Household_Uid"), "") & "'")
			Dim hhSize As Integer
			' Worked example: income rows of 800 and 400 give 1200 over 30 days, stored as 14400
			' per year. A blank Number_in_Household counts as a household of 1. A fractional text
			' value is rounded by CType, so '2.5' gives 2.
			hhSize = nzInt(dr("Number_in_Household"), 1)

			' Each client row becomes one PovertyLevel row, so every household member carries the
			' same total income and size. Gender is copied after setGenderCodes has run, so it is
			' the numeric code.
			For Each drExcelClient In drsClients
				If nzStr(drExcelClient("Client Uid"), "") = "" Then Exit For

				'	Add client, income and date
				Dim newRow As DataRow = dtPovertyLevel.NewRow

				newRow("Client Uid") = nzStr(drExcelClient("Client Uid"), "")
				newRow("Client First Name") = nzStr(drExcelClient("Client First Name"), "")
				newRow("Client Last Name") = nzStr(drExcelClient("Client Last Name"), "")
				newRow("Date of Birth") = nzDate(drExcelClient("Date of Birth(893)"))
				newRow("Gender") = nzStr(drExcelClient("Gender(894)"), "")
				newRow("Household Size") = hhSize
				newRow("Annual Income") = dblIncome
				' PovertyLevelDate stays DBNull when no certification date was found, and it then
				' prints as an empty field.
				If dtCertDate <> Date.MinValue Then newRow("PovertyLevelDate") = dtCertDate
				dtPovertyLevel.Rows.Add(newRow)
			Next
		Next

	End Sub

	''' <summary>
	''' Works on the first table whose name contains 'Case' (case-sensitive). It adds client name,
	''' date of birth, gender, a fixed subform key, staff type and telephone, and deletes case rows
	''' whose Client Uid has no Client row. Rows below the first blank Client Uid are neither filled
	''' nor deleted.
	''' </summary>
	Private Sub setupCaseMgrTable(excelDS As DataSet)
		Dim dtExcelCase As DataTable = Nothing
		For Each dt As DataTable In excelDS.Tables
			If dt.TableName.Contains("Case") Then
				dtExcelCase = dt
				Exit For
			End If
		Next

		dtExcelCase.Columns.Add(New DataColumn("Client First Name", GetType(String)))
		dtExcelCase.Columns.Add(New DataColumn("Client Last Name", GetType(String)))
		dtExcelCase.Columns.Add(New DataColumn("Date of Birth", GetType(Date)))
		dtExcelCase.Columns.Add(New DataColumn("Gender", GetType(String)))
		dtExcelCase.Columns.Add(New DataColumn("SubformTabKey", GetType(String)))
		dtExcelCase.Columns.Add(New DataColumn("StaffType", GetType(String)))
		dtExcelCase.Columns.Add(New DataColumn("StaffTelNumber", GetType(String)))

		Dim lstDeletedRows As List(Of DataRow)
		lstDeletedRows = New List(Of DataRow)

		Dim dctStaffMap As Dictionary(Of String, staffMember)
		' The staff workbook is read on every call, and its keys are uppercased staff names.
		dctStaffMap = loadStaffMap()

		For Each drExcelCase As DataRow In dtExcelCase.Rows
			'	Read until we hit a blank row
			If nzStr(drExcelCase("Client Uid"), "") = "" Then Exit For

			'	Add client names, DOB, gender to Case Management
			Dim drsClients As DataRow()
			drsClients = excelDS.Tables("Client").Select("[Client Uid] = '" & nzStr(drExcelCase("Client Uid"), "") & "'")
			If drsClients.Length > 0 Then
				Dim drExcelClient As DataRow = drsClients(0)
				drExcelCase("Client First Name") = nzStr(drExcelClient("Client First Name"), "")
				drExcelCase("Client Last Name") = nzStr(drExcelClient("Client Last Name"), "")
				drExcelCase("Date of Birth") = nzDate(drExcelClient("Date of Birth(893)"))
				drExcelCase("Gender") = nzStr(drExcelClient("Gender(894)"), "")
				drExcelCase("SubformTabKey") = "88A42FB4-B096-4E24-8E6D-7468C1849F00"

				'		Add staff type based on staff name
				If dctStaffMap.ContainsKey(nzStr(drExcelCase("Case Worker Name"), "").ToUpper) Then
					Dim staffRecord As staffMember
					staffRecord = dctStaffMap(nzStr(drExcelCase("Case Worker Name"), "").ToUpper)
					drExcelCase("StaffType") = staffRecord.StaffType
					drExcelCase("StaffTelNumber") = staffRecord.Telephone
				End If
			Else
				'	Could not find a client record with a corresponding Client ID
				'	Therefore, remove this Case Management record from the table
				lstDeletedRows.Add(drExcelCase)
			End If
		Next
		' Deletion waits until after the loop, because removing rows from dtExcelCase.Rows during
		' its For Each would throw.
		For Each dr As DataRow In lstDeletedRows
			dtExcelCase.Rows.Remove(dr)
		Next
	End Sub

	''' <summary>
	''' Works on the first table whose name contains 'Service'. It adds client details plus the
	''' subservice, contract, action and workshop found through the service map, and removes service
	''' rows with no matching client after the loop. The start date column is renamed to
	''' ServiceDate, so the CSV header uses the new name, and the sheet must contain 'Service
	''' Provide Start Date' or this step throws.
	''' </summary>
	Private Sub setupServiceTable(excelDS As DataSet)
		Dim dtExcelService As DataTable = Nothing
		For Each dt As DataTable In excelDS.Tables
			If dt.TableName.Contains("Service") Then
				dtExcelService = dt
				Exit For
			End If
		Next

		dtExcelService.Columns.Add(New DataColumn("Client First Name"))
		dtExcelService.Columns.Add(New DataColumn("Client Last Name"))
		dtExcelService.Columns.Add(New DataColumn("Date of Birth", GetType(Date)))
		dtExcelService.Columns.Add(New DataColumn("Gender"))
		dtExcelService.Columns.Add(New DataColumn("CWSubservice"))
		dtExcelService.Columns.Add(New DataColumn("CWContract"))
		dtExcelService.Columns.Add(New DataColumn("ActionTaken"))
		dtExcelService.Columns.Add(New DataColumn("Workshop"))

		dtExcelService.Columns("Service Provide Start Date").ColumnName = "ServiceDate"

		Dim serviceMap As Dictionary(Of String, serviceContractSetup)
		serviceMap = loadServiceMap()

		Dim lstDeletedRows As List(Of DataRow)
		lstDeletedRows = New List(Of DataRow)

		For Each drExcelService As DataRow In dtExcelService.Rows
			'	Read until we hit a blank row
			If nzStr(drExcelService("Client Uid"), "") = "" Then Exit For

			'	Add client names, DOB, gender to Service
			Dim drsClients As DataRow()
			drsClients = excelDS.Tables("Client").Select("[Client Uid] = '" & nzStr(drExcelService("Client Uid"), "") & "'")
			If drsClients.Length > 0 Then
				Dim drExcelClient As DataRow = drsClients(0)
				drExcelService("Client First Name") = nzStr(drExcelClient("Client First Name"), "")
				drExcelService("Client Last Name") = nzStr(drExcelClient("Client Last Name"), "")
				drExcelService("Date of Birth") = nzDate(drExcelClient("Date of Birth(893)"))
				drExcelService("Gender") = nzStr(drExcelClient("Gender(894)"), "")

				'		Add a value for CWSubservice

				Dim key As String
				key = ""

				Dim unitType As String
				unitType = "DIRECT"
				' A blank Unit_Type counts as 'DIRECT', which matches how loadServiceMap registers
				' map rows that have a blank unit type.
				If nzStr(drExcelService("Unit_Type"), "") <> "" Then
					unitType = nzStr(drExcelService("Unit_Type"), "").ToUpper
				End If

				' Key layout: provider code in parentheses ^ service code description ^ provider
				' specific code ^ unit type, uppercased for the lookup. Example: provider 'Health
				' Care (HC-1)', description 'Visit', an empty code and a blank unit give
				' 'HC-1^VISIT^^DIRECT'. parseParenContents throws when the provider value lacks
				' exactly one '(', and that ends the whole conversion.
				key = parseParenContents(nzStr(drExcelService("Service Provide Provider"), "")) & "^" & nzStr(drExcelService("Service Code Description"), "") & "^" & nzStr(drExcelService("Service Provider Specific Code"), "") & "^" & unitType
				If serviceMap.ContainsKey(key.ToUpper) Then
					Dim serviceRec As serviceContractSetup
					serviceRec = serviceMap(key.ToUpper)
					drExcelService("CWSubservice") = serviceRec.subservice
					drExcelService("CWContract") = serviceRec.contract
					drExcelService("ActionTaken") = serviceRec.action
					drExcelService("Workshop") = serviceRec.workshop
					' When DaysAsUnits is set, the unit count is overwritten with the
					' V:Days_Between value from the same row, so that column must exist in the
					' sheet.
					If serviceRec.DaysAsUnits = True Then
						drExcelService("Number_of_Units") = drExcelService("V:Days_Between")
					End If
				Else
					' With no map entry, the subservice column carries a readable placeholder or
					' the raw provider specific code instead of a mapped value. Contract, action
					' and workshop stay DBNull.
					If nzStr(drExcelService("Service Provider Specific Code"), "") = "" Then
						drExcelService("CWSubservice") = "No Service Provider Specific Code"
					Else
						drExcelService("CWSubservice") = nzStr(drExcelService("Service Provider Specific Code"), "")
					End If
				End If
			Else
				'	Could not find a client record with a corresponding Client ID
				'	Therefore, remove this Service record from the table
				lstDeletedRows.Add(drExcelService)
			End If

			If drExcelService("cwSubservice") Is DBNull.Value AndAlso drsClients.Length > 0 Then
				Stop
			End If
		Next
		For Each dr As DataRow In lstDeletedRows
			dtExcelService.Rows.Remove(dr)
		Next
	End Sub

	''' <summary>
	''' Returns the text between the single '(' and the first ')' after it. With no ')' it returns
	''' everything after the '('. A value with no '(' throws, and so does one with more than one,
	''' such as 'A (B) (C)', which splits into three parts.
	''' </summary>
	Private Function parseParenContents(stringContainingParentheses As String) As String
		'	Given a string containing parentheses, for example:
		'		Behavorial Health (FC-BH)
		'	Returns this string only:
		'		FC-BH
		Dim strings() As String
		strings = stringContainingParentheses.Split("("c)
		If strings.Length <> 2 Then
			Throw New Exception("Invalid Service Provide Provider value. No code in parentheses.")
		End If

		strings = strings(1).Split(")"c)
		Return strings(0)
	End Function

	''' <summary>
	''' Adds twelve insurance columns to Client and fills them from each Insurance row whose Client
	''' Uid matches a client, up to the first blank Client Uid. The uppercased primary insurance
	''' text selects a PrimaryInsurance code and sets one or more flags to '1'. Flags are never
	''' reset, so several rows for one client accumulate flags while the last row decides
	''' PrimaryInsurance. Flags that are never set stay DBNull.
	''' </summary>
	Private Sub addInsuranceToClients(excelDS As DataSet)
		excelDS.Tables("Client").Columns.Add(New DataColumn("PrimaryInsurance"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("InsuranceDate", GetType(Date)))

		excelDS.Tables("Client").Columns.Add(New DataColumn("Private"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Medicare"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Medicaid"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("OtherPublic"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("NoInsurance"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Other"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("Unknown"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("HighRisk"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("MedicareAB"))
		excelDS.Tables("Client").Columns.Add(New DataColumn("MedicareD"))

		'	Translate the Excel insurance categories to CW categories
		'
		'	CW's are
		'			1	Private
		'			2	Medicare
		'			3	Medicaid
		'			4	Other Public
		'			5	No Insurance
		'			6	Other
		'			9	Unknown

		Dim dtExcelInsurance As DataTable
		dtExcelInsurance = excelDS.Tables("Insurance")
		For Each drInsurance As DataRow In dtExcelInsurance.Rows
			Dim drsClients() As DataRow
			If nzStr(drInsurance("Client Uid"), "") = "" Then Exit For

			drsClients = excelDS.Tables("Client").Select("[Client Uid] = '" & nzStr(drInsurance("Client Uid"), "") & "'")
			If drsClients.Length > 0 Then
				' A value not listed, including a blank, leaves this client's insurance code and
				' flags unchanged, but InsuranceDate is still written below.
				Select Case nzStr(drInsurance("Primary Health Insurance(3458)"), "").ToUpper
					Case "PRIVATE"
						drsClients(0)("PrimaryInsurance") = "1"
						drsClients(0)("Private") = "1"
					Case "MEDICAID"
						drsClients(0)("PrimaryInsurance") = "3"
						drsClients(0)("Medicaid") = "1"
					Case "MEDICARE"
						drsClients(0)("PrimaryInsurance") = "2"
						drsClients(0)("Medicare") = "1"
					Case "VETERAN"
						drsClients(0)("PrimaryInsurance") = "4"
						drsClients(0)("OtherPublic") = "1"
					Case "NO INSURANCE"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
					Case "UNKNOWN/UNREPORTED"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
					Case "OMIP/FMIP"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
						drsClients(0)("OtherPublic") = "1"
						drsClients(0)("HighRisk") = "1"
					Case "OTHER"
						drsClients(0)("PrimaryInsurance") = "6"
						drsClients(0)("Other") = "1"
					Case "PCIP"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
						drsClients(0)("OtherPublic") = "1"
						drsClients(0)("HighRisk") = "1"
					Case "COBRA"
						drsClients(0)("PrimaryInsurance") = "9"
						drsClients(0)("Unknown") = "1"
						drsClients(0)("Private") = "1"
					Case "INDIAN HEALTH SERVICES"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
					Case "QUALIFIED HEALTH PLAN"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
						drsClients(0)("OtherPublic") = "1"
					Case "INDIVIDUAL HEALTH PLAN"
						drsClients(0)("PrimaryInsurance") = "5"
						drsClients(0)("NoInsurance") = "1"
						drsClients(0)("OtherPublic") = "1"
				End Select

				' Any exception from the certification search is swallowed, and InsuranceDate then
				' receives Date.MinValue. Unlike HousingStatusDate and PovertyLevelDate,
				' Date.MinValue is written here rather than left DBNull.
				Dim dtStatusDate As Date = Date.MinValue
				Try
					dtStatusDate = findLatestCertDate(nzStr(drInsurance("Client Uid"), ""), excelDS)

				Catch ex As Exception
					'	No date could be found for this client.
				End Try
				drsClients(0)("InsuranceDate") = dtStatusDate
			End If
		Next
	End Sub

	''' <summary>
	''' Returns the latest 'Cert Complete' or 'ReCert Complete' date across the client's rows in the
	''' first table whose name contains 'Cert'. Blank cells give Date.MinValue and never win. With
	''' no such table or no rows, the result is Date.MinValue. A text cell that DateTime.Parse
	''' rejects throws to the caller.
	''' </summary>
	Private Function findLatestCertDate(clientID As String, excelDS As DataSet) As Date
		Dim dtCert As DataTable = Nothing

		'	Get the Eligibility sheet
		For Each dt As DataTable In excelDS.Tables
			If dt.TableName.Contains("Cert") Then
				dtCert = dt
				Exit For
			End If
		Next

		'	Find most recent date
		Dim dtDate As Date
		dtDate = Date.MinValue
		If Not IsNothing(dtCert) Then
			Dim drsCert() As DataRow
			drsCert = dtCert.Select("[Client Uid] = '" & clientID & "'")
			For Each drCert As DataRow In drsCert
				If nzDate(drCert("Cert Complete")) > dtDate Then
					dtDate = nzDate(drCert("Cert Complete"))
				End If
				If nzDate(drCert("ReCert Complete")) > dtDate Then
					dtDate = nzDate(drCert("ReCert Complete"))
				End If
			Next
		End If

		Return dtDate
	End Function

	''' <summary>
	''' A value equal to Double.MinValue, Single.MinValue or Integer.MinValue is treated like a
	''' missing value. Otherwise CType converts strings using the current culture, so '12.5' gives
	''' 12.5 and text that is not a number throws InvalidCastException.
	''' </summary>
	Public Function nzDbl(Value As Object, Optional defaultValue As Double = Double.MinValue) As Double

		'----------------------------------------------------------------------------------------'
		'	nzDbl
		'
		'	Returns defaultValue (Double.MinValue if not specified) if Value translates to Null.
		'	Otherwise, converts Value to a Double and returns it.
		'
		'		Value is what will be tested to see if vbNull
		'		defaultValue (optional) will be what gets returned if Value = vbNull
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse
				Value.GetType = GetType(DBNull) OrElse
				Value.ToString = "" OrElse
				(TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue) OrElse
				(TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue) OrElse
				(TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue) Then Return defaultValue
		Return CType(Value, Double)
	End Function

	''' <summary>
	''' Applies the same empty tests as nzDbl, including the three MinValue sentinels, before
	''' converting with CType.
	''' </summary>
	Public Function nzSng(Value As Object, Optional defaultValue As Single = Single.MinValue) As Single

		'----------------------------------------------------------------------------------------'
		'	nzSng
		'
		'	Returns defaultValue (Single.MinValue if not specified) if Value translates to empty.
		'	Otherwise, converts Value to a Single and returns it.
		'
		'		Value is what will be tested to see if vbNull
		'		defaultValue (optional) will be what gets returned if Value = vbNull
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse
				Value.GetType = GetType(DBNull) OrElse
				Value.ToString = "" OrElse
				(TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue) OrElse
				(TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue) OrElse
				(TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue) Then Return defaultValue
		Return CType(Value, Single)
	End Function

	''' <summary>
	''' The Date test comes before the DBNull test, so a Date with useShortDateFormatForDates set
	''' returns 'MM/dd/yyyy' text, or an empty string for Date.MinValue, instead of valueIfNull.
	''' Only the Double and Integer MinValue sentinels map to valueIfNull. Other values, including
	''' dates without the flag, use ToString in the current culture.
	''' </summary>
	Public Function nzStr(Value As Object, Optional valueIfNull As String = "", Optional useShortDateFormatForDates As Boolean = False) As String

		'----------------------------------------------------------------------------------------'
		'	nzStr
		'
		'	Returns valueIfNull (empty string if not specified) if Value translates to empty.
		'	Otherwise, converts Value to a string and returns it.
		'
		'		Value is what will be tested to see if vbNull
		'		valueIfNull (optional) will be what gets returned if Value = vbNull
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) Then Return valueIfNull

		If TypeOf (Value) Is Date AndAlso useShortDateFormatForDates = True Then Return shortDateString(CDate(Value))
		If Value.GetType = GetType(DBNull) Then Return valueIfNull
		If Value.GetType = GetType(String) Then Return Value.ToString
		If Value.GetType = GetType(Guid) Then Return Value.ToString
		If Not IsDBNull(Value) Then
			If TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue Then Return valueIfNull
			If TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue Then Return valueIfNull
			Return Value.ToString
		Else
			Return valueIfNull
		End If
	End Function

	''' <summary>
	''' CType rounds a fractional value to the nearest integer, with halves going to the even
	''' neighbour: 2.5 and '2.5' give 2, while 3.5 gives 4.
	''' </summary>
	Public Function nzInt(Value As Object, Optional defaultValue As Integer = Integer.MinValue) As Integer
		'----------------------------------------------------------------------------------------'
		'	nzInt
		'
		'	Returns defaultValue (Integer.MinValue if not specified) if Value translates to empty.
		'	Otherwise, converts Value to an Integer and returns it.
		'
		'		Value is what will be tested to see if vbNull
		'		defaultValue (optional) will be what gets returned if Value = vbNull
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse
				Value.GetType = GetType(DBNull) OrElse
				Value.ToString = "" OrElse
				(TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue) OrElse
				(TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue) OrElse
				(TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue) Then Return defaultValue
		Return CType(Value, Integer)
	End Function

	''' <summary>
	''' In a custom format string '/' is the culture's date separator, so the output reads
	''' 'MM/dd/yyyy' with slashes only where the current culture uses a slash.
	''' </summary>
	Public Function shortDateString(dateValue As Date) As String
		'----------------------------------------------------------------------------------------'
		'	shortDateString
		'
		'	Returns an empty string for the empty date Date.MinValue; otherwise returns the
		'		date formatted as "MM/dd/yyyy".
		'----------------------------------------------------------------------------------------'
		If dateValue = Date.MinValue Then
			Return ""
		Else
			Return Format(dateValue, "MM/dd/yyyy")
		End If
	End Function

	''' <summary>
	''' Applies the same empty tests as nzDbl. A Long input is not compared with any sentinel and is
	''' returned as its own value.
	''' </summary>
	Public Function nzLong(Value As Object, Optional defaultValue As Long = Long.MinValue) As Long

		'----------------------------------------------------------------------------------------'
		'	nzLong
		'
		'	Returns defaultValue (Long.MinValue if not specified) if Value translates to Null.
		'	Otherwise, converts Value to a Long and returns it.
		'
		'		Value is what will be tested to see if vbNull
		'		defaultValue (optional) will be what gets returned if Value = vbNull
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse
				Value.GetType = GetType(DBNull) OrElse
				Value.ToString = "" OrElse
				(TypeOf (Value) Is Double AndAlso CType(Value, Double) = Double.MinValue) OrElse
				(TypeOf (Value) Is Single AndAlso CType(Value, Single) = Single.MinValue) OrElse
				(TypeOf (Value) Is Integer AndAlso CType(Value, Integer) = Integer.MinValue) Then Return defaultValue
		Return CType(Value, Long)
	End Function
	''' <summary>
	''' Strings are parsed with DateTime.Parse under the current culture, so the day and month order
	''' of a text date depends on the machine's settings. Other values are cast, which works for
	''' Date values from the provider; a value that cannot be cast throws.
	''' </summary>
	Public Function nzDate(Value As Object) As Date
		'----------------------------------------------------------------------------------------'
		'	nzDate
		'
		'	Returns the empty date Date.MinValue if Value translates to Null or an empty string.
		'	If Value is a String object, it is parsed as a date.
		'	Otherwise, Value is converted to a date and returned.
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse
				Value.GetType = GetType(DBNull) OrElse
				Value.ToString = "" Then Return Date.MinValue
		If TypeOf (Value) Is String Then Return DateTime.Parse(CStr(Value))
		Return CType(Value, Date)
	End Function
	''' <summary>
	''' Text 'True' or 'False' converts, and numeric text converts as nonzero = True, so '1' gives
	''' True and '0' gives False. Other text such as 'Yes' fails the conversion and returns
	''' defaultValue.
	''' </summary>
	Public Function nzBool(Value As Object, Optional defaultValue As Boolean = False) As Boolean

		'----------------------------------------------------------------------------------------'
		'	nzBool
		'
		'	Returns defaultValue (False if not specified) if Value is Nothing or DBNull.
		'	If Value is a Boolean, it is returned as is.
		'	Otherwise Value is converted to a Boolean; if that fails, defaultValue is returned.
		'----------------------------------------------------------------------------------------'

		If IsNothing(Value) OrElse _
			Value.GetType = GetType(DBNull) Then Return defaultValue

		If Value.GetType = GetType(Boolean) Then Return CType(Value, Boolean)
		Try
			Return CType(Value, Boolean)
		Catch ex As Exception
			Return defaultValue
		End Try

	End Function

	'-------------------------------------------------------------------------------------------------------------------------------------'
	'	ServicePoint-CAREWare mapping dictionaries
	'-------------------------------------------------------------------------------------------------------------------------------------'

	Private ReadOnly Property stateMap As Dictionary(Of String, String)
		Get
			' Built on first read and cached in mStateMap. The keys are two-letter abbreviations
			' and uppercase full names, both mapping to the same unpadded code string, which
			' addAddressInfoToClients pads. The full name for '53' is stored as 'WASHINGTON
			' STATE', so a cell reading only 'Washington' finds no entry.
			If IsNothing(mStateMap) Then
				mStateMap = New Dictionary(Of String, String)
				mStateMap.Add("AL", "1")
				mStateMap.Add("AK", "2")
				mStateMap.Add("AZ", "4")
				mStateMap.Add("AR", "5")
				mStateMap.Add("CA", "6")
				mStateMap.Add("CO", "8")
				mStateMap.Add("CT", "9")
				mStateMap.Add("DE", "10")
				mStateMap.Add("DC", "11")
				mStateMap.Add("FL", "12")
				mStateMap.Add("GA", "13")
				mStateMap.Add("HI", "15")
				mStateMap.Add("ID", "16")
				mStateMap.Add("IL", "17")
				mStateMap.Add("IN", "18")
				mStateMap.Add("IA", "19")
				mStateMap.Add("KS", "20")
				mStateMap.Add("KY", "21")
				mStateMap.Add("LA", "22")
				mStateMap.Add("ME", "23")
				mStateMap.Add("MD", "24")
				mStateMap.Add("MA", "25")
				mStateMap.Add("MI", "26")
				mStateMap.Add("MN", "27")
				mStateMap.Add("MS", "28")
				mStateMap.Add("MO", "29")
				mStateMap.Add("MT", "30")
				mStateMap.Add("NE", "31")
				mStateMap.Add("NV", "32")
				mStateMap.Add("NH", "33")
				mStateMap.Add("NJ", "34")
				mStateMap.Add("NM", "35")
				mStateMap.Add("NY", "36")
				mStateMap.Add("NC", "37")
				mStateMap.Add("ND", "38")
				mStateMap.Add("OH", "39")
				mStateMap.Add("OK", "40")
				mStateMap.Add("OR", "41")
				mStateMap.Add("PA", "42")
				mStateMap.Add("RI", "44")
				mStateMap.Add("SC", "45")
				mStateMap.Add("SD", "46")
				mStateMap.Add("TN", "47")
				mStateMap.Add("TX", "48")
				mStateMap.Add("UT", "49")
				mStateMap.Add("VT", "50")
				mStateMap.Add("VA", "51")
				mStateMap.Add("WA", "53")
				mStateMap.Add("WV", "54")
				mStateMap.Add("WI", "55")
				mStateMap.Add("WY", "56")
				mStateMap.Add("PR", "72")
				mStateMap.Add("VI", "78")
				mStateMap.Add("GU", "66")

				mStateMap.Add("ALABAMA", "1")
				mStateMap.Add("ALASKA", "2")
				mStateMap.Add("ARIZONA", "4")
				mStateMap.Add("ARKANSAS", "5")
				mStateMap.Add("CALIFORNIA", "6")
				mStateMap.Add("COLORADO", "8")
				mStateMap.Add("CONNECTICUT", "9")
				mStateMap.Add("DELAWARE", "10")
				mStateMap.Add("DISTRICT OF COLUMBIA", "11")
				mStateMap.Add("FLORIDA", "12")
				mStateMap.Add("GEORGIA", "13")
				mStateMap.Add("HAWAII", "15")
				mStateMap.Add("IDAHO", "16")
				mStateMap.Add("ILLINOIS", "17")
				mStateMap.Add("INDIANA", "18")
				mStateMap.Add("IOWA", "19")
				mStateMap.Add("KANSAS", "20")
				mStateMap.Add("KENTUCKY", "21")
				mStateMap.Add("LOUISIANA", "22")
				mStateMap.Add("MAINE", "23")
				mStateMap.Add("MARYLAND", "24")
				mStateMap.Add("MASSACHUSETTS", "25")
				mStateMap.Add("MICHIGAN", "26")
				mStateMap.Add("MINNESOTA", "27")
				mStateMap.Add("MISSISSIPPI", "28")
				mStateMap.Add("MISSOURI", "29")
				mStateMap.Add("MONTANA", "30")
				mStateMap.Add("NEBRASKA", "31")
				mStateMap.Add("NEVADA", "32")
				mStateMap.Add("NEW HAMPSHIRE", "33")
				mStateMap.Add("NEW JERSEY", "34")
				mStateMap.Add("NEW MEXICO", "35")
				mStateMap.Add("NEW YORK", "36")
				mStateMap.Add("NORTH CAROLINA", "37")
				mStateMap.Add("NORTH DAKOTA", "38")
				mStateMap.Add("OHIO", "39")
				mStateMap.Add("OKLAHOMA", "40")
				mStateMap.Add("OREGON", "41")
				mStateMap.Add("PENNSYLVANIA", "42")
				mStateMap.Add("RHODE ISLAND", "44")
				mStateMap.Add("SOUTH CAROLINA", "45")
				mStateMap.Add("SOUTH DAKOTA", "46")
				mStateMap.Add("TENNESSEE", "47")
				mStateMap.Add("TEXAS", "48")
				mStateMap.Add("UTAH", "49")
				mStateMap.Add("VERMONT", "50")
				mStateMap.Add("VIRGINIA", "51")
				mStateMap.Add("WASHINGTON STATE", "53")
				mStateMap.Add("WEST VIRGINIA", "54")
				mStateMap.Add("WISCONSIN", "55")
				mStateMap.Add("WYOMING", "56")
				mStateMap.Add("PUERTO RICO", "72")
				mStateMap.Add("U.S. VIRGIN ISLANDS", "78")
				mStateMap.Add("GUAM", "66")
			End If
			Return mStateMap
		End Get
	End Property

	Private ReadOnly Property countyMap As Dictionary(Of String, String)
		Get
			' Built on first read and cached in mCountyMap. Keys have the form '<two-digit state
			' code>^<UPPERCASE COUNTY>' and exist only for the state codes 53, 06 and 41, so any
			' other state yields no county. Values are unpadded and are padded to three digits by
			' the caller. '41^WASHINGTON' and '41^WASHINGTON COUNTY' both give '67'.
			If IsNothing(mCountyMap) Then
				mCountyMap = New Dictionary(Of String, String)
				mCountyMap.Add("53^CLARK", "11")
				mCountyMap.Add("53^COLUMBIA", "13")
				mCountyMap.Add("53^COWLITZ", "15")
				mCountyMap.Add("53^DOUGLAS", "17")
				mCountyMap.Add("53^FERRY", "19")
				mCountyMap.Add("53^FRANKLIN", "21")
				mCountyMap.Add("53^GARFIELD", "23")
				mCountyMap.Add("53^GRANT", "25")
				mCountyMap.Add("53^GRAYS HARBOR", "27")
				mCountyMap.Add("53^ISLAND", "29")
				mCountyMap.Add("53^JEFFERSON", "31")
				mCountyMap.Add("53^KING", "33")
				mCountyMap.Add("53^KITSAP", "35")
				mCountyMap.Add("53^KITTITAS", "37")
				mCountyMap.Add("53^KLICKITAT", "39")
				mCountyMap.Add("53^LEWIS", "41")
				mCountyMap.Add("53^LINCOLN", "43")
				mCountyMap.Add("53^MASON", "45")
				mCountyMap.Add("53^OKANOGAN", "47")
				mCountyMap.Add("53^PACIFIC", "49")
				mCountyMap.Add("53^PEND OREILLE", "51")
				mCountyMap.Add("53^PIERCE", "53")
				mCountyMap.Add("53^SAN JUAN", "55")
				mCountyMap.Add("53^SKAGIT", "57")
				mCountyMap.Add("53^SKAMANIA", "59")
				mCountyMap.Add("53^SNOHOMISH", "61")
				mCountyMap.Add("53^SPOKANE", "63")
				mCountyMap.Add("53^STEVENS", "65")
				mCountyMap.Add("53^THURSTON", "67")
				mCountyMap.Add("53^WAHKIAKUM", "69")
				mCountyMap.Add("53^WALLA WALLA", "71")
				mCountyMap.Add("53^WHATCOM", "73")
				mCountyMap.Add("53^WHITMAN", "75")
				mCountyMap.Add("53^YAKIMA", "77")

				mCountyMap.Add("06^MADERA", "39")
				mCountyMap.Add("06^MARIN", "41")
				mCountyMap.Add("06^MARIPOSA", "43")
				mCountyMap.Add("06^MENDOCINO", "45")
				mCountyMap.Add("06^MERCED", "47")
				mCountyMap.Add("06^MODOC", "49")
				mCountyMap.Add("06^MONO", "51")
				mCountyMap.Add("06^MONTEREY", "53")
				mCountyMap.Add("06^NAPA", "55")
				mCountyMap.Add("06^NEVADA", "57")
				mCountyMap.Add("06^ORANGE", "59")
				mCountyMap.Add("06^PLACER", "61")
				mCountyMap.Add("06^PLUMAS", "63")
				mCountyMap.Add("06^RIVERSIDE", "65")
				mCountyMap.Add("06^SACRAMENTO", "67")
				mCountyMap.Add("06^SAN BENITO", "69")
				mCountyMap.Add("06^SAN BERNARDINO", "71")
				mCountyMap.Add("06^SAN DIEGO", "73")
				mCountyMap.Add("06^SAN FRANCISCO", "75")
				mCountyMap.Add("06^SAN JOAQUIN", "77")
				mCountyMap.Add("06^SAN LUIS OBISPO", "79")
				mCountyMap.Add("06^SAN MATEO", "81")
				mCountyMap.Add("06^SANTA BARBARA", "83")
				mCountyMap.Add("06^SANTA CLARA", "85")
				mCountyMap.Add("06^SANTA CRUZ", "87")
				mCountyMap.Add("06^SHASTA", "89")
				mCountyMap.Add("06^SIERRA", "91")
				mCountyMap.Add("06^SISKIYOU", "93")
				mCountyMap.Add("06^SOLANO", "95")
				mCountyMap.Add("06^SONOMA", "97")
				mCountyMap.Add("06^STANISLAUS", "99")
				mCountyMap.Add("06^SUTTER", "101")
				mCountyMap.Add("06^TEHAMA", "103")
				mCountyMap.Add("06^TRINITY", "105")
				mCountyMap.Add("06^TULARE", "107")
				mCountyMap.Add("06^TUOLUMNE", "109")
				mCountyMap.Add("06^VENTURA", "111")
				mCountyMap.Add("06^YOLO", "113")
				mCountyMap.Add("06^YUBA", "115")

				mCountyMap.Add("53^ADAMS", "1")
				mCountyMap.Add("53^ASOTIN", "3")
				mCountyMap.Add("53^BENTON", "5")
				mCountyMap.Add("53^CHELAN", "7")
				mCountyMap.Add("53^CLALLAM", "9")

				mCountyMap.Add("41^BAKER", "1")
				mCountyMap.Add("41^BENTON", "3")
				mCountyMap.Add("41^CLACKAMAS", "5")
				mCountyMap.Add("41^CLATSOP", "7")
				mCountyMap.Add("41^COLUMBIA", "9")
				mCountyMap.Add("41^COOS", "11")
				mCountyMap.Add("41^CROOK", "13")
				mCountyMap.Add("41^CURRY", "15")
				mCountyMap.Add("41^DESCHUTES", "17")
				mCountyMap.Add("41^DOUGLAS", "19")
				mCountyMap.Add("41^GILLIAM", "21")
				mCountyMap.Add("41^GRANT", "23")
				mCountyMap.Add("41^HARNEY", "25")
				mCountyMap.Add("41^HOOD RIVER", "27")
				mCountyMap.Add("41^JACKSON", "29")
				mCountyMap.Add("41^JEFFERSON", "31")
				mCountyMap.Add("41^JOSEPHINE", "33")
				mCountyMap.Add("41^KLAMATH", "35")
				mCountyMap.Add("41^LAKE", "37")
				mCountyMap.Add("41^LANE", "39")
				mCountyMap.Add("41^LINCOLN", "41")
				mCountyMap.Add("41^LINN", "43")
				mCountyMap.Add("41^MALHEUR", "45")
				mCountyMap.Add("41^MARION", "47")
				mCountyMap.Add("41^MORROW", "49")
				mCountyMap.Add("41^MULTNOMAH", "51")
				mCountyMap.Add("41^POLK", "53")
				mCountyMap.Add("41^SHERMAN", "55")
				mCountyMap.Add("41^TILLAMOOK", "57")
				mCountyMap.Add("41^UMATILLA", "59")
				mCountyMap.Add("41^UNION", "61")
				mCountyMap.Add("41^WALLOWA", "63")
				mCountyMap.Add("41^WASCO", "65")
				mCountyMap.Add("41^WASHINGTON", "67")
				mCountyMap.Add("41^WASHINGTON COUNTY", "67")
				mCountyMap.Add("41^WHEELER", "69")
				mCountyMap.Add("41^YAMHILL", "71")
				mCountyMap.Add("06^ALAMEDA", "1")
				mCountyMap.Add("06^ALPINE", "3")
				mCountyMap.Add("06^AMADOR", "5")
				mCountyMap.Add("06^BUTTE", "7")
				mCountyMap.Add("06^CALAVERAS", "9")
				mCountyMap.Add("06^COLUSA", "11")
				mCountyMap.Add("06^CONTRA COSTA", "13")
				mCountyMap.Add("06^DEL NORTE", "15")
				mCountyMap.Add("06^EL DORADO", "17")
				mCountyMap.Add("06^FRESNO", "19")
				mCountyMap.Add("06^GLENN", "21")
				mCountyMap.Add("06^HUMBOLDT", "23")
				mCountyMap.Add("06^IMPERIAL", "25")
				mCountyMap.Add("06^INYO", "27")
				mCountyMap.Add("06^KERN", "29")
				mCountyMap.Add("06^KINGS", "31")
				mCountyMap.Add("06^LAKE", "33")
				mCountyMap.Add("06^LASSEN", "35")
				mCountyMap.Add("06^LOS ANGELES", "37")
			End If
			Return mCountyMap
		End Get
	End Property

	'-------------------------------------------------------------------------------------------------------------------------------------'
	'	Service mapping code
	'-------------------------------------------------------------------------------------------------------------------------------------'

	Private Function loadServiceMap() As Dictionary(Of String, serviceContractSetup)
		' Reads the service map workbook from the application's base folder on every call and uses
		' its first table, in the order the provider reported tables. Rows are read until the
		' first blank Category_Code. A row with a blank Unit_Type is registered twice, under
		' DIRECT and under COLLATERAL. Keys are uppercased to match the lookup in
		' setupServiceTable, and a repeated key makes Dictionary.Add throw.
		Dim svcMap As Dictionary(Of String, serviceContractSetup)
		svcMap = New Dictionary(Of String, serviceContractSetup)

		Dim appLocation As String
		appLocation = AppDomain.CurrentDomain.BaseDirectory()
		'	Load in all the service map information from the "ServicePointServiceMap.xlsx" workbook
		Dim serviceMapFile As String
		serviceMapFile = Path.Combine(appLocation, "ServicePointServiceMap.xlsx")

		Dim ds As DataSet
		ds = getDataSetFromExcelFile(serviceMapFile)

		For Each dr As DataRow In ds.Tables(0).Rows
			'	Exit if first column is blank
			If nzStr(dr("Category_Code"), "") = "" Then Exit For

			'	Ignore the Unit_Type value if it is blank
			Dim key As String
			key = ""
			If nzStr(dr("Unit_Type"), "") = "" Then
				key = nzStr(dr("Category_Code"), "") & "^" & nzStr(dr("Service_Type"), "") & "^" & nzStr(dr("Provider_Specific_Service"), "") & "^" & "DIRECT"
				' DaysAsUnits is True only when the cell's text is exactly '1'.
				svcMap.Add(key.ToUpper, New serviceContractSetup(nzStr(dr("CAREWare_SubService_Category"), ""), nzStr(dr("CW_Contract"), ""), nzStr(dr("Action_Taken"), ""), nzStr(dr("Workshop"), ""), nzStr(dr("DaysAsUnits"), "") = "1"))
				key = nzStr(dr("Category_Code"), "") & "^" & nzStr(dr("Service_Type"), "") & "^" & nzStr(dr("Provider_Specific_Service"), "") & "^" & "COLLATERAL"
				svcMap.Add(key.ToUpper, New serviceContractSetup(nzStr(dr("CAREWare_SubService_Category"), ""), nzStr(dr("CW_Contract"), ""), nzStr(dr("Action_Taken"), ""), nzStr(dr("Workshop"), ""), nzStr(dr("DaysAsUnits"), "") = "1"))
			Else
				key = nzStr(dr("Category_Code"), "") & "^" & nzStr(dr("Service_Type"), "") & "^" & nzStr(dr("Provider_Specific_Service"), "") & "^" & nzStr(dr("Unit_Type"), "").ToUpper
				svcMap.Add(key.ToUpper, New serviceContractSetup(nzStr(dr("CAREWare_SubService_Category"), ""), nzStr(dr("CW_Contract"), ""), nzStr(dr("Action_Taken"), ""), nzStr(dr("Workshop"), ""), nzStr(dr("DaysAsUnits"), "") = "1"))
			End If

		Next

		loadServiceMap = svcMap
	End Function

	'-----------------------------------------------------------------------------------------------------------------'
	'	Race mapping code
	'-----------------------------------------------------------------------------------------------------------------'

	Private Function loadRaceMap() As Dictionary(Of String, String)
		' Reads the race map workbook from the application folder until the first blank SPRace.
		' Keys are trimmed, uppercased source names and values are uppercased target names. A
		' repeated key throws.
		Dim result As Dictionary(Of String, String)
		result = New Dictionary(Of String, String)

		Dim appLocation As String
		appLocation = AppDomain.CurrentDomain.BaseDirectory()
		'	Load in all the race map information from the "ServicePointRaceMap.xlsx" workbook
		Dim raceMapFile As String
		raceMapFile = Path.Combine(appLocation, "ServicePointRaceMap.xlsx")

		Dim ds As DataSet
		ds = getDataSetFromExcelFile(raceMapFile)

		For Each dr As DataRow In ds.Tables(0).Rows
			'	Exit if first column is blank
			If nzStr(dr("SPRace"), "") = "" Then Exit For

			Dim key As String
			key = nzStr(dr("SPRace"), "").Trim
			result.Add(key.ToUpper, nzStr(dr("CWRace"), "").ToUpper)

		Next

		loadRaceMap = result
	End Function

	'-----------------------------------------------------------------------------------------------------------------'
	'	Enrollment Map code
	'-----------------------------------------------------------------------------------------------------------------'

	Private Function loadEnrollmentMap() As Dictionary(Of String, String)
		' Maps trimmed, uppercased reasons for leaving to status codes kept exactly as written,
		' because setClientEnrollmentAndVitalStatus copies the code straight into EnrollStatus.
		' Reading stops at the first blank reason, and a repeated reason throws.
		Dim result As Dictionary(Of String, String)
		result = New Dictionary(Of String, String)

		Dim appLocation As String
		appLocation = AppDomain.CurrentDomain.BaseDirectory()
		'	Load in all the enrollment map information from the "ServicePointEnrollmentMap.xlsx" workbook
		Dim mapFile As String
		mapFile = Path.Combine(appLocation, "ServicePointEnrollmentMap.xlsx")

		Dim ds As DataSet
		ds = getDataSetFromExcelFile(mapFile)

		For Each dr As DataRow In ds.Tables(0).Rows
			'	Exit if first column is blank
			If nzStr(dr("ReasonForLeaving"), "") = "" Then Exit For

			Dim key As String
			key = nzStr(dr("ReasonForLeaving"), "").Trim

			result.Add(key.ToUpper, nzStr(dr("CWEnrollmentStatusCode"), ""))

		Next

		loadEnrollmentMap = result
	End Function

	'-----------------------------------------------------------------------------------------------------------------'
	'	Staff Map code
	'-----------------------------------------------------------------------------------------------------------------'
	Private Function loadStaffMap() As Dictionary(Of String, staffMember)
		' Keys are uppercased but untrimmed staff names, matched against the uppercased Case
		' Worker Name. Each value keeps the name as written, the staff type and the telephone. A
		' duplicate name throws.
		Dim result As Dictionary(Of String, staffMember)
		result = New Dictionary(Of String, staffMember)

		Dim appLocation As String
		appLocation = AppDomain.CurrentDomain.BaseDirectory()
		'	Load in all the staff information from the staff map workbook
		Dim staffMapFile As String
		staffMapFile = Path.Combine(appLocation, "CAP_CM.xlsx")

		Dim ds As DataSet
		ds = getDataSetFromExcelFile(staffMapFile)

		'	Expand the contents of the datasets we get back to memory-based collections for quicker searching.
		For Each dr As DataRow In ds.Tables(0).Rows
			Dim staffName As String
			'	Exit if first column is blank
			If nzStr(dr("Staff Name"), "") = "" Then Exit For

			staffName = nzStr(dr("Staff Name"), "")

			result.Add(staffName.ToUpper, New staffMember(nzStr(dr("Staff Name"), ""), nzStr(dr("Staff Type"), ""), nzStr(dr("Staff Tel Number"), "")))
		Next

		loadStaffMap = result
	End Function

	''' <summary>
	''' Holds the target values found for one service map key. When DaysAsUnits is set,
	''' setupServiceTable replaces Number_of_Units with the days-between column.
	''' </summary>
	Public Structure serviceContractSetup
		Friend subservice As String
		Friend contract As String
		Friend action As String
		Friend workshop As String
		Friend DaysAsUnits As Boolean

		Friend Sub New(pSubservice As String, pContract As String, pAction As String, pWorkshop As String, pDaysAsUnits As Boolean)
			subservice = pSubservice
			contract = pContract
			action = pAction
			workshop = pWorkshop
			DaysAsUnits = pDaysAsUnits
		End Sub
	End Structure

	''' <summary>
	''' Holds one row of the staff workbook. Only StaffType and Telephone are copied into case rows.
	''' </summary>
	Public Structure staffMember
		Friend StaffName As String
		Friend StaffType As String
		Friend Telephone As String
		Friend Sub New(pStaffName As String, pStaffType As String, pTelephone As String)
			StaffName = pStaffName
			StaffType = pStaffType
			Telephone = pTelephone
		End Sub
	End Structure

	''' <summary>
	''' Plain value holder for a client's first and last name, date of birth and gender, filled by
	''' its constructor.
	''' </summary>
	Public Structure client
		Public FirstName As String
		Public LastName As String
		Public DOB As Date
		Public Gender As String
		Public Sub New(pFirstName As String, pLastName As String, pDOB As Date, pGender As String)
			FirstName = pFirstName
			LastName = pLastName
			DOB = pDOB
			Gender = pGender
		End Sub
	End Structure


End Class
