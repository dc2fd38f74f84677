''' <summary>
''' Builds one field from several columns. MergeValue lists column positions separated by commas,
''' and SetValue joins the non-empty, non-NULL cells at those positions with single spaces. The
''' result is cut to MaxLength and stored as in the base class. SetValue does not read the single
''' ElementArrayPosition.
''' </summary>
Public Class CSVMergeDataNibbler
    Inherits CSVDataNibbler

#Region "-------------------------------------------Variables------------------------------------------"
    Protected mMergeValue As String = ""
#End Region

#Region "-----------------------------------------Constructors----------------------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pMergeValue As String, _
                   ByVal pRecNum As String)
        MyBase.New(pTableName, pPropertyName, pDataType, pElementArrayPosition, pMaxLength, pUserRequired, pRecNum)
        mMergeValue = pMergeValue
    End Sub
#End Region

#Region "-------------------------------------------Properties-----------------------------------------"
    Public Property MergeValue() As String
        Get
            Return mMergeValue
        End Get
        Set(ByVal value As String)
            mMergeValue = value
        End Set
    End Property
#End Region

#Region "-----------------------------------------Methods----------------------------------------"

    Public Overrides Sub SetValue(ByVal parsedArray As System.Array, ByVal csvObject As CSV_RecordType)

        Dim val As String = ""
        ' For MergeValue "2, 5" and a row with "Ann" at 2 and "Lee" at 5, the result is "Ann Lee";
        ' if position 5 held "NULL", it would be just "Ann".
        Dim ary() As String = MergeValue.Split(","c)
        For Each ep As String In ary
            ' Each entry is trimmed and converted implicitly to an integer, so a non-numeric entry
            ' throws here; positions beyond the row throw in GetValue.
            Dim pos As Integer = ep.Trim
            Dim columnValue As String = GetValue(parsedArray, pos)
            If columnValue <> "" AndAlso columnValue.ToUpper <> "NULL" Then
                If val = "" Then
                    val = columnValue
                Else
                    val &= " " & columnValue
                End If
            End If
        Next

        If val <> "" Then

            'adjust if value too long
            If MaxLength > 0 AndAlso val.Length > MaxLength Then val = val.Substring(0, MaxLength)

            'if obj has prop, then set it
            If ObjectHasProperty(csvObject, PropertyName) Then
                ' No DateTime check is made here; the joined text is passed as it is.
                CallByName(csvObject, PropertyName, CallType.Set, val)
            Else            'else if object does not have prop, assume dyna-rec
                'NOTE: GOING FORWARD: treat all new fields that do not fail this as dyna-fied data
                csvObject.AddValueGeneric(PropertyName, val, DataType)

            End If

        End If

    End Sub

#End Region

End Class
