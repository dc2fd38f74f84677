Imports System.IO
Imports System.Reflection

''' <summary>
''' Singleton that finds, converts and files the incoming data files for every project folder.
''' </summary>
Public Class mainFileProcessor
    Private Shared mInstance As mainFileProcessor
    Private Sub New()
        'private to prevent creating a new instance
    End Sub
    ''' <summary>
    ''' Created on first use. The private constructor makes this the only instance.
    ''' </summary>
    Public Shared ReadOnly Property instance() As mainFileProcessor
        Get
            If IsNothing(mInstance) Then mInstance = New mainFileProcessor
            Return mInstance
        End Get
    End Property

    Public Sub LogEvent(pMessage As String)
        jEventLogger.LogEvent(pMessage)
    End Sub

    Public Function DestinationFilePath() As String 'the save to
        Try
            Dim saveTo = ConfigManager.GetConfigValue("SaveToDirectory", System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Output Files"))
            If Not System.IO.Directory.Exists(saveTo) Then System.IO.Directory.CreateDirectory(saveTo)
            Return saveTo
        Catch ex As Exception
            Throw New Exception("Error DestinationFilePath: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns how many errors happened since the last file that was processed and moved. It
    ''' restarts at 0 on each call, so 0 means the last processed file went through without an
    ''' error.
    ''' </summary>
    Public Function ProcessFiles() As Integer

        'this is the ctr of how many successive times there has been no file to do
        Dim cnt As Integer = 0

        'this function determines whether there is a file to process
        'if there is it calls another function to do the processing
        For Each projdirectory In Directory.GetDirectories(ConfigManager.DataSourcesDirectory) 'PProjects
            Debug.Print("DataSourcesDirectory: {0}", ConfigManager.DataSourcesDirectory)
            For Each ToDoDirectory In Directory.GetDirectories(projdirectory) 'PROJECT 12
                ' A failed move is logged but does not stop this folder, so a file already waiting
                ' in it is still processed.
                Try
                    'move any data sources and clear source dir
                    MoveSourceFiles(ToDoDirectory)
                Catch ex As Exception
                    cnt += 1
                    LogEvent("Error in MoveSourceFiles: " & ex.Message)
                End Try

                ' Only one file per processing folder is handled per call. Any others wait for
                ' later calls.
                Dim fileToProcess = GetFileToDo(ToDoDirectory)

                If fileToProcess <> "" Then
                    Try
                        'set up the csm and destfolder before the ProcessFile
                        'so that we can use the name of the new folder
                        Dim csm As New CSVSettingsManager(ToDoDirectory)

                        ' A DiffDestFolder setting for this folder overrides the configured
                        ' SaveToDirectory.
                        Dim destinationDir = csm.GetMiscSetting("DiffDestFolder")

                        If destinationDir = "" Then destinationDir = DestinationFilePath()


                        'Process
                        'passes data source templates, destin folders to be processed 
                        Dim hasErrors As Boolean = Not ProcessFile(fileToProcess, projdirectory, destinationDir)

                        ' The source file is always moved, to the error folder when ProcessFile
                        ' returned False. An existing file of the same name there is replaced.
                        MoveFile(New FileInfo(fileToProcess), Path.Combine(IIf(hasErrors, ConfigManager.CompletedErrorsDirectory, ConfigManager.CompletedSuccessDirectory), Path.GetFileName(fileToProcess)))

                        'this is the ctr of how many successive times there has been no file to do
                        cnt = 0
                    Catch ex As Exception
                        cnt += 1
                        LogEvent("Error in MoveFile: " & ex.Message)
                    End Try

                End If

            Next

        Next


        Return cnt
        'End of checking incoming directory to see if there is something to process
    End Function

    ''' <summary>
    ''' Converts each workbook in the folder and moves it to the success or error folder, so
    ''' workbooks are not moved on into processing. An exception from HandleExcelFile ends the loop
    ''' and leaves that workbook in place. MoveSourceFiles' caller logs it.
    ''' </summary>
    Private Sub splitAnyExcelFiles(pToDoDirectory As String)
        For Each item In Directory.GetFiles(pToDoDirectory)
            'clear settings file
            If Path.GetFileName(item) <> ConfigManager.SettingsFileName Then
                If Path.GetExtension(item).ToLower = ".xls" OrElse Path.GetExtension(item).ToLower = ".xlsx" Then
                    Dim hasErrors As Boolean = IsNothing(HandleExcelFile(item))
                    MoveFile(New FileInfo(item), Path.Combine(IIf(hasErrors, ConfigManager.CompletedErrorsDirectory, ConfigManager.CompletedSuccessDirectory), Path.GetFileName(item)))
                End If

            End If
        Next
    End Sub

    'search in fodler for files that are not settings
    Private Function GetFileToDo(pToDoDirectory As String) As String

        'returns the file name

        Dim result As String = ""

        ' Returns the last non-settings file in GetFiles order, which the file system decides. An
        ' empty folder gives "".
        For Each item In Directory.GetFiles(pToDoDirectory)
            'clear settings file
            If Path.GetFileName(item) <> ConfigManager.SettingsFileName Then
                result = item
            End If
        Next


        'return file found or "" if none is found
        Return result
    End Function

    ''' <summary>
    ''' sourceFolder is the project folder. Its name prefixes the output file.
    ''' </summary>
    Private Function ProcessFile(fileToProcess As String, sourceFolder As String, destFolder As String) As Boolean
        Dim result As Boolean
        Try


            ' Workbooks only go through the converter. True means it returned a list.
            If Path.GetExtension(fileToProcess).ToLower = ".xls" OrElse Path.GetExtension(fileToProcess).ToLower = ".xlsx" Then
                Return Not IsNothing(HandleExcelFile(fileToProcess))
            End If

            Dim savefilename As String = ""

            ' Example with project folder "Alpha" and file "in.txt". With SingleOutputFile set,
            ' the result is "Alpha_FileTranslation.mdb", shared by every file of the project.
            ' Otherwise it is "Alpha_in.mdb".
            If ConfigManager.nzBool(ConfigManager.GetConfigValue("SingleOutputFile", "")) Then
                savefilename = Path.GetFileName(sourceFolder) & "_FileTranslation"
            Else
                savefilename = Path.GetFileName(sourceFolder) & "_" & Path.GetFileName(fileToProcess)
            End If

            Dim destinationFile = Path.Combine(destFolder, savefilename)
            'changes extension to mdb for access db will be the result of the fileprocessor.ProcessFile
            Dim DBDestinationFile As String = Path.ChangeExtension(destinationFile, "mdb")

            'Setup the FileProcessor information.
            Dim processor As FileProcessor
            processor = New AllscriptsFileProcessor(fileToProcess, DBDestinationFile, Path.GetFileName(sourceFolder))

            If File.Exists(destFolder) Then File.Delete(destFolder)
            LogEvent("Processing file: " & fileToProcess)
            ' Any exception is logged with its stack trace and reported as False, so the caller
            ' still moves the file.
            result = processor.ProcessFile()

        Catch ex As Exception
            LogEvent("Error processing file [" & Path.GetFileName(fileToProcess) & "]: " & ex.Message & vbCrLf & "STACKTRACE:" & vbCrLf & ex.StackTrace)
            result = False
        End Try

        Return result
    End Function


    Public Sub MoveSourceFiles(ToDoDirectory As String)
        Dim csm As New CSVSettingsManager(ToDoDirectory)

        Dim searchpattern = csm.GetMiscSetting("FileMoveSearchPattern") 'Gets search pattern from settings file

        Debug.Print("csm: {0}{1}", searchpattern, vbCrLf)

        ' Without a FileMoveSourceFolder setting nothing is moved, and SplitFirst has no effect.
        If csm.GetMiscSetting("FileMoveSourceFolder") = "" Then Exit Sub

        Dim sourceDirectory = csm.GetMiscSetting("FileMoveSourceFolder")


        ' Runs before the pattern match, so converted workbooks have left the source folder before
        ' files are picked.
        If ConfigManager.nzBool(ConfigManager.GetConfigValue("SplitFirst", "")) Then
            splitAnyExcelFiles(sourceDirectory)
        End If
        Debug.Print("sourceDirectory: {0}{1}", sourceDirectory, vbCrLf)
        ' An empty search pattern moves nothing. Only the top level of the source folder is
        ' searched.
        If searchpattern <> "" Then 'If there is a search pattern from settings file
            For Each item In Directory.GetFiles(sourceDirectory, searchpattern, System.IO.SearchOption.TopDirectoryOnly) 'Then GetFiles will return on those files that met the searchpattern
                MoveFile(New FileInfo(item), Path.Combine(ToDoDirectory, Path.GetFileName(item))) 'moves it from source folder to processing folder
            Next
        End If

    End Sub


    ''' <summary>
    ''' Every failure leaves as an exception that carries the file name and stack trace in its
    ''' message.
    ''' </summary>
    Public Function HandleExcelFile(fileToProcess As String) As List(Of String)
        Try
            Dim excelConverterDllFileName As String = ConfigManager.GetConfigValue("ExcelConverter", "StandardExcelToCSVConverter.dll")
            If Not File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, excelConverterDllFileName)) Then
                If Not File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, excelConverterDllFileName)) Then
                    Throw New Exception("Invalid installation. Could not find the specified ExcelToCSVConverter dll:" & excelConverterDllFileName)
                End If
            End If

            Dim excelConverter As ExcelToCSVConverter.ExcelToCSVConverter

            ' Compared in upper case, so the configured name is matched without regard to case.
            ' Only these six names are accepted.
            Select Case excelConverterDllFileName.ToUpper
                Case "DartmouthExcelToCSVConverter.dll".ToUpper
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DartmouthExcelToCSVConverter.dll")).CreateInstance("DartmouthExcelToCSVConverter.DartmouthExcelToCSVConverter")
                Case "ServicePointExcelToCSVConverter.dll".ToUpper
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServicePointExcelToCSVConverter.dll")).CreateInstance("ServicePointExcelToCSVConverter.ServicePointExcelToCSVConverter")
                Case "GalteNia.dll".ToUpper
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalteNia.dll")).CreateInstance("GalteNia.GalteNia")
                Case "StandardExcelToCSVConverter.dll".ToUpper
                    ' This assembly's type name differs from the pattern of the others.
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StandardExcelToCSVConverter.dll")).CreateInstance("StandardExcelToCSVConverter.StandardExcelToCSVConversionManager")
                Case "DorvaVan.dll".ToUpper
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DorvaVan.dll")).CreateInstance("DorvaVan.DorvaVan")
                Case "NJ_ExcelToCSVConverter.dll".ToUpper
                    excelConverter = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NJ_ExcelToCSVConverter.dll")).CreateInstance("NJ_ExcelToCSVConverter.NJ_ExcelToCSVConverter")
                Case Else
                    Throw New Exception("Invalid ExcelToCSVConverter dll: " & excelConverterDllFileName)
            End Select


            ' CreateInstance returns Nothing when the type is not found. This call then throws,
            ' and the exception is wrapped below.
            Dim results As List(Of String) = excelConverter.CreateCSVFilesFromExcelFile(fileToProcess)

            LogEvent("Converted " & fileToProcess & " to CSV file.")
            LogEvent("Created:")
            For Each csvFile In results
                LogEvent(csvFile)
            Next
            Return results

        Catch ex As Exception
            Throw New Exception("Error processing file [" & Path.GetFileName(fileToProcess) & "]: " & ex.Message & vbCrLf & "STACKTRACE:" & vbCrLf & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Attempts to open a file and returns whether or not the file is locked 
    ''' </summary>
    ''' <param name="file">file to check</param>
    ''' <returns>
    '''     True - File is locked (This includes the file doesn't exist).
    '''     False - File is not locked 
    ''' </returns>
    ''' <remarks></remarks>
    Public Function FileIsLocked(ByVal file As System.IO.FileInfo) As Boolean
        Dim stream As System.IO.FileStream = Nothing 'need stream here so that we can make sure its closed in Finally statement

        Try
            ' FileShare.None fails while any other handle is open. A missing file raises
            ' FileNotFoundException, an IOException, so it counts as locked.
            ' UnauthorizedAccessException is not caught and reaches the caller.
            stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            'the above statement will throw an error if the file doesn't exist, or if the file is locked
        Catch IOex As System.IO.IOException
            Return True
        Finally
            If stream IsNot Nothing Then
                stream.Close() 'If we created a stream in the Try statement then we need to be sure to close it.
            End If
        End Try

        Return False 'the file is unlocked because the file is not locked and we were able to open a stream for it
    End Function
    Public Sub MoveFile(f As FileInfo, destinationFile As String)
        ' A locked file is left where it is without an exception. A later pass picks it up again.
        If Not FileIsLocked(f) Then
            Debug.Print("Moving: {0} to {1}{2}", f, destinationFile, vbCrLf)
            If File.Exists(destinationFile) Then File.Delete(destinationFile)
            File.Move(f.FullName, destinationFile)
        Else
            Debug.Print("Error Moving: {0} File is locked.", f, destinationFile, vbCrLf)
        End If
    End Sub

End Class
