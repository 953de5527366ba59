' Stand-in for the report engine (a renderer is not rebuilt). A template is a plain text file:
' the first line a title, each further line the name of one formula field. The report's text is
' the title, one "name = text" line per formula field, a line of the data's field names and one
' line per row; Export writes it to a disk file, PrintToPrinter to standard output. A loaded
' template stays open, shared for reading only, until Close or Dispose.
Imports System.IO
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalReports.Engine

    Public Class ReportDocument
        Private m_Title As String = ""
        Private m_Columns As New List(Of String)
        Private m_Rows As New List(Of String())
        Private m_File As FileStream

        Public ReadOnly Property ReportOptions As New ReportOptions
        Public ReadOnly Property ExportOptions As New ExportOptions
        Public ReadOnly Property DataDefinition As New DataDefinition

        ' Fails on a missing file, as the engine does.
        Public Sub Load(ByVal filename As String, Optional ByVal openMethod As OpenReportMethod = OpenReportMethod.OpenReportByDefault)
            m_File = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim lines As String() = New StreamReader(m_File).ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.None)
            m_Title = If(lines.Length > 0, lines(0), "")
            DataDefinition.FormulaFields.Clear()
            For i As Integer = 1 To lines.Length - 1
                If lines(i).Trim() <> "" Then DataDefinition.FormulaFields.Add(lines(i).Trim())
            Next
            Refresh()
        End Sub

        ' Discards the data taken so far.
        Public Sub Refresh()
            m_Columns = New List(Of String)
            m_Rows = New List(Of String())
        End Sub

        ' Takes the rows as they are now, through a clone, so the caller's cursor does not move.
        Public Sub SetDataSource(ByVal dataSource As ADODB.Recordset)
            Dim reader As ADODB.Recordset = dataSource.Clone(ADODB.LockTypeEnum.adLockReadOnly)
            Refresh()
            For i As Integer = 0 To reader.Fields.Count - 1
                m_Columns.Add(reader.Fields(i).Name)
            Next
            Do While Not reader.EOF
                Dim row(reader.Fields.Count - 1) As String
                For i As Integer = 0 To row.Length - 1
                    row(i) = Convert.ToString(reader.Fields(i).Value)
                Next
                m_Rows.Add(row)
                reader.MoveNext()
            Loop
            reader.Close()
        End Sub

        Public Sub Export()
            Dim destination As DiskFileDestinationOptions = CType(ExportOptions.DestinationOptions, DiskFileDestinationOptions)
            File.WriteAllText(destination.DiskFileName, ExportOptions.ExportFormatType.ToString() & Environment.NewLine & ReportText())
        End Sub

        ' Standard output is the stand-in's default printer; page ranges are not kept.
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            For i As Integer = 1 To nCopies
                Console.Out.Write(ReportText())
            Next
            Console.Out.Flush()
        End Sub

        Public Sub Close()
            If m_File IsNot Nothing Then m_File.Close()
            m_File = Nothing
            m_Title = ""
            DataDefinition.FormulaFields.Clear()
            Refresh()
        End Sub

        Public Sub Dispose()
            Close()
        End Sub

        Friend Function ReportText() As String
            Dim text As New StringBuilder
            text.AppendLine(m_Title)
            For Each field As FormulaFieldDefinition In DataDefinition.FormulaFields
                text.AppendLine(field.Name & " = " & field.Text)
            Next
            text.AppendLine(String.Join(vbTab, m_Columns))
            For Each row As String() In m_Rows
                text.AppendLine(String.Join(vbTab, row))
            Next
            Return text.ToString()
        End Function
    End Class

    Public Class ReportOptions
        Public Property EnableSaveDataWithReport As Boolean
        Public Property EnableUseDummyData As Boolean
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class FormulaFieldDefinitions
        Inherits List(Of FormulaFieldDefinition)

        ' Fails for a name the template does not hold.
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Dim field As FormulaFieldDefinition = Find(Function(f) f.Name = name)
                If field Is Nothing Then Throw New ArgumentException("Invalid field name: " & name)
                Return field
            End Get
        End Property

        Friend Overloads Sub Add(ByVal name As String)
            Add(New FormulaFieldDefinition(name))
        End Sub
    End Class

    Public Class FormulaFieldDefinition
        Friend ReadOnly Name As String
        Public Property Text As String = ""

        Friend Sub New(ByVal fieldName As String)
            Name = fieldName
        End Sub
    End Class

End Namespace
