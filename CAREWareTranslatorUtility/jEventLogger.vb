' Appends timestamped messages to one log file per local calendar day, inside a Logs folder under
' ConfigManager.SourceFolder. All the work runs through the Shared LogEvent. It makes sure the
' folder exists and builds today's file name. When that file is new, it writes a banner header
' first. It then appends the trimmed message on its own line with a timestamp.
Imports System.IO

Public Class jEventLogger

    Private mCurrentFileName As String
    Private UseTimeStamp As Boolean
    Public Shared ReadOnly Property LogFileDirectory() As String
        Get
            ' Recomputed on every access, so the folder follows the current value of
            ' ConfigManager.SourceFolder.
            Return Path.Combine(ConfigManager.SourceFolder, "Logs")
        End Get
    End Property
    Dim messageCache As List(Of String) = Nothing
    Private mEventsLog As jEventLogger = Nothing

    Public Sub New(ByVal filePath As String, ByVal pUseTimeStamp As Boolean, ByVal FileHeader As String)
    End Sub

    Public Shared Sub LogEvent(ByVal message As String)
        Dim logPath As String = jEventLogger.LogFileDirectory

        If Not Directory.Exists(logPath) Then
            Directory.CreateDirectory(logPath)
        End If

        Dim sw As StreamWriter = Nothing
        Try

            Dim fileName As String = jEventLogger.TodaysFileName

            ' The banner is written only when the file is absent, so it appears once at the top of
            ' each day's file, before the first event.
            If Not File.Exists(fileName) Then
                jEventLogger.CreateTodaysFile(fileName)
            End If

            ' Opened in append mode so earlier entries survive; the Finally block closes it even
            ' when the write throws.
            sw = New StreamWriter(fileName, True)
            jEventLogger.WriteMessageToStream(message.Trim, sw, True)
        Catch ex As Exception
            Throw ex

        Finally
            If Not IsNothing(sw) Then
                sw.Close()
            End If
        End Try
    End Sub

    Private Shared Function TodaysFileName() As String

        Dim rightNow As Date = Date.Now
        ' Month and day are not zero-padded: month 3, day 5 gives events-<year>-3-5.log. Date.Now
        ' is local time, so a new file starts at local midnight.
        Dim fileName As String = "events-" & _
                                 rightNow.Year & _
                                 "-" & _
                                 CType(rightNow.Month, String) & _
                                 "-" & _
                                 CType(rightNow.Day, String) & _
                                 ".log"

        TodaysFileName = Path.Combine(jEventLogger.LogFileDirectory, fileName)

    End Function

    Private Shared Sub CreateTodaysFile(ByVal fName As String)
        Dim sw As StreamWriter = Nothing
        Try

            Dim writtenMessage As String = "-------------------------------------------------------------"
            writtenMessage = writtenMessage & _
                                vbCrLf & _
                                "Event Log file for " & _
                                Date.Now.ToLongDateString
            writtenMessage = writtenMessage & _
                                vbCrLf & _
                                "-------------------------------------------------------------"

            sw = File.CreateText(fName)
            jEventLogger.WriteMessageToStream(writtenMessage, sw, False)
            sw.Close()

        Catch ex As Exception
            Throw ex

        Finally
            If Not IsNothing(sw) Then
                sw.Close()
            End If
        End Try
    End Sub

    Private Shared Sub WriteMessageToStream(ByVal message As String, ByVal sw As StreamWriter, ByVal pUseTimeStamp As Boolean)
        Dim writtenMessage As String = ""



        If pUseTimeStamp Then
            ' The line is the current culture's default date/time text, then a tab, then the
            ' message.
            writtenMessage = New String((Date.Now.ToString & vbTab & message).ToCharArray)
        Else
            writtenMessage = New String(message.ToCharArray)
        End If
        sw.WriteLine(writtenMessage)
    End Sub

End Class
