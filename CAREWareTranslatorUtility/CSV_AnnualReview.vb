''' <summary>
''' Holds one annual review row read from CSV input as typed, changeable fields, with the primary
''' key kept in mPK, which is inherited from CSV_RecordType and set by the constructor. Apart from
''' Year, every property passes its value straight to and from its backing field with no checks or
''' conversion. The three overrides give the record's metadata: a table name, a primary key column
''' name, and the names of required properties, here only Year. Numbers start at their type's
''' MinValue and strings at empty text, so an unset value stays distinct from a real zero. Because
''' the class is Serializable, its private fields make up its serialized state.
''' </summary>
<Serializable()>
Public Class CSV_AnnualReview
	Inherits CSV_RecordType

	Private mClientImportFK As String = ""
    Private mYear As String = ""
    ''' <summary>
    ''' Integer.MinValue rather than 0 keeps a household size that was never assigned apart from a
    ''' stated size of 0; HouseholdIncome uses Double.MinValue for the same reason.
    ''' </summary>
    Private mHouseholdSize As Integer = Integer.MinValue
	Private mHouseholdIncome As Double = Double.MinValue
	Private mHousingArrangement As String = ""
	Private mInsuranceType As String = ""
	Private mMedicalCare As String = ""
	Private mSubstanceHistoryQ1 As String = ""
	Private mSubstanceHistoryQ2 As String = ""
	Private mSubstanceHistoryQ3 As String = ""
	Private mSubstanceHistoryQ4 As String = ""
	Private mSubstanceTreatmentQ1 As String = ""
	Private mSubstanceTreatmentQ2 As String = ""
	Private mSubstanceTreatmentQ3 As String = ""
	Private mSubstanceTreatmentQ4 As String = ""
	Private mMentalHistoryQ1 As String = ""
	Private mMentalHistoryQ2 As String = ""
	Private mMentalHistoryQ3 As String = ""
	Private mMentalHistoryQ4 As String = ""
	Private mMentalTreatmentQ1 As String = ""
	Private mMentalTreatmentQ2 As String = ""
	Private mMentalTreatmentQ3 As String = ""
	Private mMentalTreatmentQ4 As String = ""
	''' <summary>
	''' The seven insurance flags below are independent Booleans: no setter clears the others, so
	''' several can be True at once, and their False default cannot be told apart from an explicit
	''' False.
	''' </summary>
	Private mPrivateInsurance As Boolean = False
	Private mMedicareInsurance As Boolean = False
	Private mMedicaidInsurance As Boolean = False
	Private mOtherPublicInsurance As Boolean = False
	Private mNoInsurance As Boolean = False
	Private mOtherInsurance As Boolean = False
	Private mUnknownInsurance As Boolean = False
	''' <summary>
	''' The property over this field is named OtherInsuranceSpecify, not after the field, so search
	''' by the property name when tracing where it is read or set.
	''' </summary>
	Private mOtherSpecifyInsurance As String = ""
	Private mMentalHealthScreening As String = ""
	Private mSubstanceAbuseScreening As String = ""
	''' <summary>
	''' Exposed through the Boolean property HIVCounseled, whose name differs from this field's.
	''' </summary>
	Private mHIVCounseledYesNo As Boolean = False
	Private mCounseledBy As String = ""

	''' <summary>
	''' The entries are property names as plain strings, so "Year" must match the Year property
	''' exactly and renaming that property means updating this list. A new list is built on each
	''' call, so a caller that changes the result does not affect later calls.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"Year"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_annual_review"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "ann_rv_pk"
	End Function

	''' <summary>
	''' This is the only constructor, so every instance gets its key when it is created; it is
	''' stored in the inherited mPK because the class declares no key field of its own.
	''' </summary>
	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

    Public Property Year As String
        Get
            Return mYear
        End Get
        Set(value As String)
            ' Text longer than four characters is treated as a full date and cut down to its year:
            ' "03/15/2019" parses and stores "2019". The setter reads value.Length before anything
            ' else, so it expects a non-Nothing string.
            If value.Length > 4 Then
                'Try to convert it
                Try
                    ' DateTime.Parse follows the current culture. Where day and month order is
                    ' ambiguous, the year comes out the same either way, but a format that the
                    ' culture rejects goes to the Catch.
                    mYear = DateTime.Parse(value).Year.ToString
                Catch ex As Exception
                    ' Long text that will not parse, such as "unknown", is kept as it is rather
                    ' than rejected, so Year can hold more than four characters.
                    mYear = value
                End Try

            Else
                ' Four characters or fewer are stored with no check that they are digits, so
                ' "2019", "19" and "" all pass through unchanged.
                mYear = value
            End If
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

	Public Property HouseholdIncome As Double
		Get
			Return mHouseholdIncome
		End Get
		Set(value As Double)
			mHouseholdIncome = value
		End Set
	End Property

	Public Property HousingArrangement As String
		Get
			Return mHousingArrangement
		End Get
		Set(value As String)
			mHousingArrangement = value
		End Set
	End Property

	Public Property InsuranceType As String
		Get
			Return mInsuranceType
		End Get
		Set(value As String)
			mInsuranceType = value
		End Set
	End Property

	Public Property MedicalCare As String
		Get
			Return mMedicalCare
		End Get
		Set(value As String)
			mMedicalCare = value
		End Set
	End Property

	''' <summary>
	''' SubstanceHistory, SubstanceTreatment, MentalHistory and MentalTreatment each have Q1 to Q4
	''' versions, giving sixteen separate free-text slots; none is checked or tied to another.
	''' </summary>
	Public Property SubstanceHistoryQ1 As String
		Get
			Return mSubstanceHistoryQ1
		End Get
		Set(value As String)
			mSubstanceHistoryQ1 = value
		End Set
	End Property

	Public Property SubstanceHistoryQ2 As String
		Get
			Return mSubstanceHistoryQ2
		End Get
		Set(value As String)
			mSubstanceHistoryQ2 = value
		End Set
	End Property

	Public Property SubstanceHistoryQ3 As String
		Get
			Return mSubstanceHistoryQ3
		End Get
		Set(value As String)
			mSubstanceHistoryQ3 = value
		End Set
	End Property

	Public Property SubstanceHistoryQ4 As String
		Get
			Return mSubstanceHistoryQ4
		End Get
		Set(value As String)
			mSubstanceHistoryQ4 = value
		End Set
	End Property

	Public Property SubstanceTreatmentQ1 As String
		Get
			Return mSubstanceTreatmentQ1
		End Get
		Set(value As String)
			mSubstanceTreatmentQ1 = value
		End Set
	End Property

	Public Property SubstanceTreatmentQ2 As String
		Get
			Return mSubstanceTreatmentQ2
		End Get
		Set(value As String)
			mSubstanceTreatmentQ2 = value
		End Set
	End Property

	Public Property SubstanceTreatmentQ3 As String
		Get
			Return mSubstanceTreatmentQ3
		End Get
		Set(value As String)
			mSubstanceTreatmentQ3 = value
		End Set
	End Property

	Public Property SubstanceTreatmentQ4 As String
		Get
			Return mSubstanceTreatmentQ4
		End Get
		Set(value As String)
			mSubstanceTreatmentQ4 = value
		End Set
	End Property

	Public Property MentalHistoryQ1 As String
		Get
			Return mMentalHistoryQ1
		End Get
		Set(value As String)
			mMentalHistoryQ1 = value
		End Set
	End Property

	Public Property MentalHistoryQ2 As String
		Get
			Return mMentalHistoryQ2
		End Get
		Set(value As String)
			mMentalHistoryQ2 = value
		End Set
	End Property

	Public Property MentalHistoryQ3 As String
		Get
			Return mMentalHistoryQ3
		End Get
		Set(value As String)
			mMentalHistoryQ3 = value
		End Set
	End Property

	Public Property MentalHistoryQ4 As String
		Get
			Return mMentalHistoryQ4
		End Get
		Set(value As String)
			mMentalHistoryQ4 = value
		End Set
	End Property

	Public Property MentalTreatmentQ1 As String
		Get
			Return mMentalTreatmentQ1
		End Get
		Set(value As String)
			mMentalTreatmentQ1 = value
		End Set
	End Property

	Public Property MentalTreatmentQ2 As String
		Get
			Return mMentalTreatmentQ2
		End Get
		Set(value As String)
			mMentalTreatmentQ2 = value
		End Set
	End Property

	Public Property MentalTreatmentQ3 As String
		Get
			Return mMentalTreatmentQ3
		End Get
		Set(value As String)
			mMentalTreatmentQ3 = value
		End Set
	End Property

	Public Property MentalTreatmentQ4 As String
		Get
			Return mMentalTreatmentQ4
		End Get
		Set(value As String)
			mMentalTreatmentQ4 = value
		End Set
	End Property

	Public Property PrivateInsurance As Boolean
		Get
			Return mPrivateInsurance
		End Get
		Set(value As Boolean)
			mPrivateInsurance = value
		End Set
	End Property

	Public Property MedicareInsurance As Boolean
		Get
			Return mMedicareInsurance
		End Get
		Set(value As Boolean)
			mMedicareInsurance = value
		End Set
	End Property

	Public Property MedicaidInsurance As Boolean
		Get
			Return mMedicaidInsurance
		End Get
		Set(value As Boolean)
			mMedicaidInsurance = value
		End Set
	End Property

	Public Property OtherPublicInsurance As Boolean
		Get
			Return mOtherPublicInsurance
		End Get
		Set(value As Boolean)
			mOtherPublicInsurance = value
		End Set
	End Property

	Public Property NoInsurance As Boolean
		Get
			Return mNoInsurance
		End Get
		Set(value As Boolean)
			mNoInsurance = value
		End Set
	End Property

	Public Property OtherInsurance As Boolean
		Get
			Return mOtherInsurance
		End Get
		Set(value As Boolean)
			mOtherInsurance = value
		End Set
	End Property

	Public Property UnknownInsurance As Boolean
		Get
			Return mUnknownInsurance
		End Get
		Set(value As Boolean)
			mUnknownInsurance = value
		End Set
	End Property

	Public Property OtherInsuranceSpecify As String
		Get
			Return mOtherSpecifyInsurance
		End Get
		Set(value As String)
			mOtherSpecifyInsurance = value
		End Set
	End Property

	Public Property MentalHealthScreening As String
		Get
			Return mMentalHealthScreening
		End Get
		Set(value As String)
			mMentalHealthScreening = value
		End Set
	End Property

	Public Property SubstanceAbuseScreening As String
		Get
			Return mSubstanceAbuseScreening
		End Get
		Set(value As String)
			mSubstanceAbuseScreening = value
		End Set
	End Property

	Public Property HIVCounseled As Boolean
		Get
			Return mHIVCounseledYesNo
		End Get
		Set(value As Boolean)
			mHIVCounseledYesNo = value
		End Set
	End Property

	Public Property CounseledBy As String
		Get
			Return mCounseledBy
		End Get
		Set(value As String)
			mCounseledBy = value
		End Set
	End Property

End Class
