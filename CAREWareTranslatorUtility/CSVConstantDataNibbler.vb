''' <summary>
''' Supplies the same configured text for a field on every row. GetValue ignores the parsed line and
''' returns DefaultValue, so the inherited SetValue writes that constant into the record. It still
''' skips the constant when it is empty or "NULL" and cuts it to MaxLength.
''' </summary>
Public Class CSVConstantDataNibbler
    Inherits CSVDataNibbler

#Region "-------------------------------------------Variables------------------------------------------"
    Protected mDefaultValue As String = ""
#End Region

#Region "-----------------------------------------Constructors----------------------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pDefaultValue As String, _
                   ByVal pRecNum As String)
        MyBase.New(pTableName, pPropertyName, pDataType, pElementArrayPosition, pMaxLength, pUserRequired, pRecNum)
        mDefaultValue = pDefaultValue
    End Sub
#End Region

#Region "-------------------------------------------Properties-----------------------------------------"
    Public Property DefaultValue() As String
        Get
            Return mDefaultValue
        End Get
        Set(ByVal value As String)
            mDefaultValue = value
        End Set
    End Property
#End Region

#Region "-----------------------------------------Methods----------------------------------------"

    ''' <summary>
    ''' Overrides the one-argument GetValue that the base SetValue calls, so no column position or
    ''' array bounds check is involved.
    ''' </summary>
    Public Overrides Function GetValue(ByVal pLineofData As System.Array) As Object
        Return DefaultValue
    End Function
#End Region

End Class
