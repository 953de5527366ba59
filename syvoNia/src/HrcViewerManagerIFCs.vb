' Declares the COM interfaces behind hrcViewerManager: an event interface that raises ViewerError,
' and the dispatch interface for its four calls. Both take their GUIDs from the manager's
' constants.
Imports System.Runtime.InteropServices

<Guid(hrcViewerManager.EventsId)> _
Public Interface IViewerEvents
   Event ViewerError(ByVal ErrorMessage As String)
End Interface
<Guid(hrcViewerManager.InterfaceId)> _
Friend Interface IViewer
   ''' <summary>
   ''' The fixed DispIds 1 to 4 are the dispatch numbers that COM clients bind these calls to.
   ''' </summary>
   <DispId(1)> Function initManager(ByVal xmlConfig As String) As Boolean
   <DispId(2)> Function viewReport(ByVal theSQLResults As ADODB.Recordset, ByVal xmlConfig As String) As String
   <DispId(3)> Function getNumActiveViewers() As Integer
   <DispId(4)> Function closeAllActiveViewers() As Integer
End Interface
