''' <summary>
''' A fresh Config Folder in the temp folder for one test: ImportUtil.config points at it, the
''' current directory is the application folder (as the service sets it), and the settings file
''' the test found is put back afterwards.
''' </summary>
Public Class TestFolder
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cwtu-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mSaved As Byte() = If(File.Exists(ConfigManager.ConfigFilePath), File.ReadAllBytes(ConfigManager.ConfigFilePath), Nothing)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "Output"))
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        If File.Exists(ConfigManager.ConfigFilePath) Then File.Delete(ConfigManager.ConfigFilePath)
        ConfigManager.ConfigDS = Nothing
        ConfigManager.SetConfigValue("ReadFromDirectory", Root)
        ConfigManager.SetConfigValue("SaveToDirectory", Path.Combine(Root, "Output"))
    End Sub

    ''' <summary>A spec folder DataSources/pDataSource/pSpec with its settings file.</summary>
    Public Function NewSpec(ByVal pDataSource As String, ByVal pSpec As String) As CSVSettingsManager
        Dim folder As String = Path.Combine(ConfigManager.DataSourcesDirectory, pDataSource, pSpec)
        Directory.CreateDirectory(folder)
        Dim csm As New CSVSettingsManager(folder)
        csm.CSVSpecDS.AcceptChanges()
        Return csm
    End Function

    ''' <summary>Sets a spec row's column (ElementPosition by default) and saves the spec.</summary>
    Public Shared Sub Map(ByVal csm As CSVSettingsManager, ByVal table As String, ByVal element As String, ByVal value As String, Optional ByVal column As String = "ElementPosition")
        csm.CSVSpecDS.Tables(0).Select("TableName = '" & table & "' AND ElementName = '" & element & "'")(0)(column) = value
        csm.SaveConfig()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ConfigManager.ConfigDS = Nothing
        If IsNothing(mSaved) Then File.Delete(ConfigManager.ConfigFilePath) Else File.WriteAllBytes(ConfigManager.ConfigFilePath, mSaved)
        Try
            Directory.Delete(Root, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
