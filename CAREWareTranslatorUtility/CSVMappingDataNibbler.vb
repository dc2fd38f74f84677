''' <summary>
''' Translates a column's codes through a lookup table loaded from a two-column CSV file when the
''' nibbler is built. The constructor fills mMappings with upper-cased source codes as keys.
''' SetValue looks the cell up without regard to case and writes the mapped text by reflection or
''' AddValueGeneric, as the base class does. A code with no entry stops processing with an
''' exception.
''' </summary>
Public Class CSVMappingDataNibbler
    Inherits CSVDataNibbler

#Region "-----------------------------------------Variables------------------------------------------"
    Protected mMappings As New Dictionary(Of String, String)
#End Region

#Region "-----------------------------------------Constructors------------------------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pMappingFileName As String, _
                   ByVal pRecNum As String, ByVal pSettingsFilePath As String)
        MyBase.New(pTableName, pPropertyName, pDataType, pElementArrayPosition, pMaxLength, pUserRequired, pRecNum)

        'build path
        Const sampleFileFolderName As String = "Sample File"
        ' The mapping file must sit in a "Sample File" folder beside the settings file; for
        ' settings in folder D and mapping name codes.csv, the path is D\Sample File\codes.csv.
        Dim sampleFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(pSettingsFilePath), sampleFileFolderName)
        Dim fullMappingFilePath As String = IO.Path.Combine(sampleFilePath, pMappingFileName)

        'check exist
        If Not IO.File.Exists(fullMappingFilePath) Then Throw New Exception("Mapping file does not exist. Filename: " & fullMappingFilePath)

        'read into dictionary
        Try
            Using tfp As New FileIO.TextFieldParser(fullMappingFilePath)
                tfp.Delimiters = New String() {","}
                tfp.TextFieldType = FileIO.FieldType.Delimited

                Dim line

                'now read values into dictionary
                While Not tfp.EndOfData

                    'store values
                    line = tfp.ReadFields
                    ' Keys are upper-cased so lookups ignore case; a repeated code keeps the last
                    ' line's target, extra fields are ignored, and a line with one field raises an
                    ' error that the Catch rewraps.
                    mMappings(line(0).toupper) = line(1)

                End While
            End Using

        Catch ex As Exception
            ' Only errors inside the read are rewrapped; the missing-file exception above is
            ' thrown before the Try.
            Throw New Exception("Error reading mappings from MappingFile:" & ex.Message)
        End Try

    End Sub
#End Region

#Region "-----------------------------------------Methods----------------------------------------"

    Public Overrides Sub SetValue(ByVal parsedArray As System.Array, ByVal csvObject As CSV_RecordType)

        'get value
        Dim val As String = GetValue(parsedArray)

        ' Empty or NULL cells are skipped before lookup, so they need no mapping entry.
        If val <> "" AndAlso val.ToUpper <> "NULL" Then

            'get the mapping
            If Not mMappings.ContainsKey(val.ToUpper) Then
                Throw New Exception("No mapping for val:" & val)
            Else
                ' Only the mapped value is stored, and no MaxLength cut is applied to it here.
                val = mMappings(val.ToUpper)
            End If

            'if obj has prop, then set it
            If ObjectHasProperty(csvObject, PropertyName) Then
                'cast if necessary
                Dim o = CallByName(csvObject, PropertyName, CallType.Get)
                If TypeOf (o) Is DateTime Then
                    CallByName(csvObject, PropertyName, CallType.Set, jHelperMethods.nzDate(val))
                Else
                    CallByName(csvObject, PropertyName, CallType.Set, val)
                End If
            Else            'else if object does not have prop, assume dyna-rec
                'NOTE: GOING FORWARD: treat all new fields that do not fail this as dyna-fied data
                csvObject.AddValueGeneric(PropertyName, val, DataType)
            End If

        End If

    End Sub
#End Region

End Class
