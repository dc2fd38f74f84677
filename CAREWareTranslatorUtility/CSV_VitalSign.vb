''' <summary>
''' Holds one vital-sign reading for the exp_vital_sign table, keyed by vtl_sg_pk through the
''' constructor, with VitalName and VitalDate as the required names. The reading is kept as text.
''' </summary>
<Serializable()>
Public Class CSV_VitalSign
	Inherits CSV_RecordType

	Private mVitalDate As DateTime = DateTime.MinValue
	Private mVitalName As String = ""
	Private mValue As String = ""
	Private mNotes As String = ""

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"VitalName", "VitalDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_vital_sign"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "vtl_sg_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property VitalDate As DateTime
		Get
			Return mVitalDate
		End Get
		Set(value As DateTime)
			mVitalDate = value
		End Set
	End Property

	Public Property VitalName As String
		Get
			Return mVitalName
		End Get
		Set(value As String)
			mVitalName = value
		End Set
	End Property

	Public Property Value As String
		Get
			Return mValue
		End Get
		Set(value As String)
			' VB ignores case, so value here is the setter's parameter, which shadows the property
			' of the same name. mValue gets the incoming text.
			mValue = value
		End Set
	End Property

	Public Property Notes As String
		Get
			Return mNotes
		End Get
		Set(value As String)
			mNotes = value
		End Set
	End Property

End Class
