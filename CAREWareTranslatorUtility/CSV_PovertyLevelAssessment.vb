''' <summary>
''' Holds one poverty level assessment row for export: household income as a Double, household size
''' as an Integer and an assessment date, keyed by the primary key stored in the inherited mPK. All
''' three values are listed as required, and each starts at its type's MinValue.
''' </summary>
<Serializable()>
Public Class CSV_PovertyLevelAssessment
	Inherits CSV_RecordType

	Private mHouseholdIncome As Double = Double.MinValue
	''' <summary>
	''' An unset size reads -2147483648, which is Integer.MinValue, while a size of 0 set on purpose
	''' stays 0.
	''' </summary>
	Private mHouseholdSize As Integer = Integer.MinValue
	Private mAssessmentDate As DateTime = DateTime.MinValue

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' Income and size are numeric, so no empty string marks them missing. Only their MinValue
		' defaults show they were never set.
		Lst.AddRange({"HouseholdIncome", "HouseholdSize", "PovAssessmentDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_poverty_level_assessment"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "pvr_lv_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property HouseholdIncome As Double
		Get
			Return mHouseholdIncome
		End Get
		Set(value As Double)
			mHouseholdIncome = value
		End Set
	End Property

	Public Property HouseholdSize As Integer
		Get
			Return mHouseholdSize
		End Get
		Set(value As Integer)
			mHouseholdSize = value
		End Set
	End Property

	Public Property PovAssessmentDate As DateTime
		Get
			Return mAssessmentDate
		End Get
		Set(value As DateTime)
			mAssessmentDate = value
		End Set
	End Property

End Class
