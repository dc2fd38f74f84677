''' <summary>
''' Holds one immunization row from CSV input, with the key in the inherited mPK and the overrides
''' naming the table, the key column and the required properties. ImmunizationCode and
''' ImmunizationLabel are stored in mDefinitionCode and mDefinitionLabel. Every setter stores its
''' value unchanged.
''' </summary>
<Serializable()>
Public Class CSV_Immunization
	Inherits CSV_RecordType
	Private mDefinitionCode As String = ""
	Private mReceived As String = ""
	Private mImmunizationDate As DateTime = DateTime.MinValue
	Private mImmunity As String = ""
	Private mDefinitionLabel As String = ""

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' These names match the properties ImmunizationCode and ImmunizationDate, not the fields
		' mDefinitionCode and mImmunizationDate, so renaming either property means updating this
		' list.
		Lst.AddRange({"ImmunizationCode", "ImmunizationDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_immunization"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "imm_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property ImmunizationCode As String
		Get
			Return mDefinitionCode
		End Get
		Set(value As String)
			mDefinitionCode = value
		End Set
	End Property

	Public Property Received As String
		Get
			Return mReceived
		End Get
		Set(value As String)
			mReceived = value
		End Set
	End Property

	''' <summary>
	''' An unset date stays at DateTime.MinValue.
	''' </summary>
	Public Property ImmunizationDate As DateTime
		Get
			Return mImmunizationDate
		End Get
		Set(value As DateTime)
			mImmunizationDate = value
		End Set
	End Property

	Public Property Immunity As String
		Get
			Return mImmunity
		End Get
		Set(value As String)
			mImmunity = value
		End Set
	End Property

	Public Property ImmunizationLabel As String
		Get
			Return mDefinitionLabel
		End Get
		Set(value As String)
			mDefinitionLabel = value
		End Set
	End Property

End Class
