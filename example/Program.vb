' Example host: does the host program's part for the report components. It reads a CSV file
' (first line field names, then rows) into an ADODB recordset and hands it to the component.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports MgdReportExporter
Imports syvoNia

Module Program

    ''' <summary>
    ''' Returns 0 after a run, 2 for a usage error, and 1 when any exception escapes, after printing
    ''' its message.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        Try
            ' export needs the command, template, data file, export path and format. view needs
            ' the command, config, data file and at least one request.
            If args.Length >= 5 AndAlso args(0) = "export" Then Return Export(args)
            If args.Length >= 4 AndAlso args(0) = "view" Then Return View(args)
            Console.Error.WriteLine("usage: Example.exe export <template> <data.csv> <exportPath> <format> [user] [startDate] [endDate] [logFolder] [logLevel]")
            Console.Error.WriteLine("       Example.exe view <managerConfig.xml> <data.csv> <request.xml> [<request.xml> ...]")
            Return 2
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Private Function Export(ByVal args As String()) As Integer
        Dim exporter As New CMgdReportExporter
        ' Logging is configured before the other properties so that their setters log into that
        ' folder at that level.
        If args.Length > 8 Then exporter.LoggingPath = args(8)
        If args.Length > 9 Then exporter.LoggingLevel = CInt(args(9))
        exporter.ReportTemplatePath = args(1)
        exporter.ExportPath = args(3)
        exporter.ExportFormat = CInt(args(4))
        If args.Length > 5 Then exporter.UserID = args(5)
        If args.Length > 6 Then exporter.ContentStartDate = args(6)
        If args.Length > 7 Then exporter.ContentEndDate = args(7)
        Dim data As ADODB.Recordset = ReadCsv(args(2))
        ' The setter keeps a clone, and a successful run closes only that clone. The host
        ' therefore still has to close its own recordset at 806.
        exporter.ReportRecordSet = data
        Console.WriteLine("ExportPrintReport returned " & exporter.ExportPrintReport())
        ' ExportPath is printed as it was set, without the extension the export added.
        Console.WriteLine("ExportPath = " & exporter.ExportPath)
        data.Close()
        Return 0
    End Function

    ' Each viewer closes its recordset, so every request gets its own.
    Private Function View(ByVal args As String()) As Integer
        Dim manager As New hrcViewerManager
        Console.WriteLine("initManager returned " & manager.initManager(File.ReadAllText(args(1))))
        For i As Integer = 3 To args.Length - 1
            Dim viewerID As String = manager.viewReport(ReadCsv(args(2)), File.ReadAllText(args(i)))
            Console.WriteLine("viewReport returned '" & viewerID & "', active viewers: " & manager.getNumActiveViewers())
        Next
        ' Pump window messages until every viewer is closed (Esc) or a line is read.
        Dim input As Tasks.Task(Of String) = Tasks.Task.Run(Function() Console.In.ReadLine())
        ' The loop runs while any viewer is active and no line has been read. At end of input
        ' ReadLine gives Nothing, and that does not end the loop.
        Do While manager.getNumActiveViewers() > 0 AndAlso Not (input.IsCompleted AndAlso input.Result IsNot Nothing)
            ' DoEvents lets viewer windows owned by this thread handle their messages. Sleeping 20
            ' ms avoids a busy spin.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Console.WriteLine("closeAllActiveViewers returned " & manager.closeAllActiveViewers())
        Return 0
    End Function

    Private Function ReadCsv(ByVal fileName As String) As ADODB.Recordset
        Dim lines As String() = File.ReadAllLines(fileName)
        Dim data As New ADODB.Recordset
        For Each name As String In lines(0).Split(","c)
            data.Fields.Append(name, ADODB.DataTypeEnum.adVarWChar, 255)
        Next
        data.Open()
        For i As Integer = 1 To lines.Length - 1
            If lines(i) = "" Then Continue For
            Dim values As String() = lines(i).Split(","c)
            data.AddNew()
            For j As Integer = 0 To values.Length - 1
                data.Fields(j).Value = values(j)
            Next
            data.Update()
        Next
        ' Update leaves the cursor on the last added row, so it is moved back to the first.
        data.MoveFirst()
        Return data
    End Function

End Module
