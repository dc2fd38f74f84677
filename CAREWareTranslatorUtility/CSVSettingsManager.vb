' Loads, upgrades and queries the CSV import spec. The spec is an XML-serialized DataSet whose
' first table has one row per target table and element: position, data type, length, default,
' merge, split, ROI, has-any-value and mapping options. Rows tagged csv_setting hold miscellaneous
' settings in their ElementPosition column instead. CSVSpecDS lazily reads the file under a lock,
' creating it first if absent, and every load passes through SyncConfigFile, which adds missing
' columns, default settings and a row for each property of each record class, converts old split
' entries, and writes the file back. GetParsers, Passes, GetROIFilterer and GetClientMatchingStyle
' then turn those rows into nibbler objects, pass numbers and options.
Imports ExcelToCSVConverter
Imports System.IO
Imports System.Data.SqlClient


Public Class CSVSettingsManager
    ''' <summary>
    ''' Cached spec dataset; Nothing until CSVSpecDS first loads it, and afterwards kept until
    ''' replaced through the CSVSpecDS setter.
    ''' </summary>
    Private mConfigDS As DataSet = Nothing
    Private mFolderPath As String = ""
    ''' <summary>
    ''' TableName value that marks a row as a misc setting rather than a field mapping; GetParsers,
    ''' GetROIFilterer and isMapped leave such rows out.
    ''' </summary>
    Private Const SETTING_TABLE_NAME As String = "csv_setting"

    Public Sub New(ByVal pFolderPath As String)
        mFolderPath = pFolderPath
    End Sub

    ''' <summary>
    ''' Changing the folder does not clear the cached dataset, so a later SaveConfig writes the
    ''' already loaded spec under the new folder's path.
    ''' </summary>
    Public Property SettingsFolder() As String
        Get
            Return mFolderPath
        End Get
        Set(ByVal value As String)
            mFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every access from the current folder and the file name ConfigManager supplies.
    ''' </summary>
    Public ReadOnly Property SettingsFilePath() As String
        Get
            Return Path.Combine(mFolderPath, ConfigManager.SettingsFileName())
        End Get
    End Property

    Private ReadOnly Property SettingsTable() As DataTable
        Get
            Return CSVSpecDS.Tables("NibblerSpecs")
        End Get
    End Property

    ''' <summary>
    ''' Compares the ClientMatchingStyle setting case-insensitively: "eurn" gives EURN, "CLIENTID"
    ''' gives ClientID, and an empty value (the default AddMiscSetting writes) or any other text
    ''' falls back to URN_Fields.
    ''' </summary>
    Public Function GetClientMatchingStyle() As CSV_Client.ClientMatchingStyle_
        Dim style As CSV_Client.ClientMatchingStyle_ = CSV_Client.ClientMatchingStyle_.URN_Fields

        If GetMiscSetting("ClientMatchingStyle").ToUpper = "EURN".ToUpper Then
            style = CSV_Client.ClientMatchingStyle_.EURN
        ElseIf GetMiscSetting("ClientMatchingStyle").ToUpper = "ClientID".ToUpper Then
            style = CSV_Client.ClientMatchingStyle_.ClientID
        Else
            style = CSV_Client.ClientMatchingStyle_.URN_Fields
        End If

        Return style
    End Function

    ''' <summary>
    ''' Builds a filterer from the first non-setting row whose ROIValue is filled in, loading the
    ''' ROI report XML from the source folder under the ROIReportName config value. The loop exits
    ''' after that row, so only one ROI row is used, and Nothing is returned when no row has an ROI
    ''' value.
    ''' </summary>
    Public Function GetROIFilterer() As CSVROIFilterer
        Dim roiFilterer As CSVROIFilterer = Nothing

        For Each dr As DataRow In CSVSpecDS.Tables(0).Rows
            If nzStr(dr("TableName"), "", False).ToUpper() <> SETTING_TABLE_NAME.ToUpper() Then
                If nzStr(dr("ROIValue"), "", False) <> "" Then
                    Dim roiPath = Path.Combine(ConfigManager.SourceFolder(), ConfigManager.GetConfigValue("ROIReportName", ""))

                    ' A missing report raises an error instead of skipping the filter, since a row
                    ' asked for ROI filtering.
                    If Not File.Exists(roiPath) Then
                        Throw New Exception("Could not find ROI Report file " & roiPath)
                    End If

                    Dim roiReport As New DataSet
                    roiReport.ReadXml(roiPath)

                    ' Only the report's first table is handed on, together with the row's ROI
                    ' value, its element position (-1 as the nzInt fallback) and its pass number.
                    roiFilterer = New CSVROIFilterer(nzStr(dr("ROIValue"), "", False), nzInt(dr("ElementPosition"), -1), roiReport.Tables(0), getRowNum(dr).ToString())
                    Exit For
                End If
            End If
        Next

        Return roiFilterer
    End Function



    ''' <summary>
    ''' A row counts as mapped when it is not a setting row and its ElementPosition parses to zero
    ''' or more; the -1 seeded for new rows gives False, and "NA" on converted split rows or other
    ''' unparsable text gives False through the catch.
    ''' </summary>
    Private Function isMapped(ByVal dr As DataRow) As Boolean
        Try
            If dr("TableName").ToString <> SETTING_TABLE_NAME AndAlso Int32.Parse(dr("ElementPosition").ToString) >= 0 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns the distinct pass numbers of mapped rows in ascending order; for example mapped rows
    ''' with RecNum 2, blank and 2 give [1, 2], since a blank RecNum counts as pass 1.
    ''' </summary>
    Public Function Passes() As List(Of Integer)
        Dim rv As New List(Of Integer)

        For Each row As DataRow In CSVSpecDS.Tables(0).Rows
            If isMapped(row) Then
                If Not rv.Contains(getRowNum(row)) Then
                    rv.Add(getRowNum(row))
                End If
            End If
        Next
        rv.Sort()
        Return rv
    End Function

    ''' <summary>
    ''' Pass number of a row from its RecNum column, clamped to at least 1: "3" gives 3, "0" or "-4"
    ''' give 1, and blank or non-numeric text, or a table without the column, also give 1.
    ''' </summary>
    Private Function getRowNum(ByVal dr As DataRow) As Integer
        If dr.Table.Columns.Contains("RecNum") Then

            Try
                Dim fciInt As String = dr("RecNum").ToString.Trim

                Dim rv As Integer
                If Int32.TryParse(fciInt, rv) Then
                    If rv < 1 Then
                        Return 1
                    End If

                    Return rv
                End If
                Return 1
            Catch ex As Exception
                Return 1
            End Try
        End If

        Return 1
    End Function


    ''' <summary>
    ''' Creates one nibbler per non-setting spec row, choosing its kind by the first filled option
    ''' in the priority order below; a row with an ROI value but an empty TableName produces none.
    ''' Optional columns are read only if present, so a dataset that has not been through
    ''' SyncConfigFile still works here.
    ''' </summary>
    Public Function GetParsers() As List(Of CSVDataNibbler)
        Dim parsers As New List(Of CSVDataNibbler)

        For Each dr As DataRow In CSVSpecDS.Tables(0).Rows

            If nzStr(dr("TableName"), "", False).ToUpper() <> SETTING_TABLE_NAME.ToUpper() Then

                Dim maxLength As Integer = -1
                ' MaxLength stays -1 when the cell is empty or reads NA or N/A; otherwise it is
                ' read as an integer with -1 as the fallback.
                If nzStr(dr("MaxLength"), "NA", False) <> "NA" AndAlso nzStr(dr("MaxLength"), "N/A", False) <> "N/A" Then
                    maxLength = nzInt(dr("MaxLength"), -1)
                End If

                Dim required As Boolean = False
                If dr.Table.Columns.Contains("required") Then
                    required = jHelperMethods.nzBool(dr("required"), False)
                End If

                Dim defaultValue As String = ""
                Dim mergeValue As String = ""
                Dim splitValue As String = ""
                Dim roiValue As String = ""
                Dim hasAnyValueYesNo As String = ""
                Dim mapFileVal As String = ""

                If dr.Table.Columns.Contains("DefaultValue") Then
                    defaultValue = nzStr(dr("DefaultValue"), "", False)
                End If
                If dr.Table.Columns.Contains("MergeValue") Then
                    mergeValue = nzStr(dr("MergeValue"), "", False)
                End If
                If dr.Table.Columns.Contains("SplitValue") Then
                    splitValue = nzStr(dr("SplitValue"), "", False)
                End If
                If dr.Table.Columns.Contains("ROIValue") Then
                    roiValue = nzStr(dr("ROIValue"), "", False)
                End If
                If dr.Table.Columns.Contains("HasAnyValueYesNo") Then
                    hasAnyValueYesNo = nzStr(dr("HasAnyValueYesNo"), "", False)
                End If
                If dr.Table.Columns.Contains("MapFileValue") Then
                    mapFileVal = nzStr(dr("MapFileValue"), "", False)
                End If

                Dim parser As CSVDataNibbler = Nothing

                'Priority of NIBBLERS: Default Value, then Merge Value, then Split Value, then ROI, then "Has Any Value" toggle,
                'then Mapping Value, then everything else...


                If defaultValue <> "" Then
                    ' Constant and merge nibblers are given position -2, and split nibblers -1, in
                    ' place of the row's ElementPosition, which on converted split rows holds NA.
                    parser = New CSVConstantDataNibbler(nzStr(dr("TableName"), "", False), _
                                                   nzStr(dr("ElementName"), "", False), _
                                                   nzStr(dr("DataType"), "", False), _
                                                   -2, _
                                                   maxLength, _
                                                   required, _
                                                   defaultValue, _
                                                   getRowNum(dr).ToString())

                ElseIf mergeValue <> "" Then
                    parser = New CSVMergeDataNibbler(nzStr(dr("TableName"), "", False), _
                                                   nzStr(dr("ElementName"), "", False), _
                                                   nzStr(dr("DataType"), "", False), _
                                                   -2, _
                                                   maxLength, _
                                                   required, _
                                                   mergeValue, _
                                                   getRowNum(dr).ToString())

                ElseIf splitValue <> "" Then
                    parser = New CSVSplitDataNibbler(nzStr(dr("TableName"), "", False), _
                                                    nzStr(dr("ElementName"), "", False), _
                                                    nzStr(dr("DataType"), "", False), _
                                                    -1, _
                                                    maxLength, _
                                                    required, _
                                                    splitValue, _
                                                    getRowNum(dr).ToString())

                ElseIf roiValue <> "" Then
                    ' An ROI row still becomes a plain nibbler reading its own column; the ROI
                    ' filtering itself is built separately by GetROIFilterer.
                    If nzStr(dr("TableName"), "", False) <> "" Then
                        parser = New CSVDataNibbler(nzStr(dr("TableName"), "", False), _
                                                    nzStr(dr("ElementName"), "", False), _
                                                    nzStr(dr("DataType"), "", False), _
                                                    nzInt(dr("ElementPosition"), -1), _
                                                    maxLength, _
                                                    required, getRowNum(dr).ToString())
                    Else
                        'Do nothing. Leave parser Nothing
                        parser = Nothing
                    End If
                ElseIf hasAnyValueYesNo.ToLower() = "yes" Then
                    ' Chosen only when HasAnyValueYesNo equals yes in any letter case, e.g. "Yes"
                    ' or "YES".
                    parser = New CSVHasAnyValueDataNibbler(nzStr(dr("TableName"), "", False), _
                                                    nzStr(dr("ElementName"), "", False), _
                                                    nzStr(dr("DataType"), "", False), _
                                                    nzInt(dr("ElementPosition"), -1), _
                                                    maxLength, _
                                                    required, _
                                                    getRowNum(dr).ToString())
                ElseIf mapFileVal <> "" Then
                    ' Mapping nibblers also receive the spec file path alongside the MapFileValue
                    ' text.
                    parser = New CSVMappingDataNibbler(nzStr(dr("TableName"), "", False), _
                                                    nzStr(dr("ElementName"), "", False), _
                                                    nzStr(dr("DataType"), "", False), _
                                                    nzInt(dr("ElementPosition"), -1), _
                                                    maxLength, _
                                                    required, _
                                                    mapFileVal, _
                                                    getRowNum(dr).ToString(), _
                                                    SettingsFilePath)
                Else
                    parser = New CSVDataNibbler(nzStr(dr("TableName"), "", False), _
                                                nzStr(dr("ElementName"), "", False), _
                                                nzStr(dr("DataType"), "", False), _
                                                nzInt(dr("ElementPosition"), -1), _
                                                maxLength, _
                                                required, getRowNum(dr).ToString())
                End If

                ' parser stays Nothing only in the ROI branch with an empty TableName.
                If Not IsNothing(parser) Then
                    parsers.Add(parser)
                End If
            End If '' End If it's not the setting table
        Next

        Return parsers
    End Function

    ''' <summary>
    ''' Lazily loads the spec on first read: it creates a new file if none exists, reads it,
    ''' requires at least one table, then runs SyncConfigFile, which also rewrites the file. The
    ''' lock keeps two threads from loading at once. The nested SyncLock Me in CreateNewCSVSpec and
    ''' SyncConfigFile does not block, because Monitor locks are reentrant on the same thread.
    ''' </summary>
    Public Property CSVSpecDS() As DataSet
        Get

            SyncLock Me
                If IsNothing(mConfigDS) Then
                    If Not File.Exists(SettingsFilePath) Then
                        CreateNewCSVSpec()
                    End If

                    Try
                        mConfigDS = New DataSet
                        mConfigDS.ReadXml(SettingsFilePath)
                    Catch ex As Exception
                        ' The inner exception is replaced, so only the path is reported.
                        Throw New Exception("Unable to read CSV spec: " & SettingsFilePath)
                    End Try

                    ' Every other member reads Tables(0), so a dataset with no tables is rejected
                    ' here.
                    If mConfigDS.Tables.Count = 0 Then
                        Throw New Exception("Config file does not have a table in it: " & SettingsFilePath)
                    End If

                    SyncConfigFile(mConfigDS)
                End If
            End SyncLock

            Return mConfigDS
        End Get
        Set(ByVal Value As DataSet)
            ' A dataset assigned here is used as is; it is not passed through SyncConfigFile.
            SyncLock Me
                mConfigDS = Value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Writes the cached dataset with its schema so column types survive a reload. CSVSpecDS must
    ''' have been read or set first, because this uses the field directly.
    ''' </summary>
    Public Sub SaveConfig()
        SyncLock Me
            mConfigDS.WriteXml(SettingsFilePath, XmlWriteMode.WriteSchema)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Brings a spec dataset up to the current layout and saves it. It adds any missing option
    ''' columns as strings, then adds default settings and element rows only where absent, so
    ''' existing values are kept. It then converts old split rows and writes the file, so a second
    ''' run over the same data only rewrites the file.
    ''' </summary>
    Public Sub SyncConfigFile(ByRef ds As DataSet)
        SyncLock Me
            Try
                If Not ds.Tables(0).Columns.Contains("MaxLength") Then
                    ds.Tables(0).Columns.Add("MaxLength", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("DefaultValue") Then
                    ds.Tables(0).Columns.Add("DefaultValue", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("MergeValue") Then
                    ds.Tables(0).Columns.Add("MergeValue", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("SplitValue") Then
                    ds.Tables(0).Columns.Add("SplitValue", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("ROIValue") Then
                    ds.Tables(0).Columns.Add("ROIValue", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("RecNum") Then
                    ds.Tables(0).Columns.Add("RecNum", GetType(String))
                End If


                If Not ds.Tables(0).Columns.Contains("HasAnyValueYesNo") Then
                    ds.Tables(0).Columns.Add("HasAnyValueYesNo", GetType(String))
                End If
                If Not ds.Tables(0).Columns.Contains("MapFileValue") Then
                    ds.Tables(0).Columns.Add("MapFileValue", GetType(String), "")
                End If
                If Not ds.Tables(0).Columns.Contains("required") Then
                    ds.Tables(0).Columns.Add("required", GetType(String))
                End If

                'Use Header Record
                AddMiscSetting(ds, "UseHeaderRecord", "0")

                'Differentiator Destination Folder
                AddMiscSetting(ds, "DiffDestFolder", "")

                'Number of Header Rows
                AddMiscSetting(ds, "NumHeaderRows", "1")

                'File Move settings
                AddMiscSetting(ds, "FileMoveSearchPattern", "")
                ' Settings are stored as rows with the value in ElementPosition, and each default
                ' above is written only when its setting row is missing.
                AddMiscSetting(ds, "FileMoveSourceFolder", "")

                'Client Matching Style (URN Fields, EURN, ClientID)
                AddMiscSetting(ds, "ClientMatchingStyle", "")

                'Add a spec row for each property of each record type
                AddSpecRowsFromObjects(New CSV_Client("", CSV_Client.ClientMatchingStyle_.URN_Fields), ds)
                ' Each record object is built with an empty key only so AddSpecRowsFromObjects can
                ' read its properties and their value types.
                AddSpecRowsFromObjects(New CSV_AnnualReview(""), ds)
                AddSpecRowsFromObjects(New CSV_Appointment(""), ds)
                AddSpecRowsFromObjects(New CSV_Diagnosis(""), ds)
                AddSpecRowsFromObjects(New CSV_Immunization(""), ds)
                AddSpecRowsFromObjects(New CSV_Medication(""), ds)
                AddSpecRowsFromObjects(New CSV_Pregnancy(""), ds)
                AddSpecRowsFromObjects(New CSV_Service(""), ds)
                AddSpecRowsFromObjects(New CSV_Test(""), ds)
                AddSpecRowsFromObjects(New CSV_DrugPayment(""), ds)
                AddSpecRowsFromObjects(New CSV_AdapEnrollmentHistory(""), ds)
                AddSpecRowsFromObjects(New CSV_CustomSubform(""), ds)
                AddSpecRowsFromObjects(New CSV_Eligibility(""), ds)
                AddSpecRowsFromObjects(New CSV_CaseNotes(""), ds)


                ' Must run after the column checks above, because the conversion reads the
                ' required and SplitValue columns.
                ConvertOldSplitType(ds)

                ds.WriteXml(SettingsFilePath, XmlWriteMode.WriteSchema)
            Catch ex As Exception
                ' Only the inner message is kept in the rethrown exception.
                Throw New Exception("Error syncing config file: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Repeatedly finds one old-style split row and rewrites it until none remain. The text before
    ''' the caret is passed to every SplitterHelper, and the text after it is split on dots. The row
    ''' itself becomes the First part, and each dot entry from index 1 on gets its own new row.
    ''' Example: ElementPosition 4 with ",^t.b.c" keeps the row as First and adds rows for b (2nd)
    ''' and c (3rd), all with position NA.
    ''' </summary>
    Public Sub ConvertOldSplitType(ByVal ds As DataSet)
        Do
            Dim oldSplitRow As DataRow = findOldSplitFormatDataRow(ds)

            If oldSplitRow Is Nothing Then Exit Sub 'no more old split rows found... move on 

            'we found an old style split row ... must convert to the new way....
            Dim tableName = oldSplitRow("TableName").ToString
            Dim DataType = oldSplitRow("DataType").ToString
            Dim MaxLength = oldSplitRow("MaxLength").ToString
            Dim required = oldSplitRow("required").ToString
            Dim ElementPosition = oldSplitRow("ElementPosition").ToString
            ' findOldSplitFormatDataRow returns only values with exactly one caret after position
            ' 0, so this split yields two parts and index 1 exists.
            Dim OldSplitValue = oldSplitRow("SplitValue").ToString.Split("^"c)

            oldSplitRow.BeginEdit()
            ' Setting NA is what ends the loop: findOldSplitFormatDataRow skips NA rows, so
            ' converted and newly added rows are never found again.
            oldSplitRow("ElementPosition") = "NA"
            Dim sh = New SplitterHelper(ElementPosition, "First", OldSplitValue(0))
            oldSplitRow("SplitValue") = sh.Encode()
            oldSplitRow.AcceptChanges()

            Dim oldSplitDests = OldSplitValue(1).Split("."c)
            ' New rows copy the table, type, length and required flag of the original; at most
            ' three extra rows are made, so dot entries past index 3 get no row.
            If oldSplitDests.Length > 1 Then
                Dim newRow As DataRow = ds.Tables(0).NewRow
                newRow("TableName") = tableName
                newRow("DataType") = DataType
                newRow("MaxLength") = MaxLength
                newRow("required") = required
                newRow("ElementName") = oldSplitDests(1)
                newRow("ElementPosition") = "NA"
                Dim sh2 = New SplitterHelper(ElementPosition, "2nd", OldSplitValue(0)) 'Second
                newRow("SplitValue") = sh2.Encode() 'Second ^ SplitValue"
                ds.Tables(0).Rows.Add(newRow)
            End If

            If oldSplitDests.Length > 2 Then
                Dim newRow3 As DataRow = ds.Tables(0).NewRow
                newRow3("TableName") = tableName
                newRow3("DataType") = DataType
                newRow3("MaxLength") = MaxLength
                newRow3("required") = required
                newRow3("ElementName") = oldSplitDests(2)
                newRow3("ElementPosition") = "NA"
                Dim sh3 = New SplitterHelper(ElementPosition, "3rd", OldSplitValue(0)) 'Third
                newRow3("SplitValue") = sh3.Encode() 'Third ^ SplitValue"
                ds.Tables(0).Rows.Add(newRow3)
            End If

            If oldSplitDests.Length > 3 Then
                Dim newRow4 As DataRow = ds.Tables(0).NewRow
                newRow4("TableName") = tableName
                newRow4("DataType") = DataType
                newRow4("MaxLength") = MaxLength
                newRow4("required") = required
                newRow4("ElementName") = oldSplitDests(3)
                newRow4("ElementPosition") = "NA"
                Dim sh4 = New SplitterHelper(ElementPosition, "4th", OldSplitValue(0)) '4th
                newRow4("SplitValue") = sh4.Encode() '4th ^ SplitValue"
                ds.Tables(0).Rows.Add(newRow4)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Returns the first row still in the old split format, or Nothing. A row qualifies when its
    ''' SplitValue is non-empty and its ElementPosition is not NA. It must also have exactly one
    ''' caret after position 0, plus no pipe, a pipe only at position 0, or exactly one pipe.
    ''' </summary>
    Public Function findOldSplitFormatDataRow(ByVal ds As DataSet) As DataRow

        For Each dr As DataRow In ds.Tables(0).Rows
            'new style looks like this:  1st^concat(...)        
            'old style looks like this:  Table.Element
            Dim SplitValue = dr("SplitValue").ToString

            If SplitValue <> "" Then
                If dr("ElementPosition").ToString <> "NA" AndAlso SplitValue.IndexOf("^"c) > 0 AndAlso SplitValue.LastIndexOf("^"c) = SplitValue.IndexOf("^"c) Then
                    'must have only ONE Caret symbol
                    If SplitValue.IndexOf("|"c) <= 0 OrElse SplitValue.LastIndexOf("|"c) = SplitValue.IndexOf("|"c) Then
                        'must have ZERO OR ONE pipe|
                        Return dr
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a spec file with the base columns and seeds it through SyncConfigFile, refusing to
    ''' overwrite an existing file. The first five columns are TableName, ElementName,
    ''' ElementPosition, DataType and MaxLength, the order AddMiscSetting and AddSpecRowsFromObjects
    ''' rely on when they add rows as string arrays.
    ''' </summary>
    Public Sub CreateNewCSVSpec()
        SyncLock Me
            If File.Exists(SettingsFilePath) Then
                Throw New Exception("The settings file aready exists: " & SettingsFilePath)
            End If

            Dim ds As New DataSet
            Dim dt As New DataTable("DataElementsConfig")

            dt.Columns.Add("TableName")
            dt.Columns.Add("ElementName")
            dt.Columns.Add("ElementPosition")
            dt.Columns.Add("DataType")
            dt.Columns.Add("MaxLength")
            dt.Columns.Add("DefaultValue")
            dt.Columns.Add("MergeValue")
            dt.Columns.Add("SplitValue")
            dt.Columns.Add("ROIValue")
            dt.Columns.Add("RecNum")
            dt.Columns.Add("HasAnyValueYesNo")
            dt.Columns.Add("MapFileValue")
            ds.Tables.Add(dt)

            ' SyncConfigFile adds the required column and all default rows and already writes the
            ' file; the write below saves the same data again.
            SyncConfigFile(ds)


            ds.WriteXml(SettingsFilePath, XmlWriteMode.WriteSchema)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a setting row only if none with that name exists. The value goes in ElementPosition,
    ''' with DataType String and MaxLength -1; e.g. NumHeaderRows gets "1".
    ''' </summary>
    Public Sub AddMiscSetting(ByRef ds As DataSet, pSettingName As String, pSettingVal As String)
        Dim tbl As DataTable = ds.Tables(0)

        If tbl.Select("TableName = 'csv_setting' AND ElementName = '" & pSettingName & "'").Length = 0 Then
            tbl.Rows.Add(New String() {SETTING_TABLE_NAME, pSettingName, pSettingVal, "String", "-1"})
        End If

    End Sub
    ''' <summary>
    ''' Returns the setting's value from the ElementPosition of the first matching csv_setting row,
    ''' or an empty string when there is none. Reading CSVSpecDS may first load and sync the file.
    ''' </summary>
    Public Function GetMiscSetting(pSettingName As String) As String
        Dim rv As String = ""
        Dim rows As DataRow() = CSVSpecDS.Tables(0).Select("TableName = 'csv_setting' AND ElementName = '" & pSettingName & "'")

        If rows.Length > 0 Then
            rv = rows(0)("ElementPosition").ToString()
        End If

        Return rv
    End Function
    ''' <summary>
    ''' Adds one spec row per public property of the given object, inherited ones included. Each row
    ''' holds its TableName, the property name, position -1 (unmapped, see isMapped), the runtime
    ''' type name of the property's current value, and MaxLength -1. Rows already present for that
    ''' table and element are left untouched, so existing mappings survive. The object must derive
    ''' from CSV_RecordType, and every property must return a non-null value, since GetType is
    ''' called on it.
    ''' </summary>
    Public Sub AddSpecRowsFromObjects(ByVal pParser As Object, ByRef ds As DataSet)
        Dim rows As New List(Of String())

        Dim tbl As DataTable = ds.Tables(0)

        Dim fi As Reflection.PropertyInfo

        Dim pType As Type = pParser.GetType

        Dim fields() As Reflection.PropertyInfo = pType.GetProperties()

        For Each fi In fields
            rows.Add({CType(pParser, CSV_RecordType).TableName, fi.Name, "-1", fi.GetValue(pParser, Nothing).GetType().Name, "-1"})
        Next

        For Each rv As String() In rows
            If tbl.Select("TableName = '" & rv(0).ToString & "' AND ElementName = '" & rv(1).ToString & "'").Length = 0 Then
                tbl.Rows.Add(rv)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empty text gives False, and so does Nothing, since VB compares Nothing equal to an empty
    ''' string. Other text must be True or False in any letter case, otherwise Boolean.Parse throws.
    ''' </summary>
    Public Function nzBool(value As String) As Boolean
        If value = "" Then
            Return False
        Else
            Return Boolean.Parse(value)
        End If
    End Function
End Class
