''' <summary>
''' Holds one referral record for the exp_referral table, keyed by rfr_pk, with the key set once
''' through the constructor. The ReferredTo, ReferralClass, ServiceCategory and Status fields each
''' come as a code with its own separate label text, and each half is set by its own property. Both
''' dates start at DateTime.MinValue and every text field starts at "" until a setter runs.
''' </summary>
<Serializable()>
Public Class CSV_Referral
	Inherits CSV_RecordType

	Private mReferredToCode As String = ""
	Private mServiceCategoryCode As String = ""
	''' <summary>
	''' DateReferred is required, yet it starts at DateTime.MinValue like the optional DateReceived,
	''' so the default alone does not show whether it was filled.
	''' </summary>
	Private mDateReferred As DateTime = DateTime.MinValue
	Private mStatus As String = ""
	Private mDateReceived As DateTime = DateTime.MinValue
	Private mReferralClassCode As String = ""
	Private mComment As String = ""
	Private mReferredToLabel As String = ""
	Private mReferralClassLabel As String = ""
	Private mServiceCategorylabel As String = ""
	Private mStatusLabel As String = ""

	''' <summary>
	''' A fresh list on each call. The two names match the ReferredToCode and DateReferred
	''' properties character for character.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"ReferredToCode", "DateReferred"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_referral"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "rfr_pk"
	End Function

	''' <summary>
	''' The only constructor, so a referral cannot be created without its key.
	''' </summary>
	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property ReferredToCode As String
		Get
			Return mReferredToCode
		End Get
		Set(value As String)
			mReferredToCode = value
		End Set
	End Property

	Public Property ServiceCategoryCode As String
		Get
			Return mServiceCategoryCode
		End Get
		Set(value As String)
			mServiceCategoryCode = value
		End Set
	End Property

	Public Property DateReferred As DateTime
		Get
			Return mDateReferred
		End Get
		Set(value As DateTime)
			mDateReferred = value
		End Set
	End Property

	Public Property Status As String
		Get
			Return mStatus
		End Get
		Set(value As String)
			mStatus = value
		End Set
	End Property

	Public Property DateReceived As DateTime
		Get
			Return mDateReceived
		End Get
		Set(value As DateTime)
			mDateReceived = value
		End Set
	End Property

	Public Property ReferralClassCode As String
		Get
			Return mReferralClassCode
		End Get
		Set(value As String)
			mReferralClassCode = value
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

	Public Property ReferredToLabel As String
		Get
			Return mReferredToLabel
		End Get
		Set(value As String)
			mReferredToLabel = value
		End Set
	End Property

	Public Property ReferralClassLabel As String
		Get
			Return mReferralClassLabel
		End Get
		Set(value As String)
			mReferralClassLabel = value
		End Set
	End Property

	''' <summary>
	''' Spelled with a lower-case l, unlike the other Label properties, so code that names it in a
	''' string has to use this spelling.
	''' </summary>
	Public Property ServiceCategorylabel As String
		Get
			Return mServiceCategorylabel
		End Get
		Set(value As String)
			mServiceCategorylabel = value
		End Set
	End Property

	Public Property StatusLabel As String
		Get
			Return mStatusLabel
		End Get
		Set(value As String)
			mStatusLabel = value
		End Set
	End Property

End Class
