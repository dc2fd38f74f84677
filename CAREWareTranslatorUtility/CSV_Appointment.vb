''' <summary>
''' Holds one appointment row from CSV input, with the primary key in the inherited mPK and the
''' record's metadata given by the three overrides. The employee, sent-to employee and service
''' values each arrive as a key and label pair, stored side by side with no lookup between them.
''' ServiceCode and ServiceLabel read and write mSubserviceKey and mSubserviceLabel, so their names
''' differ from their fields.
''' </summary>
<Serializable()>
Public Class CSV_Appointment
	Inherits CSV_RecordType

	''' <summary>
	''' DateTime.MinValue and Double.MinValue keep an unset date or amount distinct from any real
	''' date or a zero amount.
	''' </summary>
	Private mAppointmentDate As DateTime = DateTime.MinValue
	Private mAmount As Double = Double.MinValue
	Private mComment As String = ""
	Private mEmployeeKey As String = ""
	Private mEmployeeLabel As String = ""
	Private mSentToEmployeeKey As String = ""
	Private mSentToEmployeeLabel As String = ""
	Private mSubserviceKey As String = ""
	Private mSubserviceLabel As String = ""

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' These must equal public property names: "ServiceCode" names the property over
		' mSubserviceKey, not a field, and "AppointmentDate" names the DateTime property.
		Lst.AddRange({"ServiceCode", "AppointmentDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_appointment"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "app_pk"
	End Function

	''' <summary>
	''' The only constructor, so each appointment is created with its key.
	''' </summary>
	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property AppointmentDate As DateTime
		Get
			Return mAppointmentDate
		End Get
		Set(value As DateTime)
			mAppointmentDate = value
		End Set
	End Property

	Public Property Amount As Double
		Get
			Return mAmount
		End Get
		Set(value As Double)
			mAmount = value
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

	Public Property EmployeeKey As String
		Get
			Return mEmployeeKey
		End Get
		Set(value As String)
			mEmployeeKey = value
		End Set
	End Property

	Public Property EmployeeLabel As String
		Get
			Return mEmployeeLabel
		End Get
		Set(value As String)
			mEmployeeLabel = value
		End Set
	End Property

	Public Property SentToEmployeeKey As String
		Get
			Return mSentToEmployeeKey
		End Get
		Set(value As String)
			mSentToEmployeeKey = value
		End Set
	End Property

	Public Property SentToEmployeeLabel As String
		Get
			Return mSentToEmployeeLabel
		End Get
		Set(value As String)
			mSentToEmployeeLabel = value
		End Set
	End Property

	Public Property ServiceCode As String
		Get
			Return mSubserviceKey
		End Get
		Set(value As String)
			mSubserviceKey = value
		End Set
	End Property

	Public Property ServiceLabel As String
		Get
			Return mSubserviceLabel
		End Get
		Set(value As String)
			mSubserviceLabel = value
		End Set
	End Property

End Class
