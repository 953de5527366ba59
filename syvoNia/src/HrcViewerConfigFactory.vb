' Turns XML configuration strings into ViewerManagerConfig or ViewerReqeustConfig objects. Each
' call loads the string into an XmlDocument, then deserializes it through an XmlNodeReader with an
' XmlSerializer. Elements and attributes the classes do not map are logged through logWriter, and
' deserialization continues past them. Any failure in parsing or mapping is logged, and the
' function returns Nothing, which callers use as their failure signal.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization


Friend Class HrcViewerConfigFactory
   Friend Function createVwManagerConfigFrmXML(ByVal xmlDocStr As String) As ViewerManagerConfig
       Dim confDoc As XmlDocument
       Try
           confDoc = New XmlDocument
           ' With no resolver, LoadXml does not fetch external DTDs or entities that the string
           ' refers to.
           confDoc.XmlResolver = Nothing
           Dim serializer As XmlSerializer
           serializer = New XmlSerializer(GetType(ViewerManagerConfig))
           ' These handlers only log the unmapped node or attribute and then let deserialization
           ' continue.
           AddHandler serializer.UnknownNode, AddressOf serializer_UnknownNode
           AddHandler serializer.UnknownAttribute, AddressOf serializer_UnknownAttribute
           ' Malformed XML throws here. The Catch turns that into a logged error and a Nothing
           ' result.
           confDoc.LoadXml(xmlDocStr)
           Dim reader As XmlNodeReader
           reader = New XmlNodeReader(confDoc)
           Return CType(serializer.Deserialize(reader), ViewerManagerConfig)
       Catch e As Exception
           logWriter.logError("XML Load Exception: " & e.ToString())
           Return Nothing
       End Try

   End Function

   ''' <summary>
   ''' Follows the same steps as createVwManagerConfigFrmXML but targets the per-request type.
   ''' viewReport uses the Nothing result to skip opening a viewer.
   ''' </summary>
   Friend Function createVwReqConfigFrmXML(ByVal xmlDocStr As String) As ViewerReqeustConfig
       Dim confDoc As XmlDocument
       Try
           confDoc = New XmlDocument
           confDoc.XmlResolver = Nothing
           Dim serializer As XmlSerializer
           serializer = New XmlSerializer(GetType(ViewerReqeustConfig))
           AddHandler serializer.UnknownNode, AddressOf serializer_UnknownNode
           AddHandler serializer.UnknownAttribute, AddressOf serializer_UnknownAttribute
           confDoc.LoadXml(xmlDocStr)
           Dim reader As XmlNodeReader
           reader = New XmlNodeReader(confDoc)
           Return CType(serializer.Deserialize(reader), ViewerReqeustConfig)
       Catch e As Exception
           logWriter.logError("XML Load Exception:  " & e.ToString())
           Return Nothing
       End Try

   End Function

   Protected Sub serializer_UnknownNode(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
       logWriter.logError("Unknown Node:" & e.Name & vbTab & e.Text)
   End Sub
   ''' <summary>
   ''' Logs the attribute as name='value', for example Unknown attribute: foo='1'.
   ''' </summary>
   Protected Sub serializer_UnknownAttribute(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
       Dim attr As XmlAttribute = e.Attr
       logWriter.logError("Unknown attribute: " & attr.Name & "='" & attr.Value & "'")
   End Sub
End Class
