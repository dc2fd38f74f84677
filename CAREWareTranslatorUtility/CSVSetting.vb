''' <summary>
''' Holds one field-mapping setting: a target table and field, position, type, length, and optional
''' split, constant, merge or ROI values. It can be built from a DataRow, where the row constructor
''' chains to the parameter constructor and then copies the value columns, or built directly from
''' values. PDITemplateFieldString turns the setting into a readable label, and RecNum normalizes
''' the record number to an integer string.
''' </summary>
Public Class CSVSetting
    Public TableName As String = ""
    Public ElementName As String = ""
    ''' <summary>
    ''' Stored as the text "-1". PDITemplateFieldString treats that exact string as unmapped.
    ''' </summary>
    Public ElementPosition As String = CStr(-1)
    Public DataType As String = "String"
    Public MaxLength As String = CStr(-1)
    Public DefaultValue As String = ""
    Public Required As Boolean = False
    Public MergeValue As String = ""
    Public SplitValue As String = ""
    Public ROIValue As String = ""
    Private mRecNum As String = ""
    Public HasAnyValueYesNo As String = "No"
    Public MapFileValue As String = ""

    Public Sub New(row As DataRow)
        ' Required is True only when the column text equals "TRUE" in any case. Empty or any other
        ' text gives False.
        Me.New(row("TableName").ToString(),
               row("ElementName").ToString(),
               row("ElementPosition").ToString(),
               row("DataType").ToString(),
               row("MaxLength").ToString(),
               row("required").ToString().ToUpper = "TRUE",
               row("RecNum").ToString(),
               row("HasAnyValueYesNo").ToString())
        Me.DefaultValue = row("DefaultValue").ToString()
        Me.MergeValue = row("MergeValue").ToString()
        Me.SplitValue = row("SplitValue").ToString()
        Me.ROIValue = row("ROIValue").ToString()
        Me.MapFileValue = row("MapFileValue").ToString()
    End Sub
    Public Sub New(pTableName As String, pElementName As String, pElementPosition As String,
                   pDataType As String, pMaxLength As String, pRequired As Boolean, pRecNum As String, pHasAnyValueYesNo As String)
        Try
            TableName = pTableName
            ElementName = pElementName
            ElementPosition = pElementPosition
            DataType = pDataType
            MaxLength = pMaxLength
            Required = pRequired
            HasAnyValueYesNo = pHasAnyValueYesNo
            ' Assigning through the property rather than mRecNum makes the value go through its
            ' trim-and-parse normalization.
            Me.RecNum = pRecNum
        Catch ex As Exception

        End Try
    End Sub

    Public Function PDITemplateFieldString() As String
        If ElementPosition = "-1" Then
            Return SettingsFileInterface.UnmappedLabel
        Else
            Dim pre As String = ""
            ' Only position "NA" gets a source prefix. The checks run in order, so with SplitValue
            ' "a" and DefaultValue "b" the prefix is "Split: ".
            If ElementPosition = "NA" Then
                If SplitValue <> "" Then
                    pre = "Split: "
                ElseIf DefaultValue <> "" Then
                    pre = "Constant: "
                ElseIf MergeValue <> "" Then
                    pre = "Merge: "
                ElseIf ROIValue <> "" Then
                    pre = "ROIMatch: "
                End If
            End If

            Dim template As String
            ' Table "Client", field "DOB", type "Date", length "10" gives "Table: Client; Field:
            ' DOB; Type: Date; MaxLength: 10".
            template = pre & "Table: " & TableName & "; " &
                "Field: " & ElementName & "; " &
                "Type: " & DataType & "; " &
                "MaxLength: " & MaxLength
            Return template
        End If
    End Function
    Public Property RecNum() As String
        Get
            ' An empty value reads back as "1".
            If mRecNum = "1" OrElse mRecNum = "" Then
                Return "1"
            End If
            Return mRecNum
        End Get
        Set(value As String)
            value = value.Trim
            Dim newint As Integer = 0
            ' " 007 " is stored as "7", and non-numeric text is stored as "1".
            If Integer.TryParse(value, newint) = True Then
                mRecNum = newint.ToString
            Else
                mRecNum = "1"
            End If
        End Set
    End Property
End Class
