''' <summary>
''' Holds one eligibility row for export: a date, a yes/no code and label, a custom eligibility code
''' and label, a funding source code and label, and a comment, keyed by the primary key stored in
''' the inherited mPK. RequiredProperties names the date, the yes/no code and the funding source
''' code. The labels, the custom fields and the comment are not listed.
''' </summary>
<Serializable()>
Public Class CSV_Eligibility
	Inherits CSV_RecordType

	Private mEligibilityDate As DateTime = DateTime.MinValue
	''' <summary>
	''' Code and label are held separately, and setting one never changes the other. An import that
	''' fills only the code leaves the label empty.
	''' </summary>
	Private mYesNoCode As String = ""
	Private mYesNoLabel As String = ""
	''' <summary>
	''' The custom code and label pair is split the same way as the yes/no and funding source pairs,
	''' and both parts start empty.
	''' </summary>
	Private mEligibilityCustomCode As String = ""
	Private mEligibilityCustomLabel As String = ""
	Private mComment As String = ""
	Private mFundingSourceCode As String = ""
	''' <summary>
	''' Funding source is split into code and label, and each defaults to an empty string.
	''' </summary>
	Private mfundingSourceLabel As String = ""

	Public Overrides Function PKFieldName() As String
		Return "elg_pk"
	End Function

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' Each name matches a property of this class. The fields all begin with m and would not
		' match.
		Lst.AddRange({"EligibilityDate", "YesNoCode", "FundingSourceCode"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_eligibility"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property EligibilityDate As DateTime
		Get
			Return mEligibilityDate
		End Get
		Set(value As DateTime)
			mEligibilityDate = value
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

	Public Property EligibilityCustomCode As String
		Get
			Return mEligibilityCustomCode
		End Get
		Set(value As String)
			mEligibilityCustomCode = value
		End Set
	End Property

	Public Property EligibilityCustomLabel As String
		Get
			Return mEligibilityCustomLabel
		End Get
		Set(value As String)
			mEligibilityCustomLabel = value
		End Set
	End Property

	Public Property YesNoCode As String
		Get
			Return mYesNoCode
		End Get
		Set(value As String)
			mYesNoCode = value
		End Set
	End Property

	Public Property YesNoLabel As String
		Get
			Return mYesNoLabel
		End Get
		Set(value As String)
			mYesNoLabel = value
		End Set
	End Property

	Public Property FundingSourceCode As String
		Get
			Return mFundingSourceCode
		End Get
		Set(value As String)
			mFundingSourceCode = value
		End Set
	End Property

	''' <summary>
	''' The getter and setter use mfundingSourceLabel, whose lower-case f differs from the other
	''' fields. VB identifiers ignore case, so this is the same field either way.
	''' </summary>
	Public Property FundingSourceLabel As String
		Get
			Return mfundingSourceLabel
		End Get
		Set(value As String)
			mfundingSourceLabel = value
		End Set
	End Property

End Class
