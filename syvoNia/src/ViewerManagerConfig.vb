' Defines the XmlSerializer mapping for the manager-wide configuration that initManager parses.
' The root element is ViewerManagerConfig, with child elements for viewer limits, locale, help and
' logging settings. ExportFormats and ExportDestinations are wrapper elements that hold repeated
' ExportFmt and ExportDest items, whose text becomes Value. Every setting is kept as a string.
' Turning values into numbers or flags is left to consumers such as
' Logger.initLoggingFrmConfigObj.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

<XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class ViewerManagerConfig
   Public Viewer As ViewerManagerConfigViewer
   Public Locale As ViewerManagerConfigLocale
   Public Help As ViewerManagerConfigHelp
   Public Logging As ViewerManagerConfigLogging
   <XmlArrayItem("ExportFmt")> _
   Public ExportFormats() As ViewerManagerConfigExportFmt
   <XmlArrayItem("ExportDest")> _
   Public ExportDestinations() As ViewerManagerConfigExportDest
   <XmlAttribute()> Public version As String
End Class
Public Class ViewerManagerConfigViewer
   <XmlAttribute()> Public vwrMaxNum As String
   <XmlAttribute()> Public vwrEnableExport As String
   <XmlAttribute()> Public vwrEnableGroupTree As String
   <XmlAttribute()> Public vwrEnableRefresh As String
End Class
Public Class ViewerManagerConfigExportDest
   <XmlText()> Public Value As String
End Class
Public Class ViewerManagerConfigExportFmt
   <XmlText()> Public Value As String
End Class

''' <summary>
''' These attributes feed Logger.initLoggingFrmConfigObj, which converts the level, count and size
''' to numbers.
''' </summary>
Public Class ViewerManagerConfigLogging
   <XmlAttribute()> Public logRootDir As String
   <XmlAttribute()> Public logViewerBaseFilename As String
   <XmlAttribute()> Public logLevel As String
   <XmlAttribute()> Public numLogFiles As String
   <XmlAttribute()> Public maxSizeLogFiles As String
   <XmlAttribute()> Public clientHostName As String
End Class
Public Class ViewerManagerConfigHelp
   <XmlAttribute()> Public helpRootDir As String
   <XmlAttribute()> Public helpAppMainFilename As String
   <XmlAttribute()> Public helpViewerMainFilename As String
End Class
Public Class ViewerManagerConfigLocale
   <XmlAttribute()> Public lcid As String
   <XmlAttribute()> Public ISOString As String
End Class
