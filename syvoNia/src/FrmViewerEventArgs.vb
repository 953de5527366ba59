''' <summary>
''' Event data for viewer-form events. Fields are set only by the constructor.
''' </summary>
Friend Class FrmViewerEventArgs
   Inherits System.EventArgs
   ''' <summary>
   ''' closed is the only kind, and as 0 it is also what an unassigned evtFrmVwrTypes value holds.
   ''' </summary>
   Public Enum evtFrmVwrTypes
       closed = 0
   End Enum
   Private evtType As evtFrmVwrTypes
   Private evtMessage As String
   Private evtSuggestedAction As String

   ''' <summary>
   ''' Strings are kept as passed, so getEvtMessage and getEvtSuggestedAction return Nothing when
   ''' Nothing was given.
   ''' </summary>
   Public Sub New(ByVal evtType As evtFrmVwrTypes, ByVal evtMessage As String, ByVal evtSuggestedAction As String)
       Me.evtType = evtType
       Me.evtMessage = evtMessage
       Me.evtSuggestedAction = evtSuggestedAction
   End Sub
   Public Function getEvtType() As evtFrmVwrTypes
       Return Me.evtType
   End Function
   Public Function getEvtMessage() As String
       Return Me.evtMessage
   End Function
   Public Function getEvtSuggestedAction() As String
       Return Me.evtSuggestedAction
   End Function
End Class
