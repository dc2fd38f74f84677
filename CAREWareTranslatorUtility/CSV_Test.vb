''' <summary>
''' Holds one test record for the exp_test table, keyed by tst_pk through the constructor.
''' TestDefinition and TestDate are the required names. Every field except TestDate is text, and it
''' starts at "" until a setter runs.
''' </summary>
<Serializable()>
Public Class CSV_Test
	Inherits CSV_RecordType

	Private mTestDefinition As String = ""
	Private mTestDate As DateTime = DateTime.MinValue
	Private mComment As String = ""
	''' <summary>
	''' Result and Titer are kept as text, so numeric readings pass through without parsing and no
	''' number format is enforced here.
	''' </summary>
	Private mResult As String = ""
	Private mTiter As String = ""
	Private mTestLabel As String = ""
	Private mTestAction As String = ""
	Private mTestActionLabel As String = ""

	''' <summary>
	''' A new list on each call. The names match the TestDefinition and TestDate properties exactly.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"TestDefinition", "TestDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_test"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "tst_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property TestDefinition As String
		Get
			Return mTestDefinition
		End Get
		Set(value As String)
			mTestDefinition = value
		End Set
	End Property

	Public Property TestDate As DateTime
		Get
			Return mTestDate
		End Get
		Set(value As DateTime)
			mTestDate = value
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

	Public Property Result As String
		Get
			Return mResult
		End Get
		Set(value As String)
			mResult = value
		End Set
	End Property

	Public Property Titer As String
		Get
			Return mTiter
		End Get
		Set(value As String)
			mTiter = value
		End Set
	End Property

	Public Property TestLabel As String
		Get
			Return mTestLabel
		End Get
		Set(value As String)
			mTestLabel = value
		End Set
	End Property

	Public Property TestAction As String
		Get
			Return mTestAction
		End Get
		Set(value As String)
			mTestAction = value
		End Set
	End Property

	Public Property TestActionLabel As String
		Get
			Return mTestActionLabel
		End Get
		Set(value As String)
			mTestActionLabel = value
		End Set
	End Property

End Class
