' Is the COM-visible entry point that opens report viewers and keeps track of them. initManager
' parses the manager XML, configures logging from its Logging section, and passes the config to
' the ViewerList. viewReport parses a per-request XML, then gets a viewer form from the list,
' gives it the recordset and request config, and shows it. The counting and closing calls go
' straight to the ViewerList. The GUID constants here are also used by the interface declarations.
Imports System.Runtime.InteropServices

<GuidAttribute(hrcViewerManager.ClassId), _
ComVisible(True)> _
Public Class hrcViewerManager
   Implements IViewer
   Implements IViewerEvents
   Event ViewerError(ByVal ErrorMessage As String) Implements IViewerEvents.ViewerError
   Public Const ClassId As String = "453C6508-ECBC-4988-9E1D-B4390683864D"
   Public Const InterfaceId As String = "8D155716-368C-4E7F-B397-FF488EA964D4"
   Public Const EventsId As String = "D446A20D-DAD0-400B-84F9-4B49AB092EB9"

   Private mViewerList As ViewerList
   Private mVwManagerConfig As ViewerManagerConfig

   Public Sub New()
       mViewerList = New ViewerList
       mVwManagerConfig = New ViewerManagerConfig
       ' Creates the logWriter that the config factory uses to report parse errors, so it exists
       ' before any XML is parsed.
       logWriter = New Logger
   End Sub
   Public Sub New(ByVal Config As String)
       ' Chains to the parameterless constructor so the list, config and logger exist before
       ' initManager runs.
       Me.New()
       Me.initManager(Config)
   End Sub
   Public Function viewReport(ByVal theSQLResults As ADODB.Recordset, _
                              ByVal xmlConfig As String) As String Implements IViewer.viewReport
       Dim theGid As String, theFrmViewer As frmViewer
       Dim reqConfig As ViewerReqeustConfig
       Dim configFactory As HrcViewerConfigFactory
       configFactory = New HrcViewerConfigFactory
       reqConfig = configFactory.createVwReqConfigFrmXML(xmlConfig)
       ' If the request XML fails to parse, no viewer is opened, and theGid, never assigned, is
       ' returned as Nothing.
       If reqConfig Is Nothing = False Then
           theFrmViewer = mViewerList.getViewer(theGid, True)
           theFrmViewer.SQLResults = theSQLResults
           theFrmViewer.vwrViewConfig = reqConfig
           theFrmViewer.Show()
       End If
       Return theGid
   End Function
   Public Function getNumActiveViewers() As Integer Implements IViewer.getNumActiveViewers
       Return mViewerList.getCount()
   End Function
   Public Function closeAllActiveViewers() As Integer Implements IViewer.closeAllActiveViewers
       Return mViewerList.closeActiveViewer_s("")
   End Function
   Public Function initManager(ByVal xmlConfig As String) As Boolean Implements IViewer.initManager
       Dim configFactory As HrcViewerConfigFactory
       configFactory = New HrcViewerConfigFactory
       ' A parse failure replaces the default empty config with Nothing and returns False.
       mVwManagerConfig = configFactory.createVwManagerConfigFrmXML(xmlConfig)
       If mVwManagerConfig Is Nothing = True Then
           Return False
       Else
           ' The result is not checked. Without a Logging section, the logger keeps its defaults
           ' and initializes itself on the first message.
           logWriter.initLoggingFrmConfigObj(mVwManagerConfig.Logging)
           Return mViewerList.initConfig(mVwManagerConfig)
       End If
   End Function
End Class
