''' <summary>
''' Holds the open viewers keyed by their formID and listens to each one so closed forms leave the
''' list.
''' </summary>
Friend Class ViewerList
    Implements IEnumerable

    ''' <summary>
    ''' A VB Collection is 1-based and can be read by position or by string key.
    ''' </summary>
    Private mCol As Collection
    Private config As ViewerManagerConfig

    '================================================
    ' The internal mCol object (Collection) is
    ' used to hold the objects added to Items
    '================================================
    Sub New()
        mCol = New Collection
    End Sub
    '================================================
    'Method used to add element to the list
    '================================================
    Private Function Add(ByVal f As frmViewer, ByVal formID As String) As frmViewer
        If Not f Is Nothing Then
            ' formID must be unique, since adding a key that already exists makes Collection.Add
            ' throw.
            mCol.Add(f, formID)
            AddHandler f.frmViewerEvent, AddressOf Me.handleViewerEvent
        End If
        Return f
    End Function
    '================================================
    'Method used to remove element from the list
    '================================================
    Private Sub Remove(ByVal f As frmViewer)
        Dim i As Integer

        ' Positions start at 1; the loop exits after the first match, so the index shift caused by
        ' removal does no harm.
        For i = 1 To Me.getCount()
            If f Is mCol.Item(i) Then
                RemoveHandler f.frmViewerEvent, AddressOf Me.handleViewerEvent
                Me.mCol.Remove(i)
                Exit For
            End If
        Next

    End Sub
    '======================================
    'Default indexer into the list
    '======================================
    Default Public ReadOnly Property Items(ByVal index As Object) As frmViewer
        Get
            ' An unknown key or position is logged and yields Nothing instead of throwing.
            If Not index Is Nothing Then
                Try
                    Items = CType(mCol.Item(index), frmViewer)
                Catch ex As Exception
                    logWriter.logDebug("Viewer was not found in viewer list due to: " & ex.ToString)
                End Try
            Else
                Items = Nothing
            End If
        End Get
    End Property
    '===============================================================================================
    'Method that exposes the native GetEnumerator of the collection object for this object 
    '===============================================================================================
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    '===============================================================================================
    'Methods that changes the behavior of the object based on required initialization data
    '===============================================================================================
    'initialize the config info
    Public Function initConfig(ByVal theConfig As ViewerManagerConfig) As Boolean
        'cannot initialize with uninitialized config
        Me.config = theConfig
        ' Returns False for a Nothing config; getViewer needs a valid config, because the
        ' frmViewer constructor reads it.
        initConfig = Not (Me.config Is Nothing)
    End Function

    '===============================================================================================
    'Methods that changes the underlying collection object associated this object
    '===============================================================================================
    'Create a new viewer if viewer with formID was not found
    Public Function getViewer(ByRef formID As String, ByVal createIfNotFound As Boolean) As frmViewer
        Dim v As frmViewer
        ' formID is ByRef: it receives the new form's ID when one is created and becomes "" when
        ' no viewer is returned.
        v = Me.Items(formID)
        If (createIfNotFound = True) And (v Is Nothing) Then
            'create a new frmViewer object
            v = New frmViewer(Me.config)
            formID = v.getFormID()
            v = Me.Add(v, formID)
        End If

        'return
        If v Is Nothing Then
            formID = ""
        End If
        getViewer = v
    End Function

    '===============================================================================================
    'Methods that exposes the underlying collection object associated this object
    '===============================================================================================
    'Our object exposes the underlying collection objects 'count' method
    Public Function getCount() As Integer
        getCount = mCol.Count()
    End Function

    '===============================================================================================
    'Methods that changes the underlying collection object associated this object
    '===============================================================================================
    'Closing viewers based on named parameters
    Public Function closeActiveViewer_s(Optional ByVal formID As String = "") As Integer
        Dim f As frmViewer
        If formID = "" Then
            'close all viewers
            For Each f In Me
                closeViewer(f.getFormID())
            Next
        Else
            'close specific viewer
            closeViewer(formID)
        End If
        f = Nothing
        ' Returns how many viewers are still in the list, so 0 means all were closed.
        closeActiveViewer_s = Me.getCount()
    End Function
    'Takes the formID of the viewer (if any exists), and closes it as well as its associated rs
    Private Function closeViewer(ByVal formID As String) As Boolean
        Dim f As frmViewer

        f = Me.Items(formID)
        If (Not f Is Nothing) Then
            ' If Close raises the closed event, the handler has already removed the form, and the
            ' Remove below finds no match.
            f.Close()
            f.Dispose()
            Me.Remove(f)
            closeViewer = True
        Else
            ' An unknown ID is only logged and reported as False.
            logWriter.logError("Failed to remove frmViewer with ID: '" & formID & "'")
            closeViewer = False
        End If
    End Function

    '=====================================================
    'Function that handles events released by frmViewers 
    '=====================================================
    Private Sub handleViewerEvent(ByVal sender As frmViewer, ByVal e As FrmViewerEventArgs)
        ' Only the closed event is acted on; any other event type is ignored.
        Select Case e.getEvtType()
            Case FrmViewerEventArgs.evtFrmVwrTypes.closed
                Me.Remove(sender)
        End Select
    End Sub
End Class
