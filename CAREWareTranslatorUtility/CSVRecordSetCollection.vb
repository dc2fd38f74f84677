''' <summary>
''' Groups record sets by table name and record number. AddRecord creates a CSVRecordSet on the
''' first record for a pair and appends to it afterwards. GetRecordSet fetches by the same pair or
''' returns Nothing.
''' </summary>
<Serializable()> Public Class CSVRecordSetCollection

#Region "----------------------------Constructor-------------------------"
    Public Sub New()

    End Sub

#End Region

#Region "----------------------------Properties-----------------------------"
    Private mRecordSets As New Dictionary(Of String, CSVRecordSet)
    Public ReadOnly Property RecordSets() As List(Of CSVRecordSet)
        Get
            ' Builds a fresh list on each read, so adding to it does not change the collection.
            Dim rv As List(Of CSVRecordSet) = New List(Of CSVRecordSet)
            For Each rec As CSVRecordSet In mRecordSets.Values
                System.Diagnostics.Debug.WriteLine(rec.TableName, rec.Records, rec.RecordCount, rec.PKFieldName)
                rv.Add(rec)
            Next
            Return rv
        End Get
    End Property
#End Region

#Region "----------------------------Methods-----------------------------"
    Private Function key_name(ByVal tableName As String, ByVal recNum As String) As String
        ' Keys are lower-cased, so ("Client", "A1") and ("CLIENT", "a1") share the key
        ' "client,a1".
        Return String.Format("{0},{1}", tableName, recNum).ToLower
    End Function
    Public Function GetRecordSet(ByVal tableName As String, ByVal recNum As String) As CSVRecordSet
        If mRecordSets.ContainsKey(key_name(tableName, recNum)) Then
            Return mRecordSets.Item(key_name(tableName, recNum))
        Else
            Return Nothing 'empty recordset
        End If
    End Function

    Public Sub AddRecord(ByVal rec As CSV_RecordType, ByVal recNum As String)
        ' The new set takes its key field from the first record added for that pair.
        If Not mRecordSets.ContainsKey(key_name(rec.TableName, recNum)) Then _
            mRecordSets(key_name(rec.TableName, recNum)) = New CSVRecordSet(rec.TableName, rec.PKFieldName)
        Dim recordset As CSVRecordSet = GetRecordSet(rec.TableName, recNum)
        recordset.Add(rec)
    End Sub
    Public Sub ClearRecordSets()
        ' Replaces the dictionary rather than emptying it, so lists taken earlier from RecordSets
        ' keep their sets.
        mRecordSets = New Dictionary(Of String, CSVRecordSet)
    End Sub
#End Region

End Class
