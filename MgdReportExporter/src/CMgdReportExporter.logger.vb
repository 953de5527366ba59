' Writes tab-separated, numbered records to a text log file, filtering each message by a bitmask
' of levels. Each Log call opens the file through Init, appends, and closes it again through
' DeInit in its Finally, so no handle stays open between calls. The sequence counter is Shared, so
' every CLogger in the process numbers records from one counter, and a header row is written
' whenever that counter is zero. At the size limit in Constants the file is copied to a .bak file,
' deleted and restarted with a note.
Imports System.IO

Public Class CLogger
#Region " Member Variables"

    Private m_strLogFileName As String
    Private m_strLogFilePath As String
    Private m_nLogLevel As Integer
    Private m_logFileStream As System.IO.FileStream
    Private m_fileLogger As System.IO.StreamWriter
    ''' <summary>
    ''' Zero means the next write starts with a header row; the header itself takes number 1, so the
    ''' first record after it is numbered 2.
    ''' </summary>
    Private Shared m_nSeqID As Int32

#End Region

#Region " Constructor and Destructor "

    ''' <summary>
    ''' A Nothing name falls back to the default file in the current directory, while an empty
    ''' string is kept as given. Levels 1 to 4 become cumulative masks, so 3 gives 7 and lets ERROR,
    ''' WARNING and INFORMATIONAL through; 0 also becomes 7, and any other value, such as 6, is kept
    ''' as a raw mask.
    ''' </summary>
    Public Sub New(ByVal strLogFileName As String, ByVal nLogLevel As Integer)
        MyBase.New()
        Try

            'If a default name is not given, then use the standard name otherwise use the given one.
            If strLogFileName Is Nothing Then
                Me.m_strLogFileName = "MgdReportExporter.log"
            Else
                Me.m_strLogFileName = strLogFileName
            End If

            If nLogLevel = 0 Then
                Me.m_nLogLevel = 7
            Else
                Me.m_nLogLevel = nLogLevel


                If m_nLogLevel = 1 Then
                    Me.m_nLogLevel = &H1 '1

                ElseIf m_nLogLevel = 2 Then
                    Me.m_nLogLevel = &H3 '1+2

                ElseIf m_nLogLevel = 3 Then
                    Me.m_nLogLevel = &H7 '1+2+4

                ElseIf m_nLogLevel = 4 Then
                    Me.m_nLogLevel = &HF '1+2+4+8

                End If
            End If
        Catch exception As Exception
            'Throw the excpetion from here so that no object can be created and no further testing is needed.
            Throw exception
        End Try
    End Sub

#End Region

#Region " Exposed Methods "

    ''' <summary>
    ''' Creates only what is missing, so a second call on an open logger changes nothing. Append
    ''' mode keeps existing content and ReadWrite sharing leaves the file open to other readers and
    ''' writers. On failure both objects are closed and cleared and False is returned, which Log
    ''' sees as a Nothing writer and so skips the write.
    ''' </summary>
    Public Function Init() As Boolean
        Try

            If ((m_logFileStream Is Nothing) = True) Then
                m_logFileStream = System.IO.File.Open(m_strLogFileName, System.IO.FileMode.Append, _
                   System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
            End If

            ' Simply return false if log file could not be created
            If m_fileLogger Is Nothing Then
                m_fileLogger = New System.IO.StreamWriter(m_logFileStream)
            End If

            Return True

        Catch exception As Exception
            If Not (Me.m_logFileStream Is Nothing) Then
                Me.m_logFileStream.Close()

                Me.m_logFileStream = Nothing
            End If

            If Not (Me.m_fileLogger Is Nothing) Then
                Me.m_fileLogger.Close()
                Me.m_fileLogger = Nothing
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' The writer is closed before the stream so its buffered text reaches the file first; both
    ''' references are cleared so the next Init reopens the file.
    ''' </summary>
    Public Function DeInit() As Boolean
        Try

            If Not (Me.m_fileLogger Is Nothing) Then
                Me.m_fileLogger.Close()
                Me.m_fileLogger = Nothing
            End If

            If (Me.m_logFileStream Is Nothing) = False Then
                Me.m_logFileStream.Close()
                Me.m_logFileStream = Nothing
            End If

            Return True
        Catch exception As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole file name, so a name given to the constructor is dropped; it takes effect
    ''' on the next Log call because the file is reopened each time.
    ''' </summary>
    Public Sub SetLogPath(ByVal strLogPath As String)
        m_strLogFilePath = strLogPath
        m_strLogFileName = strLogPath & "\\" & "MgdReportExporter.log"
    End Sub

    ''' <summary>
    ''' Same mapping as the constructor plus level 5, which gives 0x1F and lets VERBOSE through;
    ''' unlike the constructor, 0 is kept and then filters out every message.
    ''' </summary>
    Public Sub SetLogLevel(ByVal nLogLevel As Integer)
        Me.m_nLogLevel = nLogLevel

        If m_nLogLevel = 1 Then

            Me.m_nLogLevel = &H1 '1
        ElseIf m_nLogLevel = 2 Then

            Me.m_nLogLevel = &H3 '1+2

        ElseIf m_nLogLevel = 3 Then

            Me.m_nLogLevel = &H7 '1+2+4

        ElseIf m_nLogLevel = 4 Then
            Me.m_nLogLevel = &HF '1+2+4+8

        ElseIf m_nLogLevel = 5 Then
            Me.m_nLogLevel = &H1F '1+2+4+8+0x10

        End If
    End Sub

    ''' <summary>
    ''' Matches exactly one level bit, so a combined value such as 3 yields UNKNOWN; the shorter
    ''' ERROR and WARNING names get an extra tab.
    ''' </summary>
    Public Function GetMessageLevelString(ByVal nLevel As Integer) As String

        Dim strMessageLevel As System.String = "UNKNOWN"

        If (nLevel = Constants.SCH_INFORMATIONAL) Then
            strMessageLevel = "INFORMATIONAL"
        ElseIf (nLevel = Constants.SCH_ERROR) Then
            strMessageLevel = "ERROR" & vbTab
        ElseIf (nLevel = Constants.SCH_DEBUGGING) Then
            strMessageLevel = "DEBUGGING"
        ElseIf (nLevel = Constants.SCH_WARNING) Then
            strMessageLevel = "WARNING" & vbTab
        ElseIf (nLevel = Constants.SCH_VERBOSE) Then
            strMessageLevel = "INFO_VERBOSE"
        End If

        GetMessageLevelString = strMessageLevel

    End Function

    ''' <summary>
    ''' Returns True whenever no exception escapes, including when the writer could not be opened or
    ''' the level is filtered out. The header row is written regardless of the level filter.
    ''' </summary>
    Public Function Log(ByVal nLevel As Integer, ByVal message As String) As Boolean

        Dim strMsgLevel As String

        Try

            Init()

            If Not (Me.m_fileLogger Is Nothing) Then

                ' Length is the current file size because the stream was opened for append; at
                ' 4,194,304 bytes or more the file is rotated before this record is written.
                If (Me.m_logFileStream.Length >= Constants.SCH_LOG_FILE_SIZE) Then

                    ' Deinit the stream/writer to close the file
                    DeInit()
                    ' Resetting the counter gives the restarted file its own header and numbering
                    ' from the start.
                    m_nSeqID = 0
                    ' Copy the log file over the old backup file
                    File.Copy(m_strLogFileName, Path.ChangeExtension(m_strLogFileName, ".bak"), True)
                    ' Delte the existing log file
                    File.Delete(m_strLogFileName)

                    'Reopen the output file with prj log file; and write the starting line in the new file
                    If (Init()) Then
                        Me.m_fileLogger.WriteLine(Constants.SCH_OVER_WRT_NOTE)
                        Me.m_fileLogger.Flush()
                    End If
                    ' The caller's record follows the note and the header in the new file.
                    Return Log(nLevel, message)
                Else

                    If (m_nSeqID < 0) Then
                        m_nSeqID = 0
                    End If

                    If (m_nSeqID = 0) Then ' log the header only if it is the first thing which is being dumped into the file

                        Me.m_fileLogger.Write(vbCrLf)
                        Me.m_fileLogger.Write("[SeqID]")
                        Me.m_fileLogger.Write("{0} [Type]{1}{2}[TimeStamp]", ControlChars.Tab, ControlChars.Tab, ControlChars.Tab)
                        Me.m_fileLogger.Write("{0}{1}{2}{3}{4} [Description]", ControlChars.Tab, ControlChars.Tab, ControlChars.Tab, ControlChars.Tab, ControlChars.Tab, ControlChars.Tab)
                        Me.m_fileLogger.Flush()
                        m_nSeqID = m_nSeqID + 1

                    End If

                    ' Bitwise test: with mask 7, nLevel 8 (DEBUGGING) gives 0 and is dropped,
                    ' while nLevel 2 (WARNING) gives 2 and is written.
                    If ((Me.m_nLogLevel And nLevel) <> 0) Then

                        'Log the record# at the beginning of every record
                        m_nSeqID = m_nSeqID + 1

                        Me.m_fileLogger.Write(vbCrLf)
                        Me.m_fileLogger.Write(m_nSeqID)
                        Me.m_fileLogger.Write(ControlChars.Tab)
                        strMsgLevel = GetMessageLevelString(nLevel)
                        Me.m_fileLogger.Write(strMsgLevel)
                        Me.m_fileLogger.Write(ControlChars.Tab)
                        ' Date and time use the current culture's short formats, so the timestamp
                        ' text differs between machines.
                        Me.m_fileLogger.Write("{0}|{1}", DateTime.Now.ToShortDateString, DateTime.Now.ToShortTimeString)
                        Me.m_fileLogger.Write(ControlChars.Tab)
                        Me.m_fileLogger.Write(ControlChars.Tab)
                        Me.m_fileLogger.Write(ControlChars.Tab)
                        Me.m_fileLogger.Write(message)
                        Me.m_fileLogger.Write(ControlChars.Tab)

                        Me.m_fileLogger.Flush()
                    End If
                End If
            End If

            Log = True

        Catch exp As Exception

            Log = False

        Finally

            Me.DeInit()

        End Try

    End Function

#End Region

End Class
