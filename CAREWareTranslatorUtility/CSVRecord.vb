''' <summary>
''' Abstract base for records that keep their field values in a name-keyed dictionary. SetValue
''' writes into GenericValues, and GetValue reads back through ValueorNull, which turns sentinel
''' minimums and empty text into DBNull and everything else into a string. Subclasses supply the
''' table name and the list of required properties.
''' </summary>
<Serializable()> Public MustInherit Class CSVRecord

#Region "----------------------------Variables---------------------------"
    'all table names have to be defined in these subclasses:
    Protected mPK As String = ""
#End Region

#Region "----------------------------Properties---------------------------"
    Public ReadOnly Property PK() As String
        Get
            Return mPK
        End Get
    End Property

    Private mValues As Dictionary(Of String, Object)
    Public Property GenericValues() As Dictionary(Of String, Object)
        Get
            ' Created lazily, so a record built without a dictionary, or given Nothing, still has
            ' a usable one.
            If IsNothing(mValues) Then mValues = New Dictionary(Of String, Object)
            Return mValues
        End Get
        Set(value As Dictionary(Of String, Object))
            mValues = value
        End Set
    End Property

    Private mErrorMessage As String
    Public Property RecordError() As String
        Get
            Return mErrorMessage
        End Get
        Set(value As String)
            mErrorMessage = value
        End Set
    End Property

#End Region

#Region "-------------------------------Methods--------------------------------"
    Public MustOverride Function TableName() As String
    Public MustOverride Function RequiredProperties() As List(Of String)

    Public Sub SetValue(ByVal FieldName As String, ByVal value As Object)

        ' Overwrites any existing value for the same field name; keys are case-sensitive.
        GenericValues(FieldName) = value

    End Sub
    Public Function GetValue(ByVal FieldName As String) As Object

        ' Uses the dictionary indexer, so a field that was never set throws rather than returning
        ' Nothing.
        Return ValueorNull(GenericValues(FieldName))

    End Function

#End Region

#Region "--------------------------------Auxillary--------------------------------"

    ''' <summary>
    ''' For example, Integer.MinValue or an empty string gives DBNull, 42 gives "42", and Nothing
    ''' stays Nothing.
    ''' </summary>
    Private Function ValueorNull(ByVal value As Object) As Object
        If IsNothing(value) Then Return Nothing
        If TypeOf (value) Is Integer AndAlso CType(value, Integer) = Integer.MinValue Then Return System.DBNull.Value
        If TypeOf (value) Is Double AndAlso CType(value, Double) = Double.MinValue Then Return System.DBNull.Value
        If TypeOf (value) Is Date AndAlso CType(value, Date) = Date.MinValue Then Return System.DBNull.Value
        If TypeOf value Is Boolean AndAlso value.ToString = "" Then Return System.DBNull.Value
        If value.ToString = "" Then Return System.DBNull.Value

        Return value.ToString

    End Function

#End Region

End Class
