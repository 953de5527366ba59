' Shows one Crystal report built from an ADODB recordset and announces its own closing through an
' event. The constructor sets the thread's UI culture, the help file path and the viewer toolbar
' options from the config, and gives the form a GUID as its ID. Callers must set SQLResults and
' vwrViewConfig before the form loads, because OnLoad hands the template filename and the
' recordset to ViewReport. On closing, the recordset is closed and released; once closed,
' downloadFinished is set and frmViewerEvent fires, which ViewerList uses to drop the form from
' its list.
Option Strict Off
Option Explicit On 

Imports System
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports ADODB

Partial Friend Class frmViewer
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Raised only from OnClosed, with the closed event type.
    ''' </summary>
    Public Event frmViewerEvent(ByVal sender As frmViewer, ByVal e As FrmViewerEventArgs)
    Private Const FORM_NAME_TO_LOG As String = "ViewManager: Report Viewer Form"
	''' <summary>
	''' Read by OnLoad and closed and cleared in OnClosing, so it must be assigned before the form
	''' is shown.
	''' </summary>
	Public SQLResults As ADODB.Recordset '--The record set
	''' <summary>
	''' Set to False on load and True once the form has closed.
	''' </summary>
	Public downloadFinished As Boolean
    Public vwrHelpfile As String
    ''' <summary>
    ''' Supplies the template filename and the parameter list that ViewReport reads; a Nothing value
    ''' fails inside OnLoad's handler.
    ''' </summary>
    Public vwrViewConfig As ViewerReqeustConfig

    'Report Variables
    Private CrxRpt As ReportDocument
    'Manager info
    Private formID As String 'used by ViewerManager

    '==============================================
    Public Sub New(ByVal viewerConfig As ViewerManagerConfig)

        ' This changes the UI culture of the whole calling thread, not only this form.
        SetUICulture(viewerConfig.Locale.lcid)
        Me.vwrHelpfile = viewerConfig.Help.helpRootDir & "\" & viewerConfig.Help.helpViewerMainFilename

        InitializeComponent()
        With Me.CrystalReportViewer1
            .ShowRefreshButton = viewerConfig.Viewer.vwrEnableRefresh
            .ShowGroupTreeButton = viewerConfig.Viewer.vwrEnableGroupTree
            ' The group tree starts hidden even when its toolbar button is shown.
            .DisplayGroupTree = False
            .ShowExportButton = viewerConfig.Viewer.vwrEnableExport
        End With

        'Crystal Report Varaibles
        CrxRpt = New ReportDocument

        'Viewer Manager staff
        If (Not CrxRpt Is Nothing) Then Me.formID = System.Guid.NewGuid.ToString()

    End Sub

    ''' <summary>
    ''' A culture ID the framework rejects is only logged, and the thread keeps its previous UI
    ''' culture.
    ''' </summary>
    Private Sub SetUICulture(ByVal culture As Integer)
        Try
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(culture)
        Catch
            logWriter.logError("Locale '" & culture & "'isn't supported!!")
        End Try
    End Sub

    Friend Function getFormID() As String
        getFormID = Me.formID
    End Function

    ''' <summary>
    ''' The order matters: the template is loaded, its saved data is discarded, the recordset is
    ''' bound, and parameters are set before ReportSource is assigned, so the viewer only sees a
    ''' fully prepared report. If the file is missing, only an error is logged and the viewer stays
    ''' empty. Engine exceptions reach OnLoad's error handler.
    ''' </summary>
    Private Sub ViewReport(ByVal strFileName As String, ByVal m_RS As Recordset)

        Dim i As Integer
        Dim enabled As Boolean = True

        If File.Exists(strFileName) Then
            logWriter.logDebug("Attempting to load report for report template file':" & strFileName & "'")
            CrxRpt.Load(strFileName)
            logWriter.logDebug("Successfully loaded report for report template file':" & strFileName & "'")
            logWriter.logDebug("Attempting to discard saved report data for report template file':" & strFileName & "'")
            CrxRpt.Refresh()
            logWriter.logDebug("Successfully loaded report for report template file':" & strFileName & "'")
            logWriter.logDebug("Attempting to set new report data for report template file':" & strFileName & "'")
            CrxRpt.SetDataSource(m_RS)
            logWriter.logDebug("Successfully set new report data for report template file':" & strFileName & "'")
            logWriter.logDebug("Attempting to set report parameters for report template file':" & strFileName & "'")
            'Apply parameters
            For i = 0 To Me.vwrViewConfig.ViewParameters.Length - 1
                ' Only parameters whose enabled value converts to True are applied.
                If CBool(Me.vwrViewConfig.ViewParameters(i).enabled) = enabled Then
                    filFormulaField(Me.vwrViewConfig.ViewParameters(i).name, Me.vwrViewConfig.ViewParameters(i).value)
                End If
            Next
            logWriter.logDebug("Done with setting report parameters for report template file':" & strFileName & "'")
            logWriter.logDebug("Attempting to load report in viewer for report template file':" & strFileName & "'")
            Me.CrystalReportViewer1.ReportSource = Me.CrxRpt
            logWriter.logDebug("Successfully loaded report in viewer for report template file':" & strFileName & "'")
        Else
            logWriter.logError("Failed to load report in viewer due to missing report template file':" & strFileName & "'")
        End If

    End Sub

    Private Sub filFormulaField(ByVal fieldName As String, ByVal fieldValue As String)

        On Error Resume Next
        ' The value becomes a quoted string literal with inner quotes doubled, for example it's
        ' becomes 'it''s'. A formula name absent from the report is skipped silently.
        Me.CrxRpt.DataDefinition.FormulaFields(fieldName).Text = "'" & Replace(fieldValue, "'", "''") & "'"
        On Error GoTo 0
    End Sub

    '=================================================
    ' Event handler on form key press
    'NOTE: This means that the form properties 
    ' -KeyPreview=True
    '=================================================
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo init_Err

        Dim functionName As String = FORM_NAME_TO_LOG & "_OnKeyDown"
        logWriter.logInfo(functionName)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Closing runs OnClosing and then OnClosed, which releases the recordset and
                ' raises the closed event.
                Me.Close()
            Case Keys.F1, Keys.Help
                Help.ShowHelp(Me, vwrHelpfile)
        End Select

        Exit Sub
init_Err:
        handleExceptionalError(functionName & "(Invoked with keycode: " & e.KeyCode.ToString() & ")")
    End Sub

    '=================================================
    'Event handler that fires on Form.load()
    '=================================================
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        On Error GoTo init_Err

        Dim functionName As String = FORM_NAME_TO_LOG & "_OnLoad"
        logWriter.logInfo(functionName)
        Me.downloadFinished = False
        'Load the report
        ViewReport(Me.vwrViewConfig.ReportTemplate.filename, Me.SQLResults)
        Exit Sub
init_Err:
        handleExceptionalError(functionName)
    End Sub

    '=================================================
    'Event handler that fires on Form.Closing()
    '=================================================
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        On Error GoTo init_Err

        Dim functionName As String = FORM_NAME_TO_LOG & "_OnClosing"
        logWriter.logInfo(functionName)
        'clean up recordset
        On Error Resume Next
        If Me.SQLResults.State = ADODB.ObjectStateEnum.adStateOpen Then Me.SQLResults.Close()
        Me.SQLResults = Nothing
        Exit Sub
init_Err:
        handleExceptionalError(functionName)
    End Sub

    '=================================================
    'Event handler that fires on Form.Closed()
    '=================================================
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        On Error GoTo init_Err

        Dim functionName As String = FORM_NAME_TO_LOG & "_OnClosed"
        logWriter.logInfo(functionName)
        Me.downloadFinished = True
        ' downloadFinished is set before the event, so listeners see it as True.
        RaiseEvent frmViewerEvent(Me, New FrmViewerEventArgs(FrmViewerEventArgs.evtFrmVwrTypes.closed, "The form is closing", "Nothing"))
        Exit Sub
init_Err:
        handleExceptionalError(functionName)
    End Sub
End Class
