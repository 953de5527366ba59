' Stand-in for the report engine's shared option types (no registry serves them). Plain holders
' of the export settings that ReportDocument.Export reads.
Namespace [Shared]

    Public Enum ExportFormatType
        PortableDocFormat
        RichText
        WordForWindows
        Excel
    End Enum

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Enum OpenReportMethod
        OpenReportByDefault
    End Enum

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property FormatOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property DestinationOptions As Object
    End Class

    Public Class PdfRtfWordFormatOptions
        Public Property UsePageRange As Boolean
    End Class

    Public Class ExcelFormatOptions
        Public Property ExcelTabHasColumnHeadings As Boolean
        Public Property ExcelUseConstantColumnWidth As Boolean
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

End Namespace
