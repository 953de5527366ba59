' Declares the COM interface, bound by InterfaceId, that CMgdReportExporter implements.
Imports System.Runtime.InteropServices

<Guid(CMgdReportExporter.InterfaceId)> Public Interface IExportPrintReport
    Function ExportPrintReport() As Boolean
End Interface
