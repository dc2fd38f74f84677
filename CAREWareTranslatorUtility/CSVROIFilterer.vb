''' <summary>
''' Checks whether a row's client appears in a supplied DataTable. It reuses the base column lookup
''' for ElementArrayPosition, with placeholder table and property names. ClientIsValid then searches
''' ROIList for a row whose ROIReportField equals that cell.
''' </summary>
Public Class CSVROIFilterer
    Inherits CSVDataNibbler

#Region "-------------------------------------Variables----------------------------"
    Public ROIReportField As String = ""
    Private mROIList As DataTable = Nothing
#End Region

#Region "---------------------------------Constructor-----------------------------"
    Public Sub New(ByVal pROIReoportField As String, ByVal pElementArrayPosition As Integer, ByVal pROIList As DataTable, _
                   ByVal pRecNum As String)
        MyBase.New("NA", "NA", "String", pElementArrayPosition, -1, False, pRecNum)
        ROIReportField = pROIReoportField
        mROIList = pROIList
    End Sub
#End Region

    Public Function ClientIsValid(ByVal parsedArray As System.Array) As Boolean

        'get value
        Dim value As String = GetValue(parsedArray)

        If value <> "" AndAlso value.ToUpper <> "NULL" Then


            ' Single quotes are doubled so that a value such as O'Neil forms a valid
            ' DataTable.Select filter literal; any matching row makes the client valid.
            Return If(mROIList.Select(ROIReportField & " = '" & value.Replace("'", "''") & "'").Length > 0, True, False)

        Else
            Return False
        End If

    End Function

#Region "------------------------------Properties----------------------------"
    Public Property ROIList() As DataTable
        Get
            Return mROIList
        End Get
        Set(ByVal value As DataTable)
            mROIList = value
        End Set
    End Property
#End Region

End Class
