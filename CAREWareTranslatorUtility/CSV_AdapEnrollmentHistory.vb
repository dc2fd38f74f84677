''' <summary>
''' Record type for ADAP enrollment history rows, bound to the exp_adap_enrollment_history table
''' with adp_en_hs_pk as key and StatusCode as the only required property. Its properties are plain
''' get/set wrappers over fields. AddSpecRowsFromObjects reads them by reflection to seed spec rows,
''' so each field's initial value decides the data type name recorded.
''' </summary>
<System.Serializable()> _
Public Class CSV_AdapEnrollmentHistory
    Inherits CSV_RecordType


    Public Overrides Function TableName() As String
        Return "exp_adap_enrollment_history"
    End Function

    Public Overrides Function PKFieldName() As String
        Return "adp_en_hs_pk"
    End Function

    ''' <summary>
    ''' Returns a new list on each call, so callers may change it freely.
    ''' </summary>
    Public Overrides Function RequiredProperties() As List(Of String)
        Dim rv As New List(Of String)

        rv.AddRange(New String() {"StatusCode"})

        Return rv
    End Function

    ''' <summary>
    ''' Nothing for a Date is its default value, so the spec records DateTime; the empty strings
    ''' likewise keep property values non-null for reflection.
    ''' </summary>
    Private mEnrollmentDate As Date = Nothing
    Private mStatusCode As String = ""
    Private mStatusLabel As String = ""
    Private mDisenrollCode As String = ""
    Private mDisenrollLabel As String = ""
    Private mOtherDisenrollCode As String = ""
    Private mOtherDisenrollLabel As String = ""


    ''' <summary>
    ''' Only the inherited key is set; all other fields keep their defaults until assigned.
    ''' </summary>
    Sub New(ByVal pPK As String)
        mPK = pPK
    End Sub


    Property EnrollmentDate As Date
        Get
            Return mEnrollmentDate
        End Get
        Set(value As Date)
            mEnrollmentDate = value
        End Set
    End Property

    Property StatusCode As String
        Get
            Return mStatusCode
        End Get
        Set(value As String)
            mStatusCode = value
        End Set
    End Property

    Property StatusLabel As String
        Get
            Return mStatusLabel
        End Get
        Set(value As String)
            mStatusLabel = value
        End Set
    End Property

    Property DisenrollCode As String
        Get
            Return mDisenrollCode
        End Get
        Set(value As String)
            mDisenrollCode = value
        End Set
    End Property

    Property DisenrollLabel As String
        Get
            Return mDisenrollLabel
        End Get
        Set(value As String)
            mDisenrollLabel = value
        End Set
    End Property

    Property OtherDisenrollCode As String
        Get
            Return mOtherDisenrollCode
        End Get
        Set(value As String)
            mOtherDisenrollCode = value
        End Set
    End Property

    Property OtherDisenrollLabel As String
        Get
            Return mOtherDisenrollLabel
        End Get
        Set(value As String)
            mOtherDisenrollLabel = value
        End Set
    End Property

End Class
