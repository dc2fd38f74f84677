' Converts a delimited text export into Access database files, turning each data row into a client
' record plus, for each configured pass, any child records keyed to that client. The
' column-to-property mapping comes from the CSVSettingsManager built in the constructor. SetValues
' applies its nibblers to a row, and the field-configuration checks decide which record types a
' spec can produce. ProcessFile drives the run: it reads rows with TextFieldParser, reuses earlier
' matching clients, and hands out keys through NextRecordPK. It then writes record sets through
' TDI_AccessDBManager, splitting output across numbered files when MaxFileSize is reached.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Windows.Forms
Imports System.Reflection

''' <summary>
''' Uses path, provider, settings-manager and row-count fields that it does not declare itself, and
''' reports all progress and errors through WriteEvent.
''' </summary>
Public Class AllscriptsFileProcessor
    Inherits FileProcessor

    ''' <summary>
    ''' Maps a table name to the last key handed out for it. It is created on first use and never
    ''' cleared, so a second run on the same instance keeps counting instead of rereading the
    ''' destination.
    ''' </summary>
    Private mRecordPKs As Dictionary(Of String, Integer)   '' tracks the last primary key added 


#Region "Constructors/Setup"
    ''' <summary>
    ''' Both paths must be non-empty, and because Nothing compares equal to an empty string in VB, a
    ''' Nothing path is rejected too. The provider name is stored unchecked and later written as the
    ''' provider record.
    ''' </summary>
    Public Sub New(pSourceFilePath As String, pDestinationFilePath As String, pProviderName As String)
        If pSourceFilePath = "" Then
            Throw New Exception("SourceFilePath is required")
        ElseIf pDestinationFilePath = "" Then
            Throw New Exception("DestinationFilePath is required")
        End If

        mSourceFilePath = pSourceFilePath
        mDestinationFilePath = pDestinationFilePath
        mProviderName = pProviderName

        ' The settings manager is given the folder that holds the source file, not the file
        ' itself.
        mCSM = New CSVSettingsManager(Path.GetDirectoryName(mSourceFilePath))
    End Sub
#End Region

#Region "Required Properties"
    Public Overrides ReadOnly Property DefaultProviderID() As String
        Get
            ' Returns a fixed identifier whatever the file contains.
            Return "DefaultProvider"
        End Get
    End Property

    ''' <summary>
    ''' Used in an open-file dialog
    ''' </summary>
    Public Shared ReadOnly Property FilePathFilter() As String
        Get
            ' Pairs of description and pattern separated by pipes, in the form the Filter property
            ' of a file dialog expects; the first pair is the default choice.
            Return "CSV files (*.csv)|*.csv|Text files (*.txt)|*.txt|All files (*.*)|*.*"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns Empty if file is valid, Error message otherwise
    ''' </summary>
    ''' <remarks>Required Fields for Client object must be defined</remarks>
    Public Overrides Function FileIsValid() As String
        ' Any exception from the checks, such as a settings read failure, comes back as the
        ' message instead of propagating.
        Try
            If Not File.Exists(mSourceFilePath) Then
                Return "File does not exist"
            End If

            ' This check is strict: every required client property must be mapped to a column
            ' position, and split, constant or merge mappings do not count, unlike the looser
            ' check ProcessFile uses.
            Dim clientCsv As New CSV_Client("", mCSM.GetClientMatchingStyle())
            If Not RequiredFieldsAreConfigured(clientCsv) Then
                Dim reqFields = ""
                ' The message lists every required property, not only the unmapped ones.
                For Each fieldName As String In clientCsv.RequiredProperties
                    If reqFields.Length > 0 Then reqFields &= ","
                    reqFields &= fieldName
                Next
                Return "Required client fields are not configured (" & reqFields & ")"
            End If


        Catch ex As Exception
            Return ex.Message
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' For example, a MaxFileSize of 5000 gives 5000. A setting of -1, a missing setting, or text
    ''' that CInt cannot convert gives Integer.MaxValue, which turns off splitting.
    ''' </summary>
    Private Function GetMaxFileSize() As Integer
        Dim maxSize As Integer = -1
        Try
            maxSize = CInt(ConfigManager.GetConfigValue("MaxFileSize", "-1"))
        Catch ex As Exception
            maxSize = -1
        End Try
        If maxSize = -1 Then
            Return Integer.MaxValue
        Else
            Return maxSize
        End If
    End Function

    ''' <summary>
    ''' Returns True only when at least one row passed the filters. On an unexpected exception the
    ''' outer handler logs it, and since the function then ends without a Return, the result is
    ''' False.
    ''' </summary>
    Public Overrides Function ProcessFile() As Boolean
        Try
            Dim clientCsv As New CSV_Client("", mCSM.GetClientMatchingStyle())
            ' Here only one required client field needs a mapping, by column or by a split,
            ' constant or merge nibbler. Pass 1 is the pass clients are filled from.
            If Not AnyRequiredFieldsAreConfigured(clientCsv, 1) Then
                Dim reqFields = ""
                For Each fieldName As String In clientCsv.RequiredProperties
                    If reqFields.Length > 0 Then reqFields &= ","
                    reqFields &= fieldName
                Next
                Me.WriteEvent("File cannot be processed: Required client fields are not configured for this CSV Spec (" & reqFields & ")")
                Return False
            End If

            ' Clients are kept for the whole run and written to every output chunk, while the
            ' child record sets in recCollection are emptied after each chunk write.
            Dim clientList As New CSVRecordSet("exp_client", "cln_pk")
            Dim recCollection As New CSVRecordSetCollection

            ' Unless SingleOutputFile is set, a previous destination is removed. When it is kept,
            ' the next-key lookups below continue from the highest keys already in that file.
            If File.Exists(mDestinationFilePath) AndAlso Not ConfigManager.nzBool(ConfigManager.GetConfigValue("SingleOutputFile", "")) Then
                File.Delete(mDestinationFilePath)
            End If

            '' set file size limit
            Dim fileSizeLimit As Integer = GetMaxFileSize()
            ' processedCount counts rows since the last chunk write, and fileCounter numbers the
            ' extra output files.
            Dim processedCount As Integer = 0
            Dim fileCounter As Integer = 1

            ' Using disposes the parser and closes the source file even when a Return leaves
            ' early, as the ROI check below can.
            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(mSourceFilePath)
                Dim commentToken As String = ConfigManager.GetConfigValue("CommentToken", "#")
                Dim delimiterToken As String = ConfigManager.GetConfigValue("FileDelimiter", ",")

                ' The parser skips lines starting with the comment token, and quoted fields may
                ' contain the delimiter.
                MyReader.CommentTokens = New String() {commentToken}
                MyReader.SetDelimiters(New String() {delimiterToken})
                MyReader.HasFieldsEnclosedInQuotes = True

                Dim rowCounter As Integer = 0
                If GetCSVSetting("UseHeaderRecord") Then
                    rowCounter = 1
                    ' A blank or non-numeric count keeps the one header row.
                    If Not Integer.TryParse(GetCSVSetting("NumHeaderRows"), rowCounter) Then rowCounter = 1
                End If

                ' Headers are skipped only while data remains, so a file shorter than the header
                ' count leaves nothing for the main loop.
                For hCounter As Integer = 0 To rowCounter - 1
                    If Not MyReader.EndOfData Then
                        MyReader.ReadFields()
                    End If
                Next

                ' Client keys start after the highest exp_client key, or at 1 when there is no
                ' destination file.
                Dim clientCounter As Integer = NextRecordPKFromDatabase("exp_client")

                Dim roiFilterer As CSVROIFilterer = Nothing
                ' nzBool uses Boolean.Parse, so a setting that is neither blank nor true or false
                ' throws and ends processing through the outer handler.
                If nzBool(ConfigManager.GetConfigValue("UseROIMatchingField", "")) Then
                    roiFilterer = mCSM.GetROIFilterer
                    If IsNothing(roiFilterer) Then
                        WriteEvent("Processing Failed: UseROIMatchingField is set to true, but no ROIFilter is configured")
                        Return False
                    End If
                End If

                Dim cms As CSV_Client.ClientMatchingStyle_ = mCSM.GetClientMatchingStyle()
                ' Each row is processed once per pass number, so one row can yield several records
                ' of the same type, each filled by the nibblers tagged with that pass.
                Dim passCounter As List(Of Integer) = mCSM.Passes()

                Do While Not MyReader.EndOfData
                    Try
                        Dim currentRow As String() = MyReader.ReadFields
                        ' OrElse short-circuits, so roiFilterer is only touched when the setting
                        ' is on, which is the case in which it was checked above. The setting is
                        ' re-read for every row.
                        If Not nzBool(ConfigManager.GetConfigValue("UseROIMatchingField", "")) OrElse roiFilterer.ClientIsValid(currentRow) Then

                            ' The integer counter becomes the client's key text.
                            Dim newClientPK As String = clientCounter
                            Dim thisClient As New CSV_Client(newClientPK, cms)
                            ' The client is filled from pass 1 and kept even if every mapped cell
                            ' is blank, because the SetValues result is not checked here.
                            SetValues(currentRow, thisClient, "1")

                            ' IndexOf finds an earlier client the record set treats as the same,
                            ' and that object is reused so child records take its key and the
                            ' counter does not advance. For example, with the counter at 1, rows
                            ' A, B, A give A key 1 and B key 2, the third row's records point at
                            ' 1, and the counter ends at 3.
                            Dim existingRecord As Integer = clientList.IndexOf(thisClient)
                            If existingRecord > -1 Then
                                thisClient = CType(clientList.GetRecordAtIndex(existingRecord), CSV_Client)
                            Else
                                clientList.Add(thisClient)
                                clientCounter += 1
                            End If

                            ' A key is drawn before SetValues runs, so a record left out for
                            ' having no values still uses up a key, and the sequence for that
                            ' table can skip numbers.
                            For Each recNumber As Integer In passCounter
                                ' The probe object, built with an empty key, is only asked for its
                                ' required properties.
                                If AnyRequiredFieldsAreConfigured(New CSV_AnnualReview(""), recNumber) Then
                                    Dim thisRecord As New CSV_AnnualReview(NextRecordPK(recCollection, "exp_annual_review", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    ' A record is added under this pass only when at least one
                                    ' mapped value is non-blank.
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Diagnosis(""), recNumber) Then
                                    Dim thisRecord As New CSV_Diagnosis(NextRecordPK(recCollection, "exp_diagnosis", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Immunization(""), recNumber) Then
                                    Dim thisRecord As New CSV_Immunization(NextRecordPK(recCollection, "exp_immunization", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Medication(""), recNumber) Then
                                    Dim thisRecord As New CSV_Medication(NextRecordPK(recCollection, "exp_medication", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Test(""), recNumber) Then
                                    Dim thisRecord As New CSV_Test(NextRecordPK(recCollection, "exp_test", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Appointment(""), recNumber) Then
                                    Dim thisRecord As New CSV_Appointment(NextRecordPK(recCollection, "exp_appointment", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Pregnancy(""), recNumber) Then
                                    Dim thisRecord As New CSV_Pregnancy(NextRecordPK(recCollection, "exp_pregnancy", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Service(""), recNumber) Then
                                    Dim thisRecord As New CSV_Service(NextRecordPK(recCollection, "exp_service", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_VitalSign(""), recNumber) Then
                                    Dim thisRecord As New CSV_VitalSign(NextRecordPK(recCollection, "exp_vital_sign", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_DrugPayment(""), recNumber) Then
                                    Dim thisRecord As New CSV_DrugPayment(NextRecordPK(recCollection, "exp_drug_payment", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_AdapEnrollmentHistory(""), recNumber) Then
                                    Dim thisRecord As New CSV_AdapEnrollmentHistory(NextRecordPK(recCollection, "exp_adap_enrollment_history", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_PovertyLevelAssessment(""), recNumber) Then
                                    Dim thisRecord As New CSV_PovertyLevelAssessment(NextRecordPK(recCollection, "exp_poverty_level_assessment", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_InsuranceAssessment(""), recNumber) Then
                                    Dim thisRecord As New CSV_InsuranceAssessment(NextRecordPK(recCollection, "exp_insurance_assessment", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Referral(""), recNumber) Then
                                    Dim thisRecord As New CSV_Referral(NextRecordPK(recCollection, "exp_referral", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_CustomSubform(""), recNumber) Then
                                    Dim thisRecord As New CSV_CustomSubform(NextRecordPK(recCollection, "exp_custom_subform", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_Eligibility(""), recNumber) Then
                                    Dim thisRecord As New CSV_Eligibility(NextRecordPK(recCollection, "exp_eligibility", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                                If AnyRequiredFieldsAreConfigured(New CSV_CaseNotes(""), recNumber) Then
                                    Dim thisRecord As New CSV_CaseNotes(NextRecordPK(recCollection, "exp_case_note", recNumber))
                                    thisRecord.ClientFK = thisClient.PK
                                    If SetValues(currentRow, thisRecord, recNumber) Then
                                        recCollection.AddRecord(thisRecord, recNumber)
                                    End If
                                End If
                            Next

                            ' A row counts as added once it passes the filter, whether or not any
                            ' child record came from it.
                            mRowsAdded += 1
                            processedCount += 1
                        End If

                    Catch ex As Exception
                        ' Any failure in the row, including a mapping error rethrown by SetValues,
                        ' counts the row as discarded, and the loop moves on to the next row.
                        WriteEvent("Error on line " & rowCounter & ":" & ex.Message)
                        mRowsDiscarded += 1
                    Finally
                        ' This runs whether the row succeeded, failed or was filtered out, so the
                        ' count follows every data row read.
                        rowCounter += 1
                    End Try

                    ' Chunking applies only without SingleOutputFile. The first chunk goes to the
                    ' destination path, deleted at the start, and later chunks go to numbered
                    ' files. For example, with a limit of 1000 and 2500 rows, output goes to
                    ' out.mdb and out_2.mdb, and at the end to out_3.mdb.
                    If processedCount >= fileSizeLimit AndAlso Not ConfigManager.nzBool(ConfigManager.GetConfigValue("SingleOutputFile", "")) Then
                        Dim tempDB As TDI_AccessDBManager
                        If File.Exists(mDestinationFilePath) Then
                            fileCounter += 1
                            ' Only a path containing .mdb is renamed, for example out.mdb to
                            ' out_2.mdb; any other path is left as it is.
                            Dim outFileName As String = mDestinationFilePath.Replace(".mdb", "_" & fileCounter & ".mdb")
                            tempDB = New TDI_AccessDBManager(outFileName)
                        Else
                            tempDB = New TDI_AccessDBManager(mDestinationFilePath)
                        End If

                        ' Each new chunk file is set up from the template before the provider and
                        ' records are written.
                        tempDB.SetupTemplateFile("")
                        tempDB.AddProviderRecord(mProviderName)
                        ' The count returned by AddRecordsGeneric is added to the discard total.
                        mRowsDiscarded += tempDB.AddRecordsGeneric(clientList)
                        For Each rs As CSVRecordSet In recCollection.RecordSets
                            mRowsDiscarded += tempDB.AddRecordsGeneric(rs)
                        Next
                        recCollection.ClearRecordSets()
                        ' Restarting the count gives the next chunk the full limit.
                        processedCount = 0
                    End If
                Loop

            End Using

            ' Rows left since the last chunk, or every row when no chunk was written, are written
            ' here.
            If processedCount > 0 Then
                '' if we haven't written the data, do so now
                Dim answerDB As TDI_AccessDBManager
                ' Without an existing destination, a new file is made from the template.
                If Not File.Exists(mDestinationFilePath) Then
                    answerDB = New TDI_AccessDBManager(mDestinationFilePath)
                    answerDB.SetupTemplateFile("")
                Else
                    ' With SingleOutputFile or no size limit, the existing destination is added to
                    ' without template setup. Otherwise it already holds earlier chunks, and the
                    ' rest goes to the next numbered file.
                    If ConfigManager.nzBool(ConfigManager.GetConfigValue("SingleOutputFile", "")) OrElse fileSizeLimit = Integer.MaxValue Then
                        answerDB = New TDI_AccessDBManager(mDestinationFilePath)
                    Else
                        fileCounter += 1
                        Dim outFileName As String = mDestinationFilePath.Replace(".mdb", "_" & fileCounter & ".mdb")
                        answerDB = New TDI_AccessDBManager(outFileName)
                        answerDB.SetupTemplateFile("")
                    End If
                End If

                answerDB.AddProviderRecord(mProviderName)
                mRowsDiscarded += answerDB.AddRecordsGeneric(clientList)
                For Each rs As CSVRecordSet In recCollection.RecordSets
                    mRowsDiscarded += answerDB.AddRecordsGeneric(rs)
                Next
            End If

            If mRowsAdded > 0 Then
                WriteEvent("Processing Complete")
                WriteEvent("Rows Processed: " & mRowsAdded)
                WriteEvent("Rows Discarded: " & mRowsDiscarded)
                ' This names the base destination even when numbered chunk files were also
                ' written.
                WriteEvent("Created file: " & mDestinationFilePath)

                Return True
            Else
                WriteEvent("Processing Failed: no rows to add.")
                Return False
            End If
        Catch ex As Exception
            WriteEvent("Processing Failed: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Looks up each in-memory client in the database's exp_client table by first name, last name,
    ''' date of birth and gender, and takes the key of the first match. It then rewrites the
    ''' ClientFK of every record in recCollection through that mapping. A failure for one client is
    ''' ignored and the loop goes on.
    ''' </summary>
    Private Sub UpdateClientFKs(ByRef clientList As CSVRecordSet, ByRef recCollection As CSVRecordSetCollection, ByRef dbManager As TDI_AccessDBManager)
        '' build a dictionary of unique client ids
        '' then if a name/dob/gender combo has a different pk other than that used as the first 
        '' pk encountered, update the client fk on all related entries

        Dim clientQuery As String = "Select cln_pk, cln_first_name, cln_last_name, cln_dob, cln_gender from exp_client"
        Dim clientData As DataSet = dbManager.GetData(clientQuery, "exp_client")
        ' Nothing is remapped when the table holds no clients.
        If clientData.Tables(0).Rows.Count = 0 Then Exit Sub

        Dim mappedClients As New Dictionary(Of String, String)

        For Each thisClient As CSV_Client In clientList.Records
            Dim originalPK As String = thisClient.PK
            Try
                ' Each value is escaped for the DataTable.Select filter syntax, where text
                ' literals sit in single quotes.
                Dim rows() As DataRow = clientData.Tables(0).Select("cln_first_name='" & EscapeFilterValue(thisClient.FirstName) & "' AND cln_last_name='" & EscapeFilterValue(thisClient.LastName) & "' AND cln_dob='" & EscapeFilterValue(CStr(thisClient.DOB)) & "' AND cln_gender='" & EscapeFilterValue(thisClient.Gender) & "'")

                If rows.Length > 0 Then
                    originalPK = rows(0)("cln_pk").ToString
                End If
                If mappedClients(thisClient.PK) <> originalPK Then
                    WriteEvent("Different ClientPKs: " & mappedClients(thisClient.PK) & ":" & originalPK)
                    mappedClients(thisClient.PK) = originalPK
                End If

            Catch ex As Exception
            End Try

        Next

        For Each rs As CSVRecordSet In recCollection.RecordSets
            For Each cr As CSV_RecordType In rs.Records
                cr.ClientFK = mappedClients(cr.ClientFK)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Doubles each single quote so that a value such as it's stays inside its quoted filter
    ''' literal; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' The next key follows the highest key (the table's first column). For example, a table whose
    ''' highest key is 40 gives 41, and a missing destination file or an empty table gives 1.
    ''' </summary>
    Private Function NextRecordPKFromDatabase(ByVal pTableName As String) As Integer
        '' for Access DBs _only_
        Dim nextPK As Integer = 0
        ' The whole table is read and scanned on each call.
        If File.Exists(mDestinationFilePath) Then
            Dim DB As New TDI_AccessDBManager(mDestinationFilePath)
            ' The keys are stored as text, so the highest is found as a number here.
            For Each row As DataRow In DB.GetData("SELECT * FROM " & pTableName, pTableName).Tables(0).Rows
                nextPK = Math.Max(nextPK, jHelperMethods.nzInt(row(0), 0))
            Next
        End If
        Return nextPK + 1
    End Function

    ''' <summary>
    ''' Keys are kept per table name, so every pass draws from one sequence for that table.
    ''' </summary>
    Private Function NextRecordPK(pRecordSetCollection As CSVRecordSetCollection, pTableName As String, recNum As String) As Integer
        ' The map is created on first use.
        If IsNothing(mRecordPKs) Then
            mRecordPKs = New Dictionary(Of String, Integer)
        End If

        ' The first request for a table returns the file's highest key plus one. Later requests add
        ' one to the stored value, so keys are unique within a run.
        If Not mRecordPKs.ContainsKey(pTableName) Then
            mRecordPKs(pTableName) = NextRecordPKFromDatabase(pTableName)
            Return mRecordPKs(pTableName)
        Else
            mRecordPKs(pTableName) += 1
            Return mRecordPKs(pTableName)
        End If
    End Function

    ''' <summary>
    ''' Walks every nibbler from the settings and applies only those for this pass and for the
    ''' record's table, with names compared without case. It returns whether any applied nibbler
    ''' supplied a real value, which callers use to drop empty records.
    ''' </summary>
    Public Function SetValues(parsedArray As Array, csvObject As CSV_RecordType, recNum As String) As Boolean
        Dim hasValue As Boolean = False

        For Each singleNibbler As CSVDataNibbler In mCSM.GetParsers()
            If singleNibbler.RecNum <> recNum Then
                '' do nothing
            ElseIf singleNibbler.TableName.ToUpper <> csvObject.TableName().ToUpper Then
                ' it's not the right type of object, do nothing
            ElseIf jHelperMethods.nzInt(singleNibbler.ElementArrayPosition > -1, Integer.MinValue) Then
                Try
                    ' A blank or whitespace-only cell is still set on the object but does not
                    ' count as a value.
                    If parsedArray(singleNibbler.ElementArrayPosition).ToString.Trim <> "" Then
                        hasValue = True
                    End If
                    singleNibbler.SetValue(parsedArray, csvObject)
                Catch ex As Exception
                    ' The If guards the index so that the message itself cannot fail on a short
                    ' row. The error is rethrown, so the caller discards the row.
                    WriteEvent("Error Setting value: " & ex.Message & " [property=" & singleNibbler.PropertyName & ",pos#=" & singleNibbler.ElementArrayPosition & ",val=" & If(singleNibbler.ElementArrayPosition < parsedArray.Length, parsedArray(singleNibbler.ElementArrayPosition), "") & "]")
                    Throw ex
                End Try
            ElseIf TypeOf singleNibbler Is CSVSplitDataNibbler OrElse TypeOf singleNibbler Is CSVConstantDataNibbler Then
                Try
                    singleNibbler.SetValue(parsedArray, csvObject)
                    ' A constant always has a value, so it never counts; a record with only
                    ' constants mapped is treated as empty.
                    If Not TypeOf singleNibbler Is CSVConstantDataNibbler Then
                        If singleNibbler.GetValue(parsedArray) <> "" Then
                            hasValue = True
                        End If
                    End If
                Catch ex As Exception
                    ' Split and constant mappings have no column position of their own to show.
                    WriteEvent("Error Setting split value: " & ex.Message & " [property=" & singleNibbler.PropertyName & ",pos#=" & singleNibbler.ElementArrayPosition & "]")
                    Throw ex
                End Try
            ElseIf TypeOf singleNibbler Is CSVMergeDataNibbler Then
                ' A merge counts as a value when its combined MergeValue is not empty after being
                ' set. Errors here are not caught locally.
                singleNibbler.SetValue(parsedArray, csvObject)
                If CType(singleNibbler, CSVMergeDataNibbler).MergeValue <> "" Then
                    hasValue = True
                End If
            End If
        Next
        Return hasValue
    End Function

    ''' <summary>
    ''' Case-sensitive search of the public properties that reflection returns for the object's
    ''' runtime type.
    ''' </summary>
    Private Function ObjectHasProperty(obj As Object, propertyName As String) As Boolean
        Dim thisProperty As PropertyInfo
        For Each thisProperty In obj.GetType().GetProperties()
            If thisProperty.Name = propertyName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as one nibbler maps a column (position zero or above) to this record's
    ''' table for the given pass; nibblers without a column position are not counted.
    ''' </summary>
    Public Function AnyFieldsAreConfigured(csvObject As CSV_RecordType, recNum As Integer) As Boolean
        For Each singleNibbler As CSVDataNibbler In mCSM.GetParsers()
            '' if any single field of this record type and pass is on the record, return true
            If singleNibbler.ElementArrayPosition > -1 AndAlso singleNibbler.TableName.ToUpper = csvObject.TableName.ToUpper AndAlso singleNibbler.RecNum = recNum.ToString Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' For each required property, takes the first nibbler whose property name matches without
    ''' case. Returns True once one has a column position or is a split, constant or merge nibbler,
    ''' and False when none does or the type has no required properties.
    ''' </summary>
    Public Function AnyRequiredFieldsAreConfigured(csvObject As CSV_RecordType, recNum As String) As Boolean
        For Each requiredField As String In csvObject.RequiredProperties
            Dim thisNib As CSVDataNibbler = NibblerForField(requiredField, mCSM.GetParsers())
            If Not thisNib Is Nothing Then
                '' return true for fields
                If thisNib.ElementArrayPosition > -1 Then
                    Return True
                End If
                If TypeOf (thisNib) Is CSVSplitDataNibbler OrElse TypeOf (thisNib) Is CSVConstantDataNibbler OrElse TypeOf (thisNib) Is CSVMergeDataNibbler Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every required property must have a column position. A property with no nibbler counts as
    ''' unmapped because the lookup gives -1. With no required properties the result is True.
    ''' </summary>
    Public Function RequiredFieldsAreConfigured(csvObject As CSV_RecordType) As Boolean
        Dim parserList As List(Of CSVDataNibbler) = mCSM.GetParsers()
        For Each requiredField As String In csvObject.RequiredProperties
            If NibblerElementPosition(requiredField, parserList) = -1 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the first nibbler whose property name matches without case, or Nothing when none
    ''' does.
    ''' </summary>
    Private Function NibblerForField(fieldName As String, nibblerList As List(Of CSVDataNibbler)) As CSVDataNibbler
        Dim answer As CSVDataNibbler = Nothing

        For Each singleNibbler As CSVDataNibbler In nibblerList
            If singleNibbler.PropertyName.ToUpper = fieldName.ToUpper Then
                answer = singleNibbler
                Exit For
            End If
        Next

        Return answer
    End Function

    ''' <summary>
    ''' Returns -1 both when no nibbler matches and when the matching one has no column position, so
    ''' callers see either case as unmapped.
    ''' </summary>
    Private Function NibblerElementPosition(fieldName As String, nibblerList As List(Of CSVDataNibbler)) As Integer
        Dim answer As Integer = -1

        For Each singleNibbler As CSVDataNibbler In nibblerList
            If singleNibbler.PropertyName.ToUpper = fieldName.ToUpper Then
                answer = singleNibbler.ElementArrayPosition
                Exit For
            End If
        Next

        Return answer
    End Function

    ''' <summary>
    ''' A blank value is False. Otherwise Boolean.Parse accepts true or false in any case and throws
    ''' on other text such as 1 or yes.
    ''' </summary>
    Public Function nzBool(ByVal value As String) As Boolean
        If value = "" Then Return False
        Return Boolean.Parse(value)
    End Function

End Class
