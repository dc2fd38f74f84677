''' <summary>
''' Holds one custom-subform row for export: a date and a tab key string, keyed by the primary key
''' the constructor stores in the inherited mPK. Only CustomSubformDate is listed as required, so
''' CustomSubformTab, which defaults to an empty string, is not among the required names.
''' </summary>
<Serializable()>
Public Class CSV_CustomSubform
	Inherits CSV_RecordType

	''' <summary>
	''' Holds DateTime.MinValue until assigned.
	''' </summary>
	Private mCstSbDate As DateTime = DateTime.MinValue
	Private mCstSbTabKey As String = ""

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		Lst.AddRange({"CustomSubformDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_custom_subform"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property CustomSubformDate As DateTime
		Get
			Return mCstSbDate
		End Get
		Set(value As DateTime)
			mCstSbDate = value
		End Set
	End Property

	Public Property CustomSubformTab As String
		Get
			Return mCstSbTabKey
		End Get
		Set(value As String)
			mCstSbTabKey = value
		End Set
	End Property

    Public Overrides Function PKFieldName() As String
        Return "cst_sb_pk"
    End Function
End Class
