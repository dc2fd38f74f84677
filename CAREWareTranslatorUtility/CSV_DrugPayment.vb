''' <summary>
''' Holds one drug payment row from CSV input: drug code, date, amounts, and code and label pairs
''' for dispenser, insurance and funding. The key passed to the constructor goes into the inherited
''' mPK, and the overrides give the table name, the key column name and the required properties.
''' Every property stores its value as given, with no check or calculation across fields. Numeric
''' and date fields default to MinValue so that a blank input is not mistaken for zero.
''' </summary>
<Serializable()>
Public Class CSV_DrugPayment
	Inherits CSV_RecordType

	Private mNDC As String = ""
	Private mDrugPaymentDate As DateTime = DateTime.MinValue
	''' <summary>
	''' Quantity, Total, DispenseFee and Duration default to Double.MinValue, so code that sums or
	''' compares them has to treat that value as unset, not as a very large negative number.
	''' </summary>
	Private mQuantity As Double = Double.MinValue
	Private mUnitPrice As Double = Double.MinValue
	Private mTotal As Double = Double.MinValue
	Private mDispenserCode As String = ""
	Private mDispenserLabel As String = ""
	Private mInsuranceCode As String = ""
	Private mInsuranceLabel As String = ""
	Private mFundingCode As String = ""
	Private mFundingLabel As String = ""
	Private mDispenseFee As Double = Double.MinValue
	Private mDuration As Double = Double.MinValue
	Private mComments As String = ""

	Public Overrides Function TableName() As String
		Return "exp_drug_payment"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "drg_py_pk"
	End Function

	''' <summary>
	''' Only NDC is listed, so a row with no payment date or amounts still meets this requirement;
	''' DrugPaymentDate then stays at DateTime.MinValue.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"NDC"})
		Return Lst
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property NDC As String
		Get
			Return mNDC
		End Get
		Set(value As String)
			mNDC = value
		End Set
	End Property

	Public Property DrugPaymentDate As DateTime
		Get
			Return mDrugPaymentDate
		End Get
		Set(value As DateTime)
			mDrugPaymentDate = value
		End Set
	End Property

	Public Property Quantity As Double
		Get
			Return mQuantity
		End Get
		Set(value As Double)
			mQuantity = value
		End Set
	End Property

	''' <summary>
	''' Total is stored as supplied and is never worked out from Quantity, so a Quantity of 30 and a
	''' Total of 12.5 are kept exactly as given, even if they disagree.
	''' </summary>
	Public Property Total As Double
		Get
			Return mTotal
		End Get
		Set(value As Double)
			mTotal = value
		End Set
	End Property

	''' <summary>
	''' Each code property has a matching label property; the two are set separately and are never
	''' checked against each other.
	''' </summary>
	Public Property DispenserCode As String
		Get
			Return mDispenserCode
		End Get
		Set(value As String)
			mDispenserCode = value
		End Set
	End Property

	Public Property DispenserLabel As String
		Get
			Return mDispenserLabel
		End Get
		Set(value As String)
			mDispenserLabel = value
		End Set
	End Property

	Public Property InsuranceCode As String
		Get
			Return mInsuranceCode
		End Get
		Set(value As String)
			mInsuranceCode = value
		End Set
	End Property

	Public Property InsuranceLabel As String
		Get
			Return mInsuranceLabel
		End Get
		Set(value As String)
			mInsuranceLabel = value
		End Set
	End Property

	Public Property FundingCode As String
		Get
			Return mFundingCode
		End Get
		Set(value As String)
			mFundingCode = value
		End Set
	End Property

	Public Property FundingLabel As String
		Get
			Return mFundingLabel
		End Get
		Set(value As String)
			mFundingLabel = value
		End Set
	End Property

	Public Property DispenseFee As Double
		Get
			Return mDispenseFee
		End Get
		Set(value As Double)
			mDispenseFee = value
		End Set
	End Property

	Public Property Duration As Double
		Get
			Return mDuration
		End Get
		Set(value As Double)
			mDuration = value
		End Set
	End Property

	Public Property Comments As String
		Get
			Return mComments
		End Get
		Set(value As String)
			mComments = value
		End Set
	End Property

End Class
