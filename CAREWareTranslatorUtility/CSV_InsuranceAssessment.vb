''' <summary>
''' Holds one insurance assessment row for export: a date, a primary insurance code and label, a
''' free-text other-insurance name, eleven insurance type flags and two further Boolean flags, keyed
''' by the primary key stored in the inherited mPK. Every property passes straight through to its
''' own private field, with no checks or derived values. RequiredProperties names the primary
''' insurance code and the date. None of the Boolean flags is listed, and each always holds True or
''' False, starting at False.
''' </summary>
<Serializable()>
Public Class CSV_InsuranceAssessment
	Inherits CSV_RecordType
	''' <summary>
	''' Stays DateTime.MinValue until InsAssessmentDate is assigned. On this value type that default
	''' is the only marker of an unset date.
	''' </summary>
	Private mAssessmentDate As DateTime = DateTime.MinValue
	''' <summary>
	''' The primary insurance code and label are stored apart, so setting the code leaves the label
	''' as it was, which is empty by default.
	''' </summary>
	Private mPrimaryInsuranceCode As String = ""
	Private mPrimaryInsuranceLabel As String = ""
	''' <summary>
	''' The type flags are independent Booleans that nothing here keeps consistent.
	''' InsuranceTypeMedicareAB or InsuranceTypeMedicareD can be True while InsuranceTypeMedicare is
	''' False, and InsuranceTypeNoInsurance can be True alongside other types.
	''' </summary>
	Private mInsuranceTypePrivate As Boolean = False
	Private mInsuranceTypeMedicare As Boolean = False
	Private mInsuranceTypeMedicaid As Boolean = False
	Private mInsuranceTypeOtherPublic As Boolean = False
	Private mInsuranceTypeNoInsurance As Boolean = False
	Private mInsuranceTypeOther As Boolean = False
	Private mInsuranceTypeUnknown As Boolean = False
	Private mInsuranceTypeMedicareAB As Boolean = False
	Private mInsuranceTypeMedicareD As Boolean = False
	''' <summary>
	''' The two private sub-flags, Individual and Employee, are likewise separate from
	''' InsuranceTypePrivate. Setting either of them to True leaves InsuranceTypePrivate at whatever
	''' value it already had.
	''' </summary>
	Private mInsuranceTypePrivateIndividual As Boolean = False
	Private mInsuranceTypePrivateEmployee As Boolean = False
	''' <summary>
	''' In CSV_AnnualReview, OtherInsurance is a Boolean flag, but here OtherInsurance holds the
	''' free-text name and the flag is InsuranceTypeOther.
	''' </summary>
	Private mOtherInsurance As String = ""
	''' <summary>
	''' FullLIS and HighRiskPool default to False, so an unset value and an explicit No cannot be
	''' told apart.
	''' </summary>
	Private mFullLIS As Boolean = False
	Private mHighRiskPool As Boolean = False

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' These strings are property names. The date property is InsAssessmentDate, not the
		' AssessmentDate its field suggests.
		Lst.AddRange({"PrimaryInsuranceCode", "InsAssessmentDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_insurance_assessment"
	End Function

	Public Overrides Function PKFieldName() As String
		' PKFieldName and TableName return constants, so every instance reports the same table and
		' key column whatever data it holds.
		Return "ins_as_pk"
	End Function

	''' <summary>
	''' Stores pPK as given in the inherited mPK. Every other field keeps its initializer value
	''' until a setter runs.
	''' </summary>
	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property InsAssessmentDate As DateTime
		Get
			Return mAssessmentDate
		End Get
		Set(value As DateTime)
			mAssessmentDate = value
		End Set
	End Property

	''' <summary>
	''' Listed as required, but its setter accepts any string, including an empty one, and nothing
	''' in this class rejects a missing code.
	''' </summary>
	Public Property PrimaryInsuranceCode As String
		Get
			Return mPrimaryInsuranceCode
		End Get
		Set(value As String)
			mPrimaryInsuranceCode = value
		End Set
	End Property

	Public Property PrimaryInsuranceLabel As String
		Get
			Return mPrimaryInsuranceLabel
		End Get
		Set(value As String)
			mPrimaryInsuranceLabel = value
		End Set
	End Property

	''' <summary>
	''' Holds free text. An empty string, the default, is what an unset name looks like.
	''' </summary>
	Public Property OtherInsurance As String
		Get
			Return mOtherInsurance
		End Get
		Set(value As String)
			mOtherInsurance = value
		End Set
	End Property

	Public Property InsuranceTypePrivate As Boolean
		Get
			Return mInsuranceTypePrivate
		End Get
		Set(value As Boolean)
			mInsuranceTypePrivate = value
		End Set
	End Property

	Public Property InsuranceTypeMedicare As Boolean
		Get
			Return mInsuranceTypeMedicare
		End Get
		Set(value As Boolean)
			mInsuranceTypeMedicare = value
		End Set
	End Property

	Public Property InsuranceTypeMedicaid As Boolean
		Get
			Return mInsuranceTypeMedicaid
		End Get
		Set(value As Boolean)
			mInsuranceTypeMedicaid = value
		End Set
	End Property

	Public Property InsuranceTypeOtherPublic As Boolean
		Get
			Return mInsuranceTypeOtherPublic
		End Get
		Set(value As Boolean)
			mInsuranceTypeOtherPublic = value
		End Set
	End Property

	Public Property InsuranceTypeNoInsurance As Boolean
		Get
			Return mInsuranceTypeNoInsurance
		End Get
		Set(value As Boolean)
			mInsuranceTypeNoInsurance = value
		End Set
	End Property

	Public Property InsuranceTypeOther As Boolean
		Get
			Return mInsuranceTypeOther
		End Get
		Set(value As Boolean)
			mInsuranceTypeOther = value
		End Set
	End Property

	Public Property InsuranceTypeUnknown As Boolean
		Get
			Return mInsuranceTypeUnknown
		End Get
		Set(value As Boolean)
			mInsuranceTypeUnknown = value
		End Set
	End Property

	Public Property InsuranceTypeMedicareAB As Boolean
		Get
			Return mInsuranceTypeMedicareAB
		End Get
		Set(value As Boolean)
			mInsuranceTypeMedicareAB = value
		End Set
	End Property

	Public Property InsuranceTypeMedicareD As Boolean
		Get
			Return mInsuranceTypeMedicareD
		End Get
		Set(value As Boolean)
			mInsuranceTypeMedicareD = value
		End Set
	End Property

	Public Property InsuranceTypePrivateIndividual As Boolean
		Get
			Return mInsuranceTypePrivateIndividual
		End Get
		Set(value As Boolean)
			mInsuranceTypePrivateIndividual = value
		End Set
	End Property

	Public Property InsuranceTypePrivateEmployee As Boolean
		Get
			Return mInsuranceTypePrivateEmployee
		End Get
		Set(value As Boolean)
			mInsuranceTypePrivateEmployee = value
		End Set
	End Property

	Public Property FullLIS As Boolean
		Get
			Return mFullLIS
		End Get
		Set(value As Boolean)
			mFullLIS = value
		End Set
	End Property

	Public Property HighRiskPool As Boolean
		Get
			Return mHighRiskPool
		End Get
		Set(value As Boolean)
			mHighRiskPool = value
		End Set
	End Property

End Class
