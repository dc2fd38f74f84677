''' <summary>
''' Holds one case-note row for export: an employee, a date and the note text, keyed by the primary
''' key the constructor stores in the inherited mPK. TableName and PKFieldName return fixed names.
''' RequiredProperties lists the date and the note, and Employee is not among them.
''' </summary>
<Serializable()>
Public Class CSV_CaseNotes
	Inherits CSV_RecordType

	Private mEmployee As String = ""
	''' <summary>
	''' DateTime is a value type, so DateTime.MinValue is the only sign here of a date never
	''' assigned.
	''' </summary>
	Private mCaseNoteDate As DateTime = DateTime.MinValue
	Private mCaseNote As String = ""

	Public Overrides Function PKFieldName() As String
		Return "cas_nt_pk"
	End Function

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' The properties keep column-style names, and these strings must match them exactly.
		Lst.AddRange({"cas_nt_date", "cas_nt_note"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_case_note"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property Employee As String
		Get
			Return mEmployee
		End Get
		Set(value As String)
			mEmployee = value
		End Set
	End Property

	Public Property cas_nt_date As DateTime
		Get
			Return mCaseNoteDate
		End Get
		Set(value As DateTime)
			mCaseNoteDate = value
		End Set
	End Property

	Public Property cas_nt_note As String
		Get
			Return mCaseNote
		End Get
		Set(value As String)
			mCaseNote = value
		End Set
	End Property

End Class
