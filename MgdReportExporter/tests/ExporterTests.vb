Imports System.IO
Imports Xunit

' The logger's record counter is shared by the whole process, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ExporterTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp directory, named by a new GUID. The
    ''' template, the log and the exported files therefore never meet those of another test, and
    ''' Dispose deletes the whole folder recursively.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly m_Data As ADODB.Recordset

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        File.WriteAllLines(Template, {"Sales Report", "$UserName", "$StartDate", "$EndDate"})
        m_Data = New ADODB.Recordset
        m_Data.Fields.Append("Item", ADODB.DataTypeEnum.adVarWChar, 50)
        m_Data.Fields.Append("Amount", ADODB.DataTypeEnum.adVarWChar, 50)
        ' Fields are appended before Open because Append refuses an open recordset. Rows can only
        ' be added after Open.
        m_Data.Open()
        ' After this loop the cursor rests on the Pears row and is not moved back. The clone made
        ' by the exporter opens at the first row anyway.
        For Each row As String() In {New String() {"Apples", "3"}, New String() {"Pears", "5"}}
            m_Data.AddNew()
            m_Data.Fields(0).Value = row(0)
            m_Data.Fields("Amount").Value = row(1)
            m_Data.Update()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    Private ReadOnly Property Template As String
        Get
            Return Path.Combine(m_Folder, "report.txt")
        End Get
    End Property

    Private ReadOnly Property LogText As String
        Get
            Return File.ReadAllText(Path.Combine(m_Folder, "MgdReportExporter.log"))
        End Get
    End Property

    ''' <summary>
    ''' LoggingPath is set first and LoggingLevel second, so the verbose messages from the later
    ''' setters go to m_Folder at the chosen level. The default of 3 matches the level the
    ''' exporter's constructor uses.
    ''' </summary>
    Private Function NewExporter(ByVal format As Integer, Optional ByVal logLevel As Integer = 3) As CMgdReportExporter
        Dim exporter As New CMgdReportExporter
        exporter.LoggingPath = m_Folder
        exporter.LoggingLevel = logLevel
        exporter.ReportTemplatePath = Template
        exporter.ExportPath = Path.Combine(m_Folder, "out")
        exporter.ExportFormat = format
        exporter.UserID = "alice"
        ' The dates are given as formula expressions because the exporter assigns them to the
        ' template unchanged. Only UserID gets wrapped in quotes.
        exporter.ContentStartDate = "Date(2026,1,1)"
        exporter.ContentEndDate = "Date(2026,1,31)"
        ' This is assigned last. The setter stores a clone, so m_Data itself stays open after the
        ' run, as checked at 673.
        exporter.ReportRecordSet = m_Data
        Return exporter
    End Function

    <Fact>
    Public Sub ExportsPdfWithFormulaValuesAndRows()
        Dim exporter As CMgdReportExporter = NewExporter(1)

        Assert.True(exporter.ExportPrintReport())

        Dim lines As String() = File.ReadAllLines(Path.Combine(m_Folder, "out.pdf"))
        ' The expected lines are the format name, then the template lines with the formula values
        ' ('alice' quoted), then a tab-separated header row and the two rows added in the
        ' constructor.
        Assert.Equal({"PortableDocFormat", "Sales Report", "$UserName = 'alice'", "$StartDate = Date(2026,1,1)",
                      "$EndDate = Date(2026,1,31)", "Item" & vbTab & "Amount", "Apples" & vbTab & "3", "Pears" & vbTab & "5"}, lines)
    End Sub

    <Theory>
    <InlineData(13, ".rtf", "RichText")>
    <InlineData(12, ".doc", "WordForWindows")>
    <InlineData(9, ".xls", "Excel")>
    <InlineData(4, ".pdf", "PortableDocFormat")>
    Public Sub EachFormatExportsItsOwnFileType(ByVal format As Integer, ByVal extension As String, ByVal formatName As String)
        Dim exporter As CMgdReportExporter = NewExporter(format)

        Assert.True(exporter.ExportPrintReport())

        ' Only the first line is checked, because it names the export format type the run chose.
        Assert.Equal(formatName, File.ReadAllLines(Path.Combine(m_Folder, "out" & extension))(0))
    End Sub

    <Fact>
    Public Sub PrintsToTheDefaultPrinter()
        Dim exporter As CMgdReportExporter = NewExporter(0)
        ' Printed output is captured by redirecting Console.Out to a StringWriter. The Finally
        ' block restores it, so a failed assertion cannot leave later tests writing into the
        ' capture.
        Dim printer As New StringWriter
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(printer)
        Try
            Assert.True(exporter.ExportPrintReport())
        Finally
            System.Console.SetOut(console)
        End Try

        Assert.Contains("Sales Report", printer.ToString())
        Assert.Contains("Pears" & vbTab & "5", printer.ToString())
        ' The print branch never builds an export file name, so no out* file may appear.
        Assert.Empty(Directory.GetFiles(m_Folder, "out*"))
    End Sub

    <Fact>
    Public Sub LogsToTheLogFolderAtTheGivenLevel()
        ' At level 5 the test expects verbose records, including the property-setter messages and
        ' the record count of 2 read from the clone.
        NewExporter(1, 5).ExportPrintReport()
        Assert.Contains("INFO_VERBOSE" & vbTab, LogText)
        Assert.Contains("Export Format = 1", LogText)
        Assert.Contains("Report Record Set - Record count = 2", LogText)

        ' The log is deleted so the second run's assertions see only its own records. At level 1
        ' neither the setter messages nor informational records are expected.
        File.Delete(Path.Combine(m_Folder, "MgdReportExporter.log"))
        NewExporter(1, 1).ExportPrintReport()
        Assert.DoesNotContain("Export Format = 1", LogText)
        Assert.DoesNotContain("INFORMATIONAL", LogText)
    End Sub

    <Fact>
    Public Sub MissingTemplateIsLoggedAndRethrown()
        File.Delete(Template)
        Dim exporter As CMgdReportExporter = NewExporter(1)

        ' Load fails inside the exporter's Try, so the error is logged and rethrown, and Export is
        ' never reached.
        Assert.ThrowsAny(Of Exception)(Function() exporter.ExportPrintReport())

        Assert.Contains("ERROR" & vbTab, LogText)
        Assert.Contains("An Error occurred in ExportPrintReport", LogText)
        Assert.False(File.Exists(Path.Combine(m_Folder, "out.pdf")))
    End Sub

    <Fact>
    Public Sub RunClosesTheReportSoTheTemplateCanBeReplacedAfterSuccessOrFailure()
        Assert.True(NewExporter(1).ExportPrintReport())
        ' This write expects the template to be free again after a successful run.
        File.WriteAllText(Template, "Sales Report")

        Dim exporter As CMgdReportExporter = NewExporter(1)
        ' With ExportPath set to Nothing, the Insert call throws after the template has loaded.
        ' The run then takes the Catch path, and the write at 660 expects that path to have
        ' released the template too.
        exporter.ExportPath = Nothing
        Assert.ThrowsAny(Of Exception)(Function() exporter.ExportPrintReport())
        File.WriteAllText(Template, "Sales Report")
    End Sub

    <Fact>
    Public Sub RunClosesItsCloneAndLeavesTheCallersRecordsetOpen()
        Dim exporter As CMgdReportExporter = NewExporter(1)
        ' The getter returns the clone, not m_Data.
        Dim clone As ADODB.Recordset = exporter.ReportRecordSet

        exporter.ExportPrintReport()

        Assert.NotSame(m_Data, clone)
        Assert.Equal(ADODB.ObjectStateEnum.adStateClosed, clone.State)
        Assert.Null(exporter.ReportRecordSet)
        Assert.Equal(ADODB.ObjectStateEnum.adStateOpen, m_Data.State)
    End Sub

    <Fact>
    Public Sub FormulaFieldMissingFromTemplateWarnsAndStillExports()
        ' This template lacks $StartDate and $EndDate. Each field is set in its own Try, so the
        ' run only logs warnings, still fills $UserName and returns True.
        File.WriteAllLines(Template, {"Sales Report", "$UserName"})

        Assert.True(NewExporter(1).ExportPrintReport())

        Assert.Contains("WARNING" & vbTab, LogText)
        Assert.Contains("Error while setting ContentStartDate", LogText)
        Assert.Contains("$UserName = 'alice'", File.ReadAllText(Path.Combine(m_Folder, "out.pdf")))
    End Sub
End Class
