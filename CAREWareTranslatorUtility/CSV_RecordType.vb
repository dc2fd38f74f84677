''' <summary>
''' Base of every CSV_* record. A value for a field that has no property of its own is kept by
''' name in the generic values. Every public property holds a value, because each one becomes a
''' spec row typed by that value.
''' </summary>
<Serializable()> Public MustInherit Class CSV_RecordType

	Protected mPK As String = ""
	Private mClientFK As String = ""
	Private mIsDelete As Boolean = False
	Private mValues As Dictionary(Of String, Object)

	Public ReadOnly Property PK() As String
		Get
			Return mPK
		End Get
	End Property

	Public Property ClientFK As String
		Get
			Return mClientFK
		End Get
		Set(value As String)
			mClientFK = value
		End Set
	End Property

	Public Property isDelete As Boolean
		Get
			Return mIsDelete
		End Get
		Set(value As Boolean)
			mIsDelete = value
		End Set
	End Property

	Public MustOverride Function TableName() As String
	Public MustOverride Function PKFieldName() As String
	Public MustOverride Function RequiredProperties() As List(Of String)

	''' <summary>
	''' Not a public property, so it never becomes a spec row.
	''' </summary>
	Friend ReadOnly Property GenericValues() As Dictionary(Of String, Object)
		Get
			If IsNothing(mValues) Then mValues = New Dictionary(Of String, Object)
			Return mValues
		End Get
	End Property

	''' <summary>
	''' The value is converted to the mapped type. A field set twice keeps the last value.
	''' </summary>
	Public Sub AddValueGeneric(ByVal pName As String, ByVal pValue As Object, ByVal pType As CSVDataNibbler.DataType_)
		Select Case pType
			Case CSVDataNibbler.DataType_.Integer_
				GenericValues(pName) = nzInt(pValue)
			Case CSVDataNibbler.DataType_.Double_
				GenericValues(pName) = nzDbl(pValue)
			Case CSVDataNibbler.DataType_.Date_
				GenericValues(pName) = nzDate(pValue)
			Case CSVDataNibbler.DataType_.Boolean_
				GenericValues(pName) = nzBool(pValue)
			Case Else
				GenericValues(pName) = nzStr(pValue)
		End Select
	End Sub

	''' <summary>
	''' Nothing when no generic value was added.
	''' </summary>
	Public Function GetValuesGeneric() As Dictionary(Of String, Object)
		Return mValues
	End Function

End Class
