''' <summary>
''' Holds one service record for the exp_service table, keyed by srv_pk through the constructor.
''' SubserviceCode and ServiceDate are the required names. The label, contract and category names
''' are text kept beside the code, and nothing in this class ties them to it.
''' </summary>
<Serializable()>
Public Class CSV_Service
	Inherits CSV_RecordType

	Private mSubserviceCode As String = ""
	Private mServiceDate As DateTime = DateTime.MinValue
	''' <summary>
	''' Quantity and Cost both start at Double.MinValue rather than 0, so an untouched amount stays
	''' apart from a recorded zero.
	''' </summary>
	Private mQuantity As Double = Double.MinValue
	Private mCost As Double = Double.MinValue
	Private mSubserviceLabel As String = ""
	Private mContractName As String = ""
	Private mCategoryName As String = ""

	''' <summary>
	''' A new list on each call, with names that match the SubserviceCode and ServiceDate properties
	''' exactly.
	''' </summary>
	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"SubserviceCode", "ServiceDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_service"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "srv_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property SubserviceCode As String
		Get
			Return mSubserviceCode
		End Get
		Set(value As String)
			mSubserviceCode = value
		End Set
	End Property

	Public Property ServiceDate As DateTime
		Get
			Return mServiceDate
		End Get
		Set(value As DateTime)
			mServiceDate = value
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

	Public Property Cost As Double
		Get
			Return mCost
		End Get
		Set(value As Double)
			mCost = value
		End Set
	End Property

	Public Property SubserviceLabel As String
		Get
			Return mSubserviceLabel
		End Get
		Set(value As String)
			mSubserviceLabel = value
		End Set
	End Property

	Public Property ContractName As String
		Get
			Return mContractName
		End Get
		Set(value As String)
			mContractName = value
		End Set
	End Property

	Public Property CategoryName As String
		Get
			Return mCategoryName
		End Get
		Set(value As String)
			mCategoryName = value
		End Set
	End Property

End Class
