Imports System.IO
Imports Xunit

Public Class LoggerTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    ''' <summary>
    ''' The first assertions at 721 expect records up to INFORMATIONAL to be written with the level
    ''' this constructor receives.
    ''' </summary>
    Private ReadOnly m_Logger As New CLogger("MgdReportExporter.log", 0)

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        m_Logger.SetLogPath(m_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    Private Function LogLines(ByVal fileName As String) As String()
        ' Empty entries are dropped, so blank lines in the header do not shift the indices used at
        ' 755.
        Return File.ReadAllText(Path.Combine(m_Folder, fileName)).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Function LoggedMessages() As String
        ' One record is logged for each single-bit level. The file is then deleted, so each call
        ' returns only its own records.
        For Each level As Integer In {1, 2, 4, 8, 16}
            m_Logger.Log(level, "level " & level)
        Next
        Dim text As String = File.ReadAllText(Path.Combine(m_Folder, "MgdReportExporter.log"))
        File.Delete(Path.Combine(m_Folder, "MgdReportExporter.log"))
        Return text
    End Function

    <Fact>
    Public Sub LevelsOneToFiveAreCumulativeMasksAndOtherValuesRawMasks()
        Dim text As String = LoggedMessages()
        Assert.Contains(vbTab & "INFORMATIONAL" & vbTab, text)
        Assert.DoesNotContain("level 8", text)

        ' Level 2 is cumulative: levels 1 and 2 (ERROR and WARNING) are expected, and level 4 is
        ' not.
        m_Logger.SetLogLevel(2)
        text = LoggedMessages()
        Assert.Contains(vbTab & "ERROR" & vbTab & vbTab, text)
        Assert.Contains(vbTab & "WARNING" & vbTab & vbTab, text)
        Assert.DoesNotContain("level 4", text)

        m_Logger.SetLogLevel(4)
        text = LoggedMessages()
        Assert.Contains(vbTab & "DEBUGGING" & vbTab, text)
        Assert.DoesNotContain("level 16", text)

        ' &H12 is 18, outside 1 to 5, so it is used as a raw mask with bits 2 and 16. The search
        ' text "level 1" followed by a tab keeps "level 16" from matching.
        m_Logger.SetLogLevel(&H12)
        text = LoggedMessages()
        Assert.Contains(vbTab & "INFO_VERBOSE" & vbTab, text)
        Assert.Contains("level 2", text)
        Assert.DoesNotContain("level 1" & vbTab, text)
        Assert.DoesNotContain("level 8", text)
    End Sub

    <Fact>
    Public Sub RollsOverAt4MBToTheBakFileAndNumbersAnewAfterTheHeader()
        Dim logFile As String = Path.Combine(m_Folder, "MgdReportExporter.log")
        ' The file is preloaded with exactly 4 MiB (4,194,304 bytes). The next Log is expected to
        ' move it whole to the .bak file and start a new file with a header.
        File.WriteAllText(logFile, New String("x"c, 4 * 1024 * 1024))

        Assert.True(m_Logger.Log(1, "first"))
        Assert.Equal(4 * 1024 * 1024, New FileInfo(Path.Combine(m_Folder, "MgdReportExporter.bak")).Length)
        Assert.Contains("Begins From Here", File.ReadAllText(logFile))

        m_Logger.Log(2, "second")
        Dim lines As String() = LogLines("MgdReportExporter.log")
        ' After the header, numbering is expected to start anew: the first record carries 2 and
        ' the next 3. Each record line ends with a tab after the message.
        Assert.StartsWith("[SeqID]", lines(1))
        Assert.StartsWith("2" & vbTab & "ERROR", lines(2))
        Assert.EndsWith("first" & vbTab, lines(2))
        Assert.StartsWith("3" & vbTab & "WARNING", lines(3))

        ' Without SetLogPath the backup is made beside the file the logger was given.
        Dim custom As New CLogger(Path.Combine(m_Folder, "custom.log"), 0)
        File.WriteAllText(Path.Combine(m_Folder, "custom.log"), New String("x"c, 4 * 1024 * 1024))
        Assert.True(custom.Log(1, "first"))
        Assert.Equal(4 * 1024 * 1024, New FileInfo(Path.Combine(m_Folder, "custom.bak")).Length)
        Assert.EndsWith("first" & vbTab, LogLines("custom.log")(2))
    End Sub
End Class
