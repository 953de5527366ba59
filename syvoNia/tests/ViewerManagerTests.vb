Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms
Imports Xunit

' The manager's logger and the viewer windows are shared by the whole process, so tests run one
' at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the viewer manager against temporary template and log files and checks its behaviour
''' through the viewer windows it opens, the recordsets it closes and the log files it writes. xUnit
''' builds a new instance for each test, so the constructor gives every test its own folder holding
''' a one-line-title template. ManagerConfig points both help and logging at that folder, and
''' LogText reads the log back by the name that the host and base filename produce. Viewers are
''' reached through Application.OpenForms, and keys are delivered by calling the form's protected
''' OnKeyDown directly, without a message loop. Dispose closes every viewer before it deletes the
''' folder.
''' </summary>
Public Class ViewerManagerTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID per instance keeps the files of one test apart from those of any other.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly m_Manager As New hrcViewerManager

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        ' The title line comes first, then one formula field per line. The three names must match
        ' the ViewParam names in Request for the parameters to reach the report.
        File.WriteAllLines(Path.Combine(m_Folder, "report.txt"), {"Channel Report", "$UserName", "$StartDate", "$EndDate"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The viewers are closed first, which closes their report documents and releases the
        ' template files they hold open.
        m_Manager.closeAllActiveViewers()
        Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>
    ''' numLogFiles and maxSize default to 10 files of 102400 bytes each. Only the rotation test
    ''' passes smaller values.
    ''' </summary>
    Private Function ManagerConfig(ByVal logLevel As Integer, Optional ByVal numLogFiles As Integer = 10, Optional ByVal maxSize As Integer = 102400) As String
        Return "<ViewerManagerConfig version=""1.0"">" &
            "<Viewer vwrMaxNum=""5"" vwrEnableExport=""true"" vwrEnableGroupTree=""false"" vwrEnableRefresh=""true"" />" &
            "<Locale lcid=""1033"" ISOString=""en-US"" />" &
            "<Help helpRootDir=""" & m_Folder & """ helpAppMainFilename=""app.chm"" helpViewerMainFilename=""viewer.chm"" />" &
            "<Logging logRootDir=""" & m_Folder & """ logViewerBaseFilename=""viewer"" logLevel=""" & logLevel &
            """ numLogFiles=""" & numLogFiles & """ maxSizeLogFiles=""" & maxSize & """ clientHostName=""host"" />" &
            "</ViewerManagerConfig>"
    End Function

    ''' <summary>
    ''' $StartDate is enabled with "True" and $EndDate is disabled. The view test expects the first
    ''' to get its value and the second to get empty text.
    ''' </summary>
    Private Function Request() As String
        Return "<ViewerReqeustConfig version=""1.0""><ReportTemplate filename=""" & Path.Combine(m_Folder, "report.txt") & """ />" &
            "<ViewParameters><ViewParam name=""$UserName"" value=""O'Neil"" enabled=""true"" />" &
            "<ViewParam name=""$StartDate"" value=""2026-11-01"" enabled=""True"" />" &
            "<ViewParam name=""$EndDate"" value=""2026-11-30"" enabled=""false"" /></ViewParameters></ViewerReqeustConfig>"
    End Function

    ''' <summary>
    ''' The recordset has one open row, which gives the report exactly one data line.
    ''' </summary>
    Private Shared Function Data() As ADODB.Recordset
        Dim records As New ADODB.Recordset
        records.Fields.Append("Title", ADODB.DataTypeEnum.adVarWChar, 50)
        records.Fields.Append("Channel", ADODB.DataTypeEnum.adVarWChar, 50)
        records.Open()
        records.AddNew()
        records.Fields(0).Value = "Weather"
        records.Fields(1).Value = "2"
        records.Update()
        Return records
    End Function

    Private Function LogText(Optional ByVal fileNumber As Integer = 0) As String
        ' The file name is clientHostName, an underscore and logViewerBaseFilename. With this
        ' config, file 0 is host_viewer0.log.
        Return File.ReadAllText(Path.Combine(m_Folder, "host_viewer" & fileNumber & ".log"))
    End Function

    Private Shared Function LastViewer() As Form
        ' The newest open form is the viewer that the latest viewReport call opened.
        Return Application.OpenForms(Application.OpenForms.Count - 1)
    End Function

    Private Shared Sub PressKey(ByVal viewer As Form, ByVal key As Keys)
        GetType(Form).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(viewer, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub InitManagerAppliesAConfigAndRefusesOneThatDoesNotParse()
        Assert.True(m_Manager.initManager(ManagerConfig(3)))

        ' An unclosed root element fails to parse, so initManager returns False and the parse
        ' error is logged.
        Assert.False(m_Manager.initManager("<ViewerManagerConfig>"))

        Assert.Contains("XML Load Exception", LogText())
    End Sub

    <Fact>
    Public Sub ViewReportOpensAViewerShowingTheReportAndCountsIt()
        m_Manager.initManager(ManagerConfig(3))

        Dim viewerID As String = m_Manager.viewReport(Data(), Request())

        Assert.True(Guid.TryParse(viewerID, Nothing))
        Assert.Equal(1, m_Manager.getNumActiveViewers())
        Dim viewer As Form = LastViewer()
        Assert.True(viewer.Visible)
        ' Splitting on both vbLf and vbCr, with empty entries removed, yields one entry per report
        ' line whatever the line ending. For example, O'Neil arrives quoted as 'O''Neil', and the
        ' disabled $EndDate leaves "$EndDate = ".
        Dim lines As String() = viewer.Controls(0).Controls(0).Text.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"Channel Report", "$UserName = 'O''Neil'", "$StartDate = '2026-11-01'", "$EndDate = ",
                      "Title" & vbTab & "Channel", "Weather" & vbTab & "2"}, lines)

        m_Manager.viewReport(Data(), Request())
        Assert.Equal(2, m_Manager.getNumActiveViewers())
    End Sub

    <Fact>
    Public Sub RequestThatDoesNotParseOpensNothing()
        m_Manager.initManager(ManagerConfig(3))

        Assert.Null(m_Manager.viewReport(Data(), "<ViewerReqeustConfig"))

        Assert.Equal(0, m_Manager.getNumActiveViewers())
    End Sub

    <Fact>
    Public Sub CloseAllActiveViewersClosesEveryViewerAndItsRecordset()
        m_Manager.initManager(ManagerConfig(3))
        Dim first As ADODB.Recordset = Data()
        Dim second As ADODB.Recordset = Data()
        m_Manager.viewReport(first, Request())
        m_Manager.viewReport(second, Request())
        Dim report As ReportDocument = CType(CType(LastViewer().Controls(0), CrystalReportViewer).ReportSource, ReportDocument)

        ' Closing returns 0, and no viewer is counted afterwards.
        Assert.Equal(0, m_Manager.closeAllActiveViewers())

        Assert.Equal(0, m_Manager.getNumActiveViewers())
        Assert.Equal(ADODB.ObjectStateEnum.adStateClosed, first.State)
        Assert.Equal(ADODB.ObjectStateEnum.adStateClosed, second.State)
        ' Closing a ReportDocument clears its formula fields, so an empty list shows the report
        ' itself was closed.
        Assert.Empty(report.DataDefinition.FormulaFields)
    End Sub

    <Fact>
    Public Sub EscClosesTheViewerWhichLeavesTheListThroughItsClosedEvent()
        m_Manager.initManager(ManagerConfig(3))
        Dim records As ADODB.Recordset = Data()
        m_Manager.viewReport(Data(), Request())
        m_Manager.viewReport(records, Request())

        ' Esc closes only the newest viewer. The count falls from 2 to 1, and only that viewer's
        ' recordset ends up closed.
        PressKey(LastViewer(), Keys.Escape)

        Assert.Equal(1, m_Manager.getNumActiveViewers())
        Assert.Equal(ADODB.ObjectStateEnum.adStateClosed, records.State)
    End Sub

    <Fact>
    Public Sub F1CallsHelpWithTheConfiguredFile()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", "touch")
        m_Manager.initManager(ManagerConfig(3))
        m_Manager.viewReport(Data(), Request())

        PressKey(LastViewer(), Keys.F1)

        Dim helpFile As String = Path.Combine(m_Folder, "viewer.chm")
        ' The help call runs outside the test, so the test polls up to 100 times at 50 ms, about 5
        ' seconds in all. With touch as the help viewer, the file appearing shows that help was
        ' called.
        For i As Integer = 1 To 100
            If File.Exists(helpFile) Then Exit For
            Thread.Sleep(50)
        Next
        Assert.True(File.Exists(helpFile))
    End Sub

    <Fact>
    Public Sub UnknownConfigNodeIsLoggedAndSkipped()
        m_Manager.initManager(ManagerConfig(1))

        ' An unknown Printer node does not make initManager fail, and it is still logged at level
        ' 1.
        Assert.True(m_Manager.initManager(ManagerConfig(1).Replace("</ViewerManagerConfig>", "<Printer name=""x"" /></ViewerManagerConfig>")))

        Assert.Contains("Unknown Node:Printer", LogText())
    End Sub

    <Fact>
    Public Sub LogFilesKeepOnlyMessagesAtOrBelowTheConfiguredLevel()
        m_Manager.initManager(ManagerConfig(3))
        m_Manager.viewReport(Data(), Request())

        Assert.Contains("%CHC-LOG_SUBFAC-7-UNK:Attempting to load report", LogText())
        ' At level 3, messages containing "_OnLoad" are left out while the load message above is
        ' kept.
        Assert.DoesNotContain("_OnLoad", LogText())
    End Sub

    <Fact>
    Public Sub RestartedManagerGoesOnWritingTheLastConfiguredLogFile()
        ' With files 0 and 1 already present, logging carries on in file 1 and leaves file 0
        ' empty.
        File.WriteAllText(Path.Combine(m_Folder, "host_viewer0.log"), "")
        File.WriteAllText(Path.Combine(m_Folder, "host_viewer1.log"), "")

        m_Manager.initManager(ManagerConfig(3))

        Assert.Equal("", LogText(0))
        Assert.Contains("Logging Init with", LogText(1))
    End Sub

    <Fact>
    Public Sub FullLogFileMovesOnToTheNextAndRoundsToFileZero()
        ' With 2 files of 300 bytes, writing fills file 0, moves to file 1 and then wraps back to
        ' file 0, so file 2 is never made.
        m_Manager.initManager(ManagerConfig(3, 2, 300))
        m_Manager.viewReport(Data(), Request())

        Assert.True(File.Exists(Path.Combine(m_Folder, "host_viewer1.log")))
        Assert.False(File.Exists(Path.Combine(m_Folder, "host_viewer2.log")))
        Assert.False(LogText(0).StartsWith("1: "))
        ' The upper bound of 500 leaves room for the last message to take file 0 past its 300-byte
        ' limit.
        Assert.InRange(New FileInfo(Path.Combine(m_Folder, "host_viewer0.log")).Length, 1, 300 + 200)
    End Sub
End Class
