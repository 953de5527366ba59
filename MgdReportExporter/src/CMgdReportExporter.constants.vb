''' <summary>
''' Holds the integer codes shared across the exporter. The export codes are compared against
''' CMgdReportExporter.ExportFormat, which maps only print, PDF, RTF, Word and tabular Excel 7.0 to
''' their own output and sends any other code to PDF. The log levels are single bits that CLogger
''' tests against its mask. The size limit and note drive the log's rotation to a .bak backup once
''' the file reaches 4,194,304 bytes.
''' </summary>
Friend Class Constants

#Region " Public Contants"

    ' --------------------------------------
    ' report export options
    ' --------------------------------------
    Public Const PRINT_REPORT As Integer = 0
    Public Const PDF_FORMAT As Integer = 1
    Public Const XML_FORMAT As Integer = 2
    Public Const EXCEL50_FORMAT As Integer = 3
    Public Const CSV_FORMAT As Integer = 4
    Public Const CRYSTAL_REPORT_FORMAT As Integer = 5
    Public Const CRYSTAL_REPORT_FORMAT_7 As Integer = 6
    Public Const EXCEL50_TABULAR_FORMAT As Integer = 7
    Public Const EXCEL70_FORMAT As Integer = 8
    Public Const EXCEL70_TABULAR_FORMAT As Integer = 9
    Public Const EXCEL80_FORMAT As Integer = 10
    Public Const EXCEL80_TABULAR_FORMAT As Integer = 11
    Public Const WORD_FORMAT As Integer = 12
    Public Const RTF_FORMAT As Integer = 13

    Public Const TIME_OUT As Integer = 2000

    ' --------------------------------------
    ' Log file related constants
    ' --------------------------------------
    Public Const SCH_INFORMATIONAL As Integer = &H4
    Public Const SCH_ERROR As Integer = &H1
    Public Const SCH_WARNING As Integer = &H2
    Public Const SCH_DEBUGGING As Integer = &H8
    Public Const SCH_VERBOSE As Integer = &H10

    Public Const SCH_LOG_FILE_SIZE As Integer = 4194304 '4MB
    Public Const SCH_OVER_WRT_NOTE As String = "************ Begins From Here (Max size reached-backup file MgdReportExporter.bak)**************"

#End Region

#Region " Private Contants"

#End Region

End Class
