''' <summary>
''' Holds one medication row for export: a medication code and label, start and end dates,
''' frequency, indication, prophylaxis, discontinue reason, units, strength, a comment and an ARV
''' count, keyed by the primary key stored in the inherited mPK. Strings start empty, while numbers
''' and dates start at their type's MinValue, so for those an unset value differs from zero.
''' RequiredProperties names only the code and the start date.
''' </summary>
<Serializable()>
Public Class CSV_Medication
	Inherits CSV_RecordType

	Private mAvailableMedCode As String = ""
	''' <summary>
	''' Units and strength start at Double.MinValue and ARVCount at Integer.MinValue, so 0 stays a
	''' real value.
	''' </summary>
	Private mUnits As Double = Double.MinValue
	Private mStrength As Double = Double.MinValue
	''' <summary>
	''' Frequency is stored as a string rather than a number, so it is kept exactly as set, with no
	''' parsing.
	''' </summary>
	Private mFrequency As String = ""
	Private mStartDate As DateTime = DateTime.MinValue
	''' <summary>
	''' The end date is not required, so a medication with no end date keeps DateTime.MinValue,
	''' which sorts before any real start date.
	''' </summary>
	Private mEndDate As DateTime = DateTime.MinValue
	Private mIndication As String = ""
	Private mProphylaxis As String = ""
	Private mDiscontinueReason As String = ""
	Private mComment As String = ""
	Private mAvailableMedLabel As String = ""
	''' <summary>
	''' ARVCount is an Integer, so its unset marker is Integer.MinValue, -2147483648. A count of 0
	''' is stored and returned as 0.
	''' </summary>
	Private mARVCount As Integer = Integer.MinValue

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' MedicationCode is backed by mAvailableMedCode, and this list follows the property name.
		Lst.AddRange({"MedicationCode", "StartDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_medication"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "mdc_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property MedicationCode As String
		Get
			Return mAvailableMedCode
		End Get
		Set(value As String)
			mAvailableMedCode = value
		End Set
	End Property

	''' <summary>
	''' MedicationLabel reads mAvailableMedLabel. The label is kept apart from the code, and neither
	''' setter changes the other.
	''' </summary>
	Public Property MedicationLabel As String
		Get
			Return mAvailableMedLabel
		End Get
		Set(value As String)
			mAvailableMedLabel = value
		End Set
	End Property

	Public Property StartDate As DateTime
		Get
			Return mStartDate
		End Get
		Set(value As DateTime)
			mStartDate = value
		End Set
	End Property

	Public Property EndDate As DateTime
		Get
			Return mEndDate
		End Get
		Set(value As DateTime)
			mEndDate = value
		End Set
	End Property

	Public Property Frequency As String
		Get
			Return mFrequency
		End Get
		Set(value As String)
			mFrequency = value
		End Set
	End Property

	Public Property Indication As String
		Get
			Return mIndication
		End Get
		Set(value As String)
			mIndication = value
		End Set
	End Property

	Public Property Prophylaxis As String
		Get
			Return mProphylaxis
		End Get
		Set(value As String)
			mProphylaxis = value
		End Set
	End Property

	Public Property DiscontinueReason As String
		Get
			Return mDiscontinueReason
		End Get
		Set(value As String)
			mDiscontinueReason = value
		End Set
	End Property

	''' <summary>
	''' Units and Strength are Doubles, so fractional values such as 0.5 are kept as given.
	''' </summary>
	Public Property Units As Double
		Get
			Return mUnits
		End Get
		Set(value As Double)
			mUnits = value
		End Set
	End Property

	Public Property Strength As Double
		Get
			Return mStrength
		End Get
		Set(value As Double)
			mStrength = value
		End Set
	End Property

	Public Property Comment As String
		Get
			Return mComment
		End Get
		Set(value As String)
			mComment = value
		End Set
	End Property

	Public Property ARVCount As Integer
		Get
			Return mARVCount
		End Get
		Set(value As Integer)
			mARVCount = value
		End Set
	End Property

End Class
