''' <summary>
''' Base of the file processors: turns one source file into the destination database.
''' </summary>
Public MustInherit Class FileProcessor
    Protected mSourceFilePath As String = ""
    Protected mDestinationFilePath As String = ""
    Protected mProviderName As String = ""
    Protected mCSM As CSVSettingsManager
    Protected mRowsAdded As Integer = 0
    Protected mRowsDiscarded As Integer = 0

    Public MustOverride ReadOnly Property DefaultProviderID() As String
    Public MustOverride Function FileIsValid() As String
    Public MustOverride Function ProcessFile() As Boolean

    Protected Sub WriteEvent(ByVal message As String)
        jEventLogger.LogEvent(message)
    End Sub

    ''' <summary>
    ''' The spec's misc setting of that name, "" when it is absent.
    ''' </summary>
    Protected Function GetCSVSetting(ByVal settingName As String) As String
        Return mCSM.GetMiscSetting(settingName)
    End Function
End Class
