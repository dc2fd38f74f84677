''' <summary>
''' Describes how one column of a parsed CSV line is carried into a record. The constructor fixes
''' the target property, column position, length limit and data type, GetValue pulls the raw text,
''' and SetValue writes it. SetValue reaches the record by reflection when it has a property of that
''' name, and otherwise stores the value with AddValueGeneric tagged with DataType. Subclasses
''' change behaviour by overriding GetValue, SetValue or both; the one-argument GetValue is the hook
''' the base SetValue calls.
''' </summary>
Public Class CSVDataNibbler

#Region "---------------------------Variables--------------------------------"
    Protected mTableName As String
    Protected mPropertyName As String
    Protected mDataType As DataType_
    Protected mElementArrayPosition As Integer
    Protected mMaxLength As Integer
    Protected mUserRequired As Boolean = False
    Protected mRecNum As String
#End Region

#Region "--------------------------Constructors------------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pRecNum As String)

        'set props
        mTableName = pTableName
        mPropertyName = pPropertyName
        mElementArrayPosition = pElementArrayPosition
        mMaxLength = pMaxLength
        mRecNum = pRecNum

        'piece together datatype:
        Select Case pDataType.ToUpper
            Case "STRING", "MEMO"
                mDataType = DataType_.String_
            Case "INTEGER", "INT32", "INT64", "LONG"
                mDataType = DataType_.Integer_
            Case "DOUBLE", "SINGLE", "CURRENCY"
                mDataType = DataType_.Double_
            Case "DATE", "DATETIME"
                mDataType = DataType_.Date_
            Case "BOOLEAN"
                mDataType = DataType_.Boolean_
            Case Else
                Throw New System.Exception("Unknown datatype: " & pDataType)
        End Select

        'Userrequired:
        mUserRequired = pUserRequired

    End Sub
#End Region

#Region "-----------------------------Properties-----------------------------"
    Public ReadOnly Property TableName() As String
        Get
            Return mTableName
        End Get
    End Property
    Public ReadOnly Property PropertyName() As String
        Get
            Return mPropertyName
        End Get
    End Property
    Public ReadOnly Property DataType() As DataType_
        Get
            Return mDataType
        End Get
    End Property
    Public ReadOnly Property ElementArrayPosition() As Integer
        Get
            Return mElementArrayPosition
        End Get
    End Property
    Public ReadOnly Property MaxLength() As Integer
        Get
            Return mMaxLength
        End Get
    End Property
    Public ReadOnly Property UserRequired() As Boolean
        Get
            Return mUserRequired
        End Get
    End Property
    Public ReadOnly Property RecNum() As String
        Get
            Return mRecNum
        End Get
    End Property
#End Region

#Region "------------------------------Methods-------------------------------"
    ''' <summary>
    ''' will be overridden in subclasses
    ''' </summary>
    ''' <param name="parsedArray"></param>
    ''' <param name="csvObject"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SetValue(ByVal parsedArray As System.Array, ByVal csvObject As CSV_RecordType)

        ' Calls the overridable one-argument GetValue, so a subclass override decides what text
        ' arrives here.
        Dim value As String = GetValue(parsedArray)

        ' Empty text and the literal NULL in any casing leave the record untouched, so whatever it
        ' already holds for this field is kept.
        If value <> "" AndAlso value.ToUpper <> "NULL" Then

            'adjust if value too long
            If MaxLength > 0 AndAlso value.Length > MaxLength Then value = value.Substring(0, MaxLength)

            'if obj has prop, then set it
            If ObjectHasProperty(csvObject, PropertyName) Then
                'cast if necessary
                Dim o = CallByName(csvObject, PropertyName, CallType.Get)
                ' The runtime type of the current property value decides the conversion: a
                ' DateTime property gets the text after jHelperMethods.nzDate, and anything else
                ' gets the raw string through late-bound assignment.
                If TypeOf (o) Is DateTime Then
                    CallByName(csvObject, PropertyName, CallType.Set, jHelperMethods.nzDate(value))
                Else
                    CallByName(csvObject, PropertyName, CallType.Set, value)
                End If

            Else            'else if object does not have prop, assume dyna-rec
                'NOTE: GOING FORWARD: treat all new fields that do not fail this as dyna-fied data
                csvObject.AddValueGeneric(PropertyName, value, DataType)

            End If

        End If

    End Sub
    Public Overridable Function GetValue(ByVal pParsedArray As System.Array) As Object
        Return GetValue(pParsedArray, ElementArrayPosition)
    End Function
    ''' <summary>
    ''' Throws when the array is Nothing or too short; a negative position passes this check and
    ''' fails on the array access instead.
    ''' </summary>
    Public Overridable Function GetValue(ByVal pParsedArray As System.Array, ByVal pElementPosition As Integer) As Object

        'EntireLine
        If IsNothing(pParsedArray) OrElse pParsedArray.Length <= pElementPosition Then Throw New System.Exception("LineOfData is nothing or does not have enough elements")

        'Element
        Dim value As String = pParsedArray(pElementPosition)

        Return value

    End Function
#End Region

#Region "---------------------------------Aux--------------------------------"
    ''' <summary>
    ''' Target type for dynamically stored values, chosen once from the constructor's type name.
    ''' </summary>
    Public Enum DataType_
        String_
        Integer_
        Double_
        Boolean_
        Date_
    End Enum
    ''' <summary>
    ''' Compares names by exact, case-sensitive equality over the public properties, so "clientid"
    ''' does not match "ClientID" and the value goes to AddValueGeneric instead.
    ''' </summary>
    Protected Function ObjectHasProperty(ByVal obj As Object, ByVal propertyName As String) As Boolean
        For Each pinfo As Reflection.PropertyInfo In obj.GetType.GetProperties
            If pinfo.Name = propertyName Then Return True
        Next
        Return False
    End Function

#End Region



End Class
