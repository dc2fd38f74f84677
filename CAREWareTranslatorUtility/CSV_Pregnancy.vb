''' <summary>
''' Holds one pregnancy record for the exp_pregnancy table, keyed by its prg_pk column. The key is
''' set once by the constructor and read back through the base class's read-only PK, while the
''' client link and the delete flag stay in the base. Dates start at DateTime.MinValue, Visits at
''' Integer.MinValue, text at "" and flags at False until a setter runs.
''' </summary>
<Serializable()>
Public Class CSV_Pregnancy
	Inherits CSV_RecordType

	Private mEstimatedConceptionDate As DateTime = DateTime.MinValue
	Private mCareDate As DateTime = DateTime.MinValue
	''' <summary>
	''' Starting at Integer.MinValue rather than 0 keeps an untouched count apart from a recorded
	''' zero visits.
	''' </summary>
	Private mVisits As Integer = Integer.MinValue
	''' <summary>
	''' The three ART flags start False, so an unset flag reads the same as a recorded False.
	''' </summary>
	Private mArtCounseled As Boolean = False
	Private mArtOffered As Boolean = False
	Private mArtTaken As Boolean = False
	Private mArtDate As DateTime = DateTime.MinValue
	Private mOutcome As String = ""
	Private mDeliveryDate As DateTime = DateTime.MinValue
	Private mNewbornStatus As String = ""

	''' <summary>
	''' Builds a new list on each call, so a caller that edits it does not change later results. The
	''' single entry matches the EstimatedConceptionDate property name character for character.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"EstimatedConceptionDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_pregnancy"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "prg_pk"
	End Function

	''' <summary>
	''' This is the only constructor, and PK has no setter, so the key can only be given here.
	''' </summary>
	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property EstimatedConceptionDate As DateTime
		Get
			Return mEstimatedConceptionDate
		End Get
		Set(value As DateTime)
			mEstimatedConceptionDate = value
		End Set
	End Property

	Public Property CareDate As DateTime
		Get
			Return mCareDate
		End Get
		Set(value As DateTime)
			mCareDate = value
		End Set
	End Property

	Public Property Visits As Integer
		Get
			Return mVisits
		End Get
		Set(value As Integer)
			mVisits = value
		End Set
	End Property

	Public Property ArtCounseled As Boolean
		Get
			Return mArtCounseled
		End Get
		Set(value As Boolean)
			mArtCounseled = value
		End Set
	End Property

	Public Property ArtOffered As Boolean
		Get
			Return mArtOffered
		End Get
		Set(value As Boolean)
			mArtOffered = value
		End Set
	End Property

	Public Property ArtTaken As Boolean
		Get
			Return mArtTaken
		End Get
		Set(value As Boolean)
			mArtTaken = value
		End Set
	End Property

	Public Property ArtDate As DateTime
		Get
			Return mArtDate
		End Get
		Set(value As DateTime)
			mArtDate = value
		End Set
	End Property

	Public Property Outcome As String
		Get
			Return mOutcome
		End Get
		Set(value As String)
			mOutcome = value
		End Set
	End Property

	Public Property DeliveryDate As DateTime
		Get
			Return mDeliveryDate
		End Get
		Set(value As DateTime)
			mDeliveryDate = value
		End Set
	End Property

	Public Property NewbornStatus As String
		Get
			Return mNewbornStatus
		End Get
		Set(value As String)
			mNewbornStatus = value
		End Set
	End Property

End Class
