' Stand-in for ADO's Recordset (no registry serves ADODB, and the real one needs Windows COM).
' A small working, disconnected recordset: fields are appended, the recordset is opened, rows
' are added with AddNew/Update and read with a forward cursor. Clones share the rows and keep
' their own cursor and state.

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Enum DataTypeEnum
    adVarWChar = 202
End Enum

Public Class Recordset
    Private m_Names As List(Of String)
    Private m_Rows As List(Of Object())
    Private m_Position As Integer
    Private m_Pending As Object()
    Private m_State As ObjectStateEnum = ObjectStateEnum.adStateClosed
    Private m_Fields As Fields

    Public Sub New()
        Me.New(New List(Of String), New List(Of Object()))
    End Sub

    Private Sub New(ByVal names As List(Of String), ByVal rows As List(Of Object()))
        m_Names = names
        m_Rows = rows
        m_Fields = New Fields(Me)
    End Sub

    Public ReadOnly Property Fields() As Fields
        Get
            Return m_Fields
        End Get
    End Property

    Public ReadOnly Property State() As ObjectStateEnum
        Get
            Return m_State
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            CheckOpen()
            Return m_Rows.Count
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            CheckOpen()
            Return m_Position >= m_Rows.Count
        End Get
    End Property

    Public Sub Open()
        m_State = ObjectStateEnum.adStateOpen
        m_Position = 0
    End Sub

    Public Sub Close()
        CheckOpen()
        m_State = ObjectStateEnum.adStateClosed
        m_Pending = Nothing
    End Sub

    ''' <summary>
    ''' The lockType argument is ignored in this stub, so the clone still accepts AddNew and Update.
    ''' In ADO, a clone opened with adLockReadOnly cannot be changed.
    ''' </summary>
    Public Function Clone(ByVal lockType As LockTypeEnum) As Recordset
        CheckOpen()
        Dim copy As New Recordset(m_Names, m_Rows)
        copy.Open()
        Return copy
    End Function

    Public Sub AddNew()
        CheckOpen()
        m_Pending = New Object(m_Names.Count - 1) {}
    End Sub

    Public Sub Update()
        CheckOpen()
        If Not m_Pending Is Nothing Then
            m_Rows.Add(m_Pending)
            m_Position = m_Rows.Count - 1
            m_Pending = Nothing
        End If
    End Sub

    Public Sub MoveFirst()
        CheckOpen()
        m_Position = 0
    End Sub

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
        m_Position += 1
    End Sub

    Friend ReadOnly Property Names() As List(Of String)
        Get
            Return m_Names
        End Get
    End Property

    ' The row a field reads and writes: the pending one after AddNew, else the current one.
    Friend Function CurrentRow() As Object()
        If Not m_Pending Is Nothing Then Return m_Pending
        If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
        Return m_Rows(m_Position)
    End Function

    Private Sub CheckOpen()
        If m_State <> ObjectStateEnum.adStateOpen Then
            Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        End If
    End Sub
End Class

Public Class Fields
    Private m_Recordset As Recordset

    Friend Sub New(ByVal owner As Recordset)
        m_Recordset = owner
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Recordset.Names.Count
        End Get
    End Property

    ' Appending is only allowed before the recordset is opened.
    Public Sub Append(ByVal name As String, ByVal type As DataTypeEnum, ByVal definedSize As Integer)
        If m_Recordset.State = ObjectStateEnum.adStateOpen Then
            Throw New InvalidOperationException("Operation is not allowed when the object is open.")
        End If
        m_Recordset.Names.Add(name)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Object) As Field
        Get
            Dim i As Integer
            If TypeOf index Is String Then
                i = m_Recordset.Names.IndexOf(CStr(index))
            Else
                i = CInt(index)
            End If
            If i < 0 Or i >= Count Then
                Throw New IndexOutOfRangeException("Item cannot be found in the collection.")
            End If
            Return New Field(m_Recordset, i)
        End Get
    End Property
End Class

Public Class Field
    Private m_Recordset As Recordset
    Private m_Index As Integer

    Friend Sub New(ByVal owner As Recordset, ByVal index As Integer)
        m_Recordset = owner
        m_Index = index
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Recordset.Names(m_Index)
        End Get
    End Property

    Public Property Value() As Object
        Get
            Return m_Recordset.CurrentRow()(m_Index)
        End Get
        Set(ByVal newValue As Object)
            m_Recordset.CurrentRow()(m_Index) = newValue
        End Set
    End Property
End Class
