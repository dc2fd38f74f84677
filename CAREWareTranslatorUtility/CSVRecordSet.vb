''' <summary>
''' Holds the records of one table together with the field name used as their key. Add rejects a
''' record whose TableName differs, ignoring case. GetRecord finds a record by scanning each
''' record's GenericValues for a matching key value. Equality is judged by table name alone.
''' </summary>
<Serializable()> Public Class CSVRecordSet

#Region "----------------------------Constructor-------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPKFieldName As String)
        mTableName = pTableName
        mPKFieldName = pPKFieldName
    End Sub
    Public Sub Add(ByVal pRecord As CSV_RecordType)

        'verifiy that it has correct tablename
        If pRecord.TableName.ToUpper <> TableName.ToUpper Then _
            Throw New Exception("Record.Tablename('" & pRecord.TableName & "') <> Me.TableName('" & TableName & "')")

        'add
        Records.Add(pRecord)

    End Sub
#End Region

#Region "----------------------------Member Variables---------------------------"
    Private mTableName As String
    Private mPKFieldName As String
    Private mRecordList As List(Of CSV_RecordType)

#End Region

#Region "----------------------------Properties---------------------------"
    ''' <summary>
    ''' All records must be of this table type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TableName() As String
        Get
            Return mTableName
        End Get
    End Property
    Public ReadOnly Property PKFieldName() As String
        Get
            Return mPKFieldName
        End Get
    End Property
    Public Property Records() As List(Of CSV_RecordType)
        Get
            ' Lazy creation keeps Records usable even after the setter is given Nothing.
            If IsNothing(mRecordList) Then mRecordList = New List(Of CSV_RecordType)
            Return mRecordList
        End Get
        Set(ByVal value As List(Of CSV_RecordType))
            mRecordList = value
        End Set
    End Property
    Public ReadOnly Property RecordCount() As Integer
        Get
            Return Records.Count
        End Get
    End Property

#End Region

#Region "----------------------------Methods---------------------------"
    Public Function GetRecord(ByVal PKValue As String) As CSV_RecordType
        For Each rec As CSV_RecordType In Records
            ' A linear scan with case-sensitive text comparison; a record lacking the key field
            ' throws, and the first match wins if keys repeat.
            If rec.GenericValues(PKFieldName).ToString = PKValue Then
                Return rec
            End If
        Next
        ' No match returns Nothing, so callers must check for it.
        Return Nothing
    End Function
    Public Function GetRecordAtIndex(ByVal pIndex As Integer) As CSV_RecordType
        ' An index outside 0 to RecordCount - 1 throws.
        Return Records(pIndex)
    End Function

    Public Function IndexOf(ByVal rec As CSV_RecordType) As Integer
        Return Records.IndexOf(rec)
    End Function

#End Region

    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If

        Dim r As CSVRecordSet = CType(obj, CSVRecordSet)

        ' Unlike Add, this comparison is case-sensitive, and the key field and records are
        ' ignored.
        Return (TableName = r.TableName)

    End Function
End Class
