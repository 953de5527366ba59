' Writes leveled log lines to a rotating set of numbered files named after the host and a base
' name. A message is written only when its level number is at or below the configured level.
' logMsg initializes the logger with defaults the first time it is called, unless initLogging or
' initLoggingFrmConfigObj ran first. Every write asks getCurLogFileNum for the target file, which
' moves to the next slot and deletes it when the current file reaches the size limit. Any runtime
' error in logging or init calls disableLogger, and after that all messages are dropped.
Imports System.IO
Imports System.Reflection

Public Class Logger
   ''' <summary>
   ''' Lower numbers are more severe. With the default DEBUG_LOG_LVL (3), errors, warnings and debug
   ''' messages are written, while INFORMATIONAL (4) and VERBOSE (5) are skipped.
   ''' </summary>
   Public Enum logLevels
       ERROR_LOG_LVL = 1
       WARNING_LOG_LVL
       DEBUG_LOG_LVL
       INFORMATIONAL_LOG_LVL
       VERBOSE_LOG_LVL
   End Enum
   Public Enum logTypeEnum
       lgtFile = 0
   End Enum
   Private Const RELATIVE_LOG_PATH As String = "logs"
   Private Const defaultLogLevel As logLevels = logLevels.DEBUG_LOG_LVL
   Private Const defaultNumLogFiles As Integer = 10
   ''' <summary>
   ''' 100 * 1024 = 102400 bytes per file before rotation.
   ''' </summary>
   Private Const defaultMaxSizeLogFiles As Long = 100 * BytesPerKBytes 'bytes

   Private Const BytesPerKBytes As Integer = 1024
   Private logLevel As logLevels = defaultLogLevel
   Private numLogFiles As Integer = defaultNumLogFiles
   Private maxSizeLogFiles As Long = defaultMaxSizeLogFiles
   Private logFilesPath As String
   Private loggingInit As Boolean
   Private currentLogFileNum As Integer
   Private loggingDisable As Boolean
   Private disableReason As String
   Private clientHostName As String = "HostName_Unknown"
   Private logFilesBaseName As String = "hrcViewerManager"

   Public Sub New()
       ' Logs default to a logs folder beside the assembly's directory, reached through "..\logs".
       logFilesPath = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), ("..\" & RELATIVE_LOG_PATH))
   End Sub

   ''' <summary>
   ''' log the msg to the log file
   ''' </summary>
   ''' <param name="msg"></param>
   ''' <remarks></remarks>
   Friend Sub logMsg(ByVal msg As String, Optional ByVal msgLogLevel As logLevels = Logger.logLevels.ERROR_LOG_LVL, _
                                           Optional ByVal msglogType As logTypeEnum = Logger.logTypeEnum.lgtFile)
       Dim fNum As Integer
       Dim outputMsg As String = ""
       On Error GoTo disableLoggerError
       ' Once disableLogger has run, every later message is dropped until initLogging clears the
       ' flag.
       If loggingDisable = True Then Exit Sub
       If loggingInit = True Then
           If msg <> "" And msgLogLevel <= logLevel Then
               Dim logFileName As String = Me.getCurLogFileName()
               If logFileName <> "" Then
                   'Open File and Append Data
                   fNum = FreeFile()
                   'Append Mode
                   FileOpen(fNum, logFileName, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite, -1)
                   outputMsg = Me.formatSyslogMsg(msg, msgLogLevel)
                   PrintLine(fNum, outputMsg)
                   FileClose(fNum)
               End If
           End If
           'provision for re-init - note closing of logging not issues and thus multiple inits
           'will not be called - set the loggingInit to false however so that a future call
           'will open the logging process
       ElseIf Me.loggingInit <> True Then
           ' loggingInit is set before initLogging runs. initLogging writes through logDebug,
           ' which would otherwise re-enter this branch without end.
           loggingInit = True
           Me.initLogging() 'use all default values
           ' Re-sends the original message, which now takes the initialized branch.
           Me.logMsg(msg, msgLogLevel, msglogType)
       End If
       Exit Sub
disableLoggerError:
       disableLogger(Err, 81)
   End Sub

   Friend Function initLoggingFrmConfigObj(ByVal theConfig As ViewerManagerConfigLogging) As Boolean
       If theConfig Is Nothing Then
           Return False
       Else
           ' The config values are strings converted with CInt and CLng. initLogging then ignores
           ' levels outside 1 to 5 and counts or sizes that are not positive, keeping the current
           ' settings.
           Me.initLogging(theConfig.logRootDir, theConfig.logViewerBaseFilename, _
                          CType(CInt(theConfig.logLevel), Logger.logLevels), _
                          CInt(theConfig.numLogFiles), CLng(theConfig.maxSizeLogFiles), theConfig.clientHostName)
       End If
       Return True
   End Function

   ''' <summary>
   ''' init the logger object
   ''' </summary>
   ''' <remarks></remarks>
   Friend Sub initLogging(Optional ByVal theLogFilesPath As String = "", _
                           Optional ByVal theLogFilesBaseName As String = "", _
                           Optional ByVal theLogLevel As Logger.logLevels = defaultLogLevel, _
                           Optional ByVal theNumLogFiles As Integer = defaultNumLogFiles, _
                           Optional ByVal theMaxSizeLogFiles As Long = defaultMaxSizeLogFiles, _
                           Optional ByVal theClientHostName As String = "")
       On Error GoTo disableLoggerError
       ' Only levels 1 to 5 are accepted. Any other value keeps the previous level.
       If theLogLevel > 0 And theLogLevel <= logLevels.VERBOSE_LOG_LVL Then
           logLevel = theLogLevel
       End If
       If theNumLogFiles > 0 Then
           numLogFiles = theNumLogFiles
       End If
       If theMaxSizeLogFiles > 0 Then
           maxSizeLogFiles = theMaxSizeLogFiles
       End If
       If theClientHostName <> "" Then clientHostName = theClientHostName
       ' A supplied path is used only if it already exists. Otherwise the default path is kept and
       ' created below.
       If theLogFilesPath <> "" And Directory.Exists(theLogFilesPath) Then logFilesPath = theLogFilesPath
       If theLogFilesBaseName <> "" Then logFilesBaseName = theLogFilesBaseName
       If Directory.Exists(logFilesPath) = False Then
           ' Failure to create the directory is ignored here. A later failed write then disables
           ' logging through logMsg's error handler.
           On Error Resume Next
           ' Try to create new directory if it doesn't exist
           Directory.CreateDirectory(logFilesPath)
           On Error GoTo 0
       End If
       ' Restores the rotation position from the files already on disk, so logging continues after
       ' a restart instead of starting again at file 0.
       currentLogFileNum = getLastLogFileNum()
       loggingInit = True
       loggingDisable = False
       logDebug("Logging Init with: LogLevel=" & logLevel & " ,Max# LogFiles=" & numLogFiles & " ,Max Size Per Log" & _
                           "Files=" & maxSizeLogFiles & " Bytes")
       logDebug("Log Files Path: '" & logFilesPath & "'")
       Exit Sub
disableLoggerError:
       disableLogger(Err, 82)
   End Sub

   Private Sub disableLogger(ByVal err As ErrObject, ByVal errID As Integer)
       Dim disableMsg As String
       ' After this, logMsg returns at once. The reason is kept so loggerToString can report it.
       loggingDisable = True
       disableReason = modGlobals.formatVBError(err)
       disableMsg = "Logging will be disabled due to:" & disableReason & vbCrLf & vbCrLf & Me.loggerToString()
   End Sub

   Private Function formatSyslogMsg(ByVal msg As String, _
                                   ByVal msgLogLevel As logLevels) As String
       ' Static, so numbering starts at 1 and keeps counting across calls. An error-level line
       ' looks like "1: <date> %CHC-LOG_SUBFAC-3-UNK:msg".
       Static msgIdCounter As Long
       Dim outputMsg As String
       msgIdCounter += 1
       outputMsg = msgIdCounter & ": "
       outputMsg = outputMsg & Format$(Now, "General Date")
       outputMsg = outputMsg & " %CHC-LOG_SUBFAC-" & getSysLogSeverity(msgLogLevel) & "-UNK:"
       outputMsg = outputMsg & msg
       Return outputMsg
   End Function

   Private Function formatLogMsg(ByVal msg As String, _
                                 ByVal msgLogLevel As logLevels) As String
       Static logMsgIdCounter As Long
       Dim outputMsg As String
       logMsgIdCounter += 1
       outputMsg = logMsgIdCounter & ": "
       outputMsg = outputMsg & "[" & Format$(Now, "General Date") & "]," & vbTab
       outputMsg = outputMsg & getLogLevelName(msgLogLevel) & "," & vbTab
       outputMsg = outputMsg & msg
       Return outputMsg
   End Function
   ''' <summary>
   ''' Maps levels to syslog-style severity numbers: error 3, warning 4, and debug, informational
   ''' and verbose all 7.
   ''' </summary>
   Private Function getSysLogSeverity(ByVal level As logLevels) As Integer
       Select Case level
           Case logLevels.ERROR_LOG_LVL
               Return 3
           Case logLevels.WARNING_LOG_LVL
               Return 4
           Case logLevels.DEBUG_LOG_LVL
               Return 7
           Case Else 'logLevels.INFORMATIONAL_LOG_LVL
               Return 7
       End Select
   End Function

   Private Function getLogLevelName(ByVal level As logLevels) As String
       Select Case level
           Case logLevels.ERROR_LOG_LVL
               Return "ERROR  "
           Case logLevels.DEBUG_LOG_LVL
               Return "DEBUG  "
           Case logLevels.WARNING_LOG_LVL
               Return "WARNING"
           Case logLevels.INFORMATIONAL_LOG_LVL
               Return "INFORM "
           Case Else
               Return "DEBUG  "
       End Select
   End Function

   ''' <summary>
   ''' Picks the file to write to. It stays on the current number while that file is under the size
   ''' limit. When the file is full, it advances circularly and empties the next slot. Example with
   ''' numLogFiles=10: if file 9 is full, (9+1) Mod 10 = 0, file 0 is deleted, and writing restarts
   ''' there.
   ''' </summary>
   Private Function getCurLogFileNum() As Integer
       Dim lastFileNum As Integer
       Dim newCurLogFileNum As Integer
       If currentLogFileNum >= 0 And currentLogFileNum <= numLogFiles Then
           lastFileNum = currentLogFileNum
       Else
           lastFileNum = -1
       End If
       ' An out-of-range current number becomes file 0.
       If lastFileNum = -1 Then
           newCurLogFileNum = 0
       ElseIf hasSpaceForNewData(getLogFileName(lastFileNum)) = False Then
           ' Add one to the file number, then mod it by the maximum number of files to implement circular array
           newCurLogFileNum = (lastFileNum + 1) Mod numLogFiles
           ' The next slot is deleted before writing, so the append starts on an empty file
           ' instead of one that is already full.
           File.Delete(getLogFileName(newCurLogFileNum))
       Else
           newCurLogFileNum = lastFileNum
       End If
       currentLogFileNum = newCurLogFileNum
       Return newCurLogFileNum
   End Function

   Private Function getCurLogFileName() As String
       Return getLogFileName(getCurLogFileNum())
   End Function

   ''' <summary>
   ''' Returns the index just below the first missing file. If files 0, 1 and 2 exist, counter stops
   ''' at 3 and 2 is returned. If no file exists, -1 is returned, which getCurLogFileNum turns into
   ''' 0.
   ''' </summary>
   Private Function getLastLogFileNum() As Integer
       Dim counter As Integer
       'find last file that we are current at writing to - centered around currentLogFileNum
       For counter = 0 To numLogFiles
           If File.Exists(getLogFileName(counter)) = False Then Exit For
       Next
       'if all files had data in them to go to new files we start deleting at the start of the log files
       ' and loop around
       If counter > numLogFiles Then
           For counter = 0 To numLogFiles
               ' When every file exists, the scan instead stops at the first file still under the
               ' size limit.
               If hasSpaceForNewData(getLogFileName(counter)) = True Then Exit For
           Next
       End If
       If counter > numLogFiles Then
           'this means that all files are used so far - delete the first one
           File.Delete(getLogFileName(0))
           ' When every file is full, file 0 is emptied. Setting counter to 1 makes the function
           ' return 0.
           counter = 1
       End If
       Return counter - 1
   End Function
   Private Function getLastLogFileName() As String
       Return getLogFileName(getLastLogFileNum())
   End Function
   ''' <summary>
   ''' Builds names such as "HostName_Unknown_hrcViewerManager0.log". -1 gives "", which logMsg
   ''' takes as no file to write.
   ''' </summary>
   Friend Function getLogFileName(ByVal fileNum As Integer) As String
       If fileNum <> -1 Then
           Return Path.Combine(logFilesPath, _
                                clientHostName & "_" & logFilesBaseName & fileNum & ".log")
       Else
           Return ""
       End If
   End Function
   ''' <summary>
   ''' A missing file counts as having space. An existing file counts as full once its length in
   ''' bytes (LOF) reaches maxSizeLogFiles, so a file of exactly 102400 bytes is full by default.
   ''' </summary>
   Private Function hasSpaceForNewData(ByVal fileName As String) As Boolean
       Dim hasSpace As Boolean = False
       Dim fNum As Integer
       fNum = FreeFile()
       If File.Exists(fileName) Then
           FileOpen(fNum, fileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
           If LOF(fNum) >= maxSizeLogFiles Then
               hasSpace = False
           Else
               hasSpace = True
           End If
           FileClose(fNum)
       Else
           hasSpace = True
       End If
       Return hasSpace
   End Function
   Friend Sub logError(ByVal msg As String)
       Me.logMsg(msg, logLevels.ERROR_LOG_LVL)
   End Sub
   Friend Sub logDebug(ByVal msg As String)
       Me.logMsg(msg, logLevels.DEBUG_LOG_LVL)
   End Sub
   Friend Sub logWarning(ByVal msg As String)
       Me.logMsg(msg, logLevels.WARNING_LOG_LVL)
   End Sub
   Friend Sub logInfo(ByVal msg As String)
       Me.logMsg(msg, logLevels.INFORMATIONAL_LOG_LVL)
   End Sub
   Friend Sub logVerbose(ByVal msg As String)
       Me.logMsg(msg, logLevels.VERBOSE_LOG_LVL)
   End Sub

   ''' <summary>
   ''' Errors are skipped so that a report can still be built from within disableLogger. The size is
   ''' shown in KB, for example 102400 / 1024 = 100.
   ''' </summary>
   Friend Function loggerToString() As String
       Dim result As String
       On Error Resume Next
       result = ""
       result = result & "Current Log Directory=" & logFilesPath & vbCrLf
       result = result & "Current Log File Name=" & getLogFileName(currentLogFileNum) & vbCrLf
       result = result & "Current Log Level=" & logLevel & vbCrLf
       result = result & "Current Max Number Log Files=" & numLogFiles & vbCrLf
       result = result & "Current Max Size (KB) Per Log File=" & CLng((maxSizeLogFiles / BytesPerKBytes)) & vbCrLf
       If loggingDisable = True Then result = result & "Logging Disable Reason=" & disableReason & vbCrLf
       Return result
   End Function
End Class
