Imports System.IO

''' <summary>
''' The program's settings, kept as name/value rows in ImportUtil.config in the application
''' folder, and the folders that follow from them. Everything is Shared.
''' </summary>
Public Class ConfigManager
    Private Const SETTINGS_TABLE As String = "Setting"
    Private Shared ReadOnly mLock As New Object
    Private Shared mConfigDS As DataSet = Nothing

    ''' <summary>
    ''' The settings file beside the program, found from the application folder, not the current
    ''' directory.
    ''' </summary>
    Public Shared ReadOnly Property ConfigFilePath() As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ImportUtil.config")
        End Get
    End Property

    ''' <summary>
    ''' The file name of each CSV spec folder's settings XML.
    ''' </summary>
    Public Shared ReadOnly Property SettingsFileName() As String
        Get
            Return "CSVSpecSettings.xml"
        End Get
    End Property

    ''' <summary>
    ''' The cache of the settings file. Set to Nothing, the next read loads the file again; a
    ''' missing file gives an empty table.
    ''' </summary>
    Public Shared Property ConfigDS() As DataSet
        Get
            SyncLock mLock
                If IsNothing(mConfigDS) Then
                    Dim ds As New DataSet("ImportUtil")
                    If File.Exists(ConfigFilePath) Then ds.ReadXml(ConfigFilePath)
                    If Not ds.Tables.Contains(SETTINGS_TABLE) Then
                        Dim dt As DataTable = ds.Tables.Add(SETTINGS_TABLE)
                        dt.Columns.Add("Name")
                        dt.Columns.Add("Value")
                    End If
                    mConfigDS = ds
                End If
                Return mConfigDS
            End SyncLock
        End Get
        Set(ByVal value As DataSet)
            SyncLock mLock
                mConfigDS = value
            End SyncLock
        End Set
    End Property

    Public Shared Function GetConfigValue(ByVal key As String, ByVal defaultValue As String) As String
        SyncLock mLock
            Dim row As DataRow = SettingRow(key)
            Return If(IsNothing(row), defaultValue, nzStr(row("Value")))
        End SyncLock
    End Function

    ''' <summary>
    ''' Stores the value and writes the file at once.
    ''' </summary>
    Public Shared Sub SetConfigValue(ByVal key As String, ByVal value As String)
        SyncLock mLock
            Dim row As DataRow = SettingRow(key)
            If IsNothing(row) Then
                ConfigDS.Tables(SETTINGS_TABLE).Rows.Add(key, value)
            Else
                row("Value") = value
            End If
            ConfigDS.WriteXml(ConfigFilePath, XmlWriteMode.WriteSchema)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The row of the setting, or Nothing when it is not stored.
    ''' </summary>
    Private Shared Function SettingRow(ByVal key As String) As DataRow
        For Each row As DataRow In ConfigDS.Tables(SETTINGS_TABLE).Rows
            If nzStr(row("Name")) = key Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Never Nothing: with no stored setup, an empty one.
    ''' </summary>
    Public Shared Function GetEmailNotificationSetup() As jEmailSetup
        Dim setup As New jEmailSetup
        setup.ServerAddress = GetConfigValue("EmailServerAddress", "")
        setup.RequiresAuthentication = nzBool(GetConfigValue("EmailRequiresAuthentication", ""))
        setup.UserName = GetConfigValue("EmailUserName", "")
        setup.Password = GetConfigValue("EmailPassword", "")
        setup.RequiresSSL = nzBool(GetConfigValue("EmailRequiresSSL", ""))
        setup.FromEmail = GetConfigValue("EmailFromEmail", "")
        For Each recipient As String In GetConfigValue("EmailRecipients", "").Split(","c)
            If recipient <> "" Then setup.RecipientList.Add(recipient)
        Next
        Return setup
    End Function

    Public Shared Sub SaveEmailNotificationSetup(ByVal setup As jEmailSetup)
        SetConfigValue("EmailServerAddress", setup.ServerAddress)
        SetConfigValue("EmailRequiresAuthentication", setup.RequiresAuthentication.ToString)
        SetConfigValue("EmailUserName", setup.UserName)
        SetConfigValue("EmailPassword", setup.Password)
        SetConfigValue("EmailRequiresSSL", setup.RequiresSSL.ToString)
        SetConfigValue("EmailFromEmail", setup.FromEmail)
        SetConfigValue("EmailRecipients", setup.GetRecipientString())
    End Sub

    ''' <summary>
    ''' "" and Nothing give False; text other than True or False makes Boolean.Parse throw.
    ''' </summary>
    Public Shared Function nzBool(ByVal value As String) As Boolean
        If value = "" Then Return False
        Return Boolean.Parse(value)
    End Function

    ''' <summary>
    ''' The Config Folder (ReadFromDirectory): it holds Logs, the ROI report, the files of a
    ''' Manual Import, the data sources and the completed folders.
    ''' </summary>
    Public Shared Function SourceFolder() As String
        Return EnsureFolder(GetConfigValue("ReadFromDirectory", AppDomain.CurrentDomain.BaseDirectory))
    End Function

    ''' <summary>
    ''' Holds a folder per data source, each with a folder per CSV spec.
    ''' </summary>
    Public Shared Function DataSourcesDirectory() As String
        Return EnsureFolder(Path.Combine(SourceFolder(), "DataSources"))
    End Function

    Public Shared Function CompletedSuccessDirectory() As String
        Return EnsureFolder(Path.Combine(SourceFolder(), "Completed Success"))
    End Function

    Public Shared Function CompletedErrorsDirectory() As String
        Return EnsureFolder(Path.Combine(SourceFolder(), "Completed Errors"))
    End Function

    Private Shared Function EnsureFolder(ByVal folder As String) As String
        If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
        Return folder
    End Function
End Class
