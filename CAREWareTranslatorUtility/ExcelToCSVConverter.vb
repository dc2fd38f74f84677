Namespace Global.ExcelToCSVConverter
    ''' <summary>
    ''' Base of the Excel converter plug-ins that mainFileProcessor.HandleExcelFile loads from the
    ''' application folder by the ExcelConverter setting.
    ''' </summary>
    Public MustInherit Class ExcelToCSVConverter
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Writes the workbook's CSV files and returns their paths.
        ''' </summary>
        Public MustOverride Function CreateCSVFilesFromExcelFile(ByVal fileToProcess As String) As List(Of String)
    End Class
End Namespace
