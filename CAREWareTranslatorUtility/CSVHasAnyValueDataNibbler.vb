''' <summary>
''' Turns a column into a presence flag: GetValue yields "No" when the cell is empty or whitespace
''' and "Yes" otherwise, and the inherited SetValue writes that flag.
''' </summary>
Public Class CSVHasAnyValueDataNibbler
    Inherits CSVDataNibbler

#Region "-------------------------------------------Variables------------------------------------------"
    Protected mDefaultValue As String = "No"
#End Region

#Region "-----------------------------------------Constructors----------------------------------------"
    Public Sub New(ByVal pTableName As String, ByVal pPropertyName As String, _
                   ByVal pDataType As String, ByVal pElementArrayPosition As Integer, _
                   ByVal pMaxLength As Integer, ByVal pUserRequired As Boolean, _
                   ByVal pRecNum As String)
        MyBase.New(pTableName, pPropertyName, pDataType, pElementArrayPosition, pMaxLength, pUserRequired, pRecNum)
    End Sub
#End Region

#Region "-----------------------------------------Methods----------------------------------------"
    Public Overrides Function GetValue(ByVal pLineofData As System.Array) As Object

        ' Only trimmed length counts, so "  " gives "No" while the text "NULL" gives "Yes"; both
        ' results are non-empty, so SetValue always writes one.
        If MyBase.GetValue(pLineofData).ToString.Trim.Length = 0 Then
            Return "No"
        Else
            Return "Yes"
        End If

    End Function
#End Region

End Class
