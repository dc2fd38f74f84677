''' <summary>
''' Holds one client row for a CSV translation: names, address, demographics, race and risk flags,
''' HIV/AIDS milestones and a few free-text fields, each behind a plain property. It reports its
''' target table and key column through the base-class overrides. The matching style fixed at
''' construction drives both RequiredProperties and Equals, so the fields a caller must fill and the
''' fields used to decide whether two records are the same client always agree. Date fields left at
''' Nothing hold Date.MinValue, which the code treats as "not supplied".
''' </summary>
<Serializable()> Public Class CSV_Client
    Inherits CAREWare_Translator_Utility.CSV_RecordType

#Region " Client Property Vars and Methods "
    Private mURNSuffix As String = ""
    Private mEURN As String = ""
    Private mclientID As String = ""
    Private mLastName As String = ""
    Private mFirstName As String = ""
    Private mMiddleName As String = ""
    Private mStreet As String = ""
    Private mCity As String = ""
    Private mState As String = ""
    Private mCounty As String = ""
    Private mZipCode As String = ""
    Private mPhone As String = ""
    ''' <summary>
    ''' Has no initializer, but a VB Date defaults to Date.MinValue, the same value as Nothing.
    ''' URNFieldsComplete relies on that to see a missing birth date.
    ''' </summary>
    Private mDateOfBirth As Date
    Private mGender As String = ""
    Private mRaceWhite, mRaceBlack, mRaceAsian, mRacePacific, _
        mRaceIndian, mRaceOther, mRaceUnknown As Boolean
    Private mHispanicEthnicity As String = ""
    Private mRiskMSM, mRiskIDU, mRiskHetero, mRiskHemo, mRiskPerinatal, mRiskTransfusion, _
        mRiskOther As Boolean
    Private mRiskOtherDescription As String = ""
    Private mRiskUnknown As Boolean
    Private mVitalStatus As String = ""
    ''' <summary>
    ''' In VB, Nothing for a Date is Date.MinValue, not a null. An unset date still reads as a real
    ''' value, so callers must compare it with Nothing to detect absence.
    ''' </summary>
    Private mDateofDeath As Date = Nothing
    Private mEnrollmentStatus As String = ""
    Private mEnrollmentDate As Date = Nothing
    Private mDateCaseClosed As Date = Nothing
    Private mHIVStatus As String = ""
    Private mHIVDate As Date = Nothing
    Private mHIVDateEstimated As Boolean = False
    Private mAIDSDate As Date = Nothing
    Private mAIDSDateEstimated As Boolean = False
    Private mFirstARTDate As Date = Nothing
    Private mPreARTReason As String = ""
    Private mMedAllergies As String = ""
    Private mNotes As String = ""
    Private mEUCI As String = ""
    Private mADAPAppDate As Date = Nothing

    ''' <summary>
    ''' Fixed table name reported to the base record type for this record kind.
    ''' </summary>
    Public Overrides Function TableName() As String
        Return "exp_client"
    End Function

    ''' <summary>
    ''' Primary-key column name that pairs with mPK, which the constructor sets.
    ''' </summary>
    Public Overrides Function PKFieldName() As String
        Return "cln_pk"
    End Function

    ''' <summary>
    ''' Builds a new list on every call. The entries are the names of the properties that must be
    ''' filled for the current matching style, and they are the same fields Equals compares.
    ''' </summary>
    Public Overrides Function RequiredProperties() As List(Of String)
        Dim MyList As New List(Of String)
        ' Example: a client built with ClientMatchingStyle_.EURN returns {"EURN"}, and only EURN
        ' is then compared in Equals.
        Select Case mMatchingStyle

            Case ClientMatchingStyle_.ClientID
                MyList.AddRange(New String() {"ClientID"})
            Case ClientMatchingStyle_.EURN
                MyList.AddRange(New String() {"EURN"})

            Case Else
                ' Both URN_Fields and any value outside the enum land here, so the default style
                ' needs all four identity fields. URNFieldsComplete checks these same four fields.
                MyList.AddRange(New String() {"DOB", "Gender", "FirstName", "LastName"})
        End Select

        Return MyList
    End Function

    ''' <summary>
    ''' The matching style defaults to URN_Fields. It is stored once here and never changed
    ''' afterwards, because no property exposes it.
    ''' </summary>
    Sub New(pPK As String, Optional pMatchingStyle As ClientMatchingStyle_ = ClientMatchingStyle_.URN_Fields)
        mPK = pPK
        mMatchingStyle = pMatchingStyle
    End Sub


    Public Function URNFieldsComplete() As Boolean
        ' An empty string or a DOB still at Date.MinValue counts as missing. A client born on
        ' Date.MinValue would therefore be reported incomplete.
        Return (FirstName <> "" AndAlso LastName <> "" AndAlso DOB <> Nothing AndAlso Gender <> "")
    End Function

    ''' <summary>
    ''' Selects which fields identify a client, both for RequiredProperties and for Equals.
    ''' </summary>
    Public Enum ClientMatchingStyle_
        URN_Fields
        EURN
        ClientID
    End Enum

    Private mURNBase As String = ""
    ''' <summary>
    ''' The initializer is always overwritten by the constructor. It only documents the default.
    ''' </summary>
    Private mMatchingStyle As ClientMatchingStyle_ = ClientMatchingStyle_.URN_Fields


    Public Property URNSuffix() As String
        Get
            ' The suffix is upper-cased both when stored and when read, so a value of "a1" always
            ' comes back as "A1".
            Return mURNSuffix.ToUpper
        End Get
        Set(ByVal Value As String)
            mURNSuffix = Value.ToUpper
        End Set
    End Property

    Public Property EURN() As String
        Get
            Return mEURN
        End Get
        Set(ByVal Value As String)
            mEURN = Value
        End Set
    End Property

    Public Property EncryptedUCI() As String
        Get
            Return mEUCI
        End Get
        Set(ByVal Value As String)
            mEUCI = Value
        End Set
    End Property

    Public Property ClientID() As String
        Get
            Return mclientID
        End Get
        Set(ByVal Value As String)
            mclientID = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return mLastName
        End Get
        Set(ByVal Value As String)
            mLastName = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return mFirstName
        End Get
        Set(ByVal Value As String)
            mFirstName = Value
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return mMiddleName
        End Get
        Set(ByVal Value As String)
            mMiddleName = Value
        End Set
    End Property

    Public Property Street() As String
        Get
            Return mStreet
        End Get
        Set(ByVal Value As String)
            mStreet = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return mCity
        End Get
        Set(ByVal Value As String)
            mCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return mState
        End Get
        Set(ByVal Value As String)
            mState = Value
        End Set
    End Property

    Public Property County() As String
        Get
            Return mCounty
        End Get
        Set(ByVal Value As String)
            mCounty = Value
        End Set
    End Property

    Public Property ZipCode() As String
        Get
            Return mZipCode
        End Get
        Set(ByVal Value As String)
            mZipCode = Value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return mPhone
        End Get
        Set(ByVal Value As String)
            mPhone = Value
        End Set
    End Property

    Public Property DOB() As Date
        Get
            ' Assigning to the property name returns the stored birth date, the same as a Return
            ' statement.
            DOB = mDateOfBirth
        End Get
        Set(ByVal Value As Date)
            mDateOfBirth = Value

        End Set
    End Property

    Public Property Gender() As String
        Get
            Return mGender
        End Get
        Set(ByVal Value As String)
            mGender = Value
        End Set
    End Property

    Public Property RaceWhite() As Boolean
        Get
            Return mRaceWhite
        End Get
        Set(ByVal Value As Boolean)
            mRaceWhite = Value
        End Set
    End Property

    Public Property RaceBlack() As Boolean
        Get
            Return mRaceBlack
        End Get
        Set(ByVal Value As Boolean)
            mRaceBlack = Value
        End Set
    End Property

    Public Property RaceAsian() As Boolean
        Get
            Return mRaceAsian
        End Get
        Set(ByVal Value As Boolean)
            mRaceAsian = Value
        End Set
    End Property

    Public Property RacePacific() As Boolean
        Get
            Return mRacePacific
        End Get
        Set(ByVal Value As Boolean)
            mRacePacific = Value
        End Set
    End Property

    Public Property RaceIndian() As Boolean
        Get
            Return mRaceIndian
        End Get
        Set(ByVal Value As Boolean)
            mRaceIndian = Value
        End Set
    End Property

    Public Property RaceOther() As Boolean
        Get
            Return mRaceOther
        End Get
        Set(ByVal Value As Boolean)
            mRaceOther = Value
        End Set
    End Property

    Public Property RaceUnknown() As Boolean
        Get
            Return mRaceUnknown
        End Get
        Set(ByVal Value As Boolean)
            mRaceUnknown = Value
        End Set
    End Property

    Public Property HispanicEthnicity() As String
        Get
            Return mHispanicEthnicity
        End Get
        Set(ByVal Value As String)
            mHispanicEthnicity = Value
        End Set
    End Property

    Public Property RiskMSM() As Boolean
        Get
            Return mRiskMSM
        End Get
        Set(ByVal Value As Boolean)
            mRiskMSM = Value
        End Set
    End Property

    Public Property RiskIDU() As Boolean
        Get
            Return mRiskIDU
        End Get
        Set(ByVal Value As Boolean)
            mRiskIDU = Value
        End Set
    End Property

    Public Property RiskHetero() As Boolean
        Get
            Return mRiskHetero
        End Get
        Set(ByVal Value As Boolean)
            mRiskHetero = Value
        End Set
    End Property

    Public Property RiskHemo() As Boolean
        Get
            Return mRiskHemo
        End Get
        Set(ByVal Value As Boolean)
            mRiskHemo = Value
        End Set
    End Property

    Public Property RiskPerinatal() As Boolean
        Get
            Return mRiskPerinatal
        End Get
        Set(ByVal Value As Boolean)
            mRiskPerinatal = Value
        End Set
    End Property

    Public Property RiskTransfusion() As Boolean
        Get
            Return mRiskTransfusion
        End Get
        Set(ByVal Value As Boolean)
            mRiskTransfusion = Value
        End Set
    End Property

    Public Property RiskOther() As Boolean
        Get
            Return mRiskOther
        End Get
        Set(ByVal Value As Boolean)
            mRiskOther = Value
        End Set
    End Property

    Public Property RiskOtherDescription() As String
        Get
            Return mRiskOtherDescription
        End Get
        Set(ByVal Value As String)
            mRiskOtherDescription = Value
        End Set
    End Property

    Public Property RiskUnknown() As Boolean
        Get
            Return mRiskUnknown
        End Get
        Set(ByVal Value As Boolean)
            mRiskUnknown = Value
        End Set
    End Property

    Public Property VitalStatus() As String
        Get
            Return mVitalStatus
        End Get
        Set(ByVal Value As String)
            mVitalStatus = Value
        End Set
    End Property

    Public Property DateOfDeath() As Date
        Get
            Return mDateofDeath
        End Get
        Set(ByVal Value As Date)
            mDateofDeath = Value
        End Set
    End Property

    Public Property EnrollmentStatus() As String
        Get
            Return mEnrollmentStatus
        End Get
        Set(ByVal Value As String)
            mEnrollmentStatus = Value
        End Set
    End Property

    Public Property EnrollmentDate() As Date
        Get
            Return mEnrollmentDate
        End Get
        Set(ByVal Value As Date)
            mEnrollmentDate = Value
        End Set
    End Property

    Public Property DateCaseClosed() As Date
        Get
            Return mDateCaseClosed
        End Get
        Set(ByVal Value As Date)
            mDateCaseClosed = Value
        End Set
    End Property

    Public Property HIVStatus() As String
        Get
            Return mHIVStatus
        End Get
        Set(ByVal Value As String)
            mHIVStatus = Value
        End Set
    End Property

    Public Property HIVDate() As Date
        Get
            Return mHIVDate
        End Get
        Set(ByVal Value As Date)
            mHIVDate = Value
        End Set
    End Property

    Public Property HIVDateEstimated() As Boolean
        Get
            Return mHIVDateEstimated
        End Get
        Set(ByVal Value As Boolean)
            mHIVDateEstimated = Value
        End Set
    End Property

    Public Property AIDSDate() As Date
        Get
            Return mAIDSDate
        End Get
        Set(ByVal Value As Date)
            mAIDSDate = Value
        End Set
    End Property

    Public Property AIDSDateEstimated() As Boolean
        Get
            Return mAIDSDateEstimated
        End Get
        Set(ByVal Value As Boolean)
            mAIDSDateEstimated = Value
        End Set
    End Property

    Public Property FirstARTDate() As Date
        Get
            Return mFirstARTDate
        End Get
        Set(ByVal Value As Date)
            mFirstARTDate = Value
        End Set
    End Property

    Public Property PreARTReason() As String
        Get
            Return mPreARTReason
        End Get
        Set(ByVal Value As String)
            mPreARTReason = Value
        End Set
    End Property

    Public Property MedAllergies() As String
        Get
            Return mMedAllergies
        End Get
        Set(ByVal Value As String)
            mMedAllergies = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal Value As String)
            mNotes = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from DOB. It plays no part in matching or completeness checks.
    ''' </summary>
    Public Property DOBEstimated() As Boolean
        Get
            Return mDOBEstimated
        End Get
        Set(ByVal Value As Boolean)
            mDOBEstimated = Value
        End Set
    End Property

    Public Property URNBase() As String
        Get
            Return mURNBase
        End Get
        Set(ByVal Value As String)
            mURNBase = Value
        End Set
    End Property

    Public Property ADAPAppDate() As Date
        Get
            Return mADAPAppDate
        End Get
        Set(ByVal Value As Date)
            mADAPAppDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for DOBEstimated, declared after its property. VB allows this because member
    ''' order does not matter.
    ''' </summary>
    Private mDOBEstimated As Boolean = False

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Requires the exact same runtime type, so a subclass instance never equals a CSV_Client,
        ' even when its fields match.
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If

        ' The cast cannot fail here, because the exact type was checked just above.
        Dim client As CSV_Client = CType(obj, CSV_Client)
        ' Only this instance's matching style is used. The other client's style is ignored, so
        ' a.Equals(b) and b.Equals(a) can give different answers when the two were built with
        ' different styles.
        Select Case mMatchingStyle
            Case ClientMatchingStyle_.URN_Fields
                ' Example: Jane/Doe/same DOB/"F" against Jane/Doe/same DOB/"F" with different
                ' ClientIDs is True under URN_Fields. The same pair is False under ClientID.
                Return (FirstName = client.FirstName) _
                    AndAlso (LastName = client.LastName) _
                    AndAlso (DOB = client.DOB) _
                    AndAlso (Gender = client.Gender)
            Case ClientMatchingStyle_.ClientID
                Return (ClientID = client.ClientID)
            Case ClientMatchingStyle_.EURN
                Return (EURN = client.EURN)
            Case Else
                ' Can only be reached when an integer that is not a defined enum value was cast
                ' into the style. That case is reported as an exception instead of a silent False.
                Throw New Exception("Unknown ClientMatchingStyle: " & nzStr(mMatchingStyle, "", False))
        End Select
    End Function

#End Region

End Class
