' Defines the XmlSerializer mapping for a single view request: the report template file, a
' ViewParameters list of ViewParam items with name, value and enabled attributes, and a version
' attribute.
Imports System.Xml
Imports System.Xml.Serialization

<XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class ViewerReqeustConfig
   Public ReportTemplate As ViewerReqeustConfigReportTemplate
   <XmlArrayItem("ViewParam", IsNullable:=False)> _
   Public ViewParameters() As ViewerReqeustConfigViewParam
   <XmlAttribute()> Public version As String
End Class
Public Class ViewerReqeustConfigReportTemplate
   <XmlAttribute()> Public filename As String
End Class
Public Class ViewerReqeustConfigViewParam
   <XmlAttribute()> Public name As String
   <XmlAttribute()> Public value As String
   <XmlAttribute()> Public enabled As String
End Class
