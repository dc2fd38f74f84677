''' <summary>
''' Holds one diagnosis row for export: a code with its label, an assessment, a date and a comment,
''' keyed by the primary key stored in the inherited mPK. The code and the label are set through
''' separate properties, and neither setter touches the other.
''' </summary>
<Serializable()>
Public Class CSV_Diagnosis
	Inherits CSV_RecordType
	Private mDefinitionCode As String = ""
	Private mAssessment As String = ""
	''' <summary>
	''' Stays DateTime.MinValue until DiagnosisDate is set. Since the date is listed as required,
	''' that default is what marks it as missing.
	''' </summary>
	Private mDiagnosisDate As DateTime = DateTime.MinValue
	Private mComment As String = ""
	Private mDefinitionLabel As String = ""

	Public Overrides Function RequiredProperties() As List(Of String)
		Dim Lst As New List(Of String)
		' DiagnosisCode and DiagnosisDate are property names. The code is held in mDefinitionCode,
		' so renaming that field needs no change here, but renaming the property does.
		Lst.AddRange({"DiagnosisCode", "DiagnosisDate"})
		Return Lst
	End Function

	Public Overrides Function TableName() As String
		Return "exp_diagnosis"
	End Function

	Public Overrides Function PKFieldName() As String
		Return "dgn_pk"
	End Function

	Public Sub New(pPK As String)
		mPK = pPK
	End Sub

	Public Property DiagnosisCode As String
		Get
			Return mDefinitionCode
		End Get
		Set(value As String)
			mDefinitionCode = value
		End Set
	End Property

	Public Property Assessment As String
		Get
			Return mAssessment
		End Get
		Set(value As String)
			mAssessment = value
		End Set
	End Property

	Public Property DiagnosisDate As DateTime
		Get
			Return mDiagnosisDate
		End Get
		Set(value As DateTime)
			mDiagnosisDate = value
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

	''' <summary>
	''' DiagnosisLabel reads and writes mDefinitionLabel, so property and field names differ here
	''' just as they do for DiagnosisCode.
	''' </summary>
	Public Property DiagnosisLabel As String
		Get
			Return mDefinitionLabel
		End Get
		Set(value As String)
			mDefinitionLabel = value
		End Set
	End Property

End Class
