' Exposes a COM-creatable exporter that renders a Crystal Reports template from an ADO recordset
' and either prints it or writes it to disk. The caller first sets the template path, export path,
' format, user and date values, and the recordset, which is cloned on assignment.
' ExportPrintReport then loads the template, applies the format, fills the formula fields, binds
' the clone and prints or exports. A successful run closes and releases the clone, so
' ReportRecordSet must be assigned again before each call. Every step logs through one CLogger
' whose path and level are set through LoggingPath and LoggingLevel.
Imports System
Imports System.Data.OleDb
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.IO

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

<ComClass(CMgdReportExporter.ClassId)> Public Class CMgdReportExporter
    Implements IExportPrintReport

#Region " Constants Definition "

    ' Component CLSID
    Public Const ClassId As String = "0578431F-0AC5-411C-BE96-9A57198D0ADD"

    'Component Interface ID
    Public Const InterfaceId As String = "19A2AF74-D917-49E9-9E96-52B1C9BB5EFF"

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Holds the level as the caller set it; the logger keeps its own mapped mask.
    ''' </summary>
    Dim m_nLogLevel As Integer
    Dim m_strReportTemplatePath As String
    Dim m_strExportPath As String
    Dim m_nFormat As Integer
    Dim m_strSQLStmt As String
    Dim m_strConnectionString As String
    Dim m_bRecordsReceived As Boolean
    Dim m_strUserID As String
    Dim m_strContentStartDate As String
    Dim m_strContentEndDate As String
    Dim m_strLoggingPath As String

    Private m_reportRecordSet As ADODB.Recordset

    Dim m_Constants As Constants

    ' instance of logger class
    Private m_Logger As CLogger

#End Region

#Region " Constructor and Destructor "

    ''' <summary>
    ''' The logger starts with the default file in the current directory and level 3, mask 7, so the
    ''' VERBOSE messages from the property setters are dropped until LoggingLevel is set to 5. If
    ''' construction throws, m_Logger stays Nothing and every logging branch in the class is
    ''' skipped.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            m_Logger = New CLogger("MgdReportExporter.log", 3)
        Catch exception As Exception
        End Try
    End Sub


#End Region

#Region " Properties "

    'set/get for logging path. 
    Public Property LoggingPath() As String
        Get
            Return m_strLoggingPath
        End Get

        Set(ByVal Value As String)
            ' Properties set before this one log into the default file; setting it first keeps all
            ' of a run's messages in one file.
            m_strLoggingPath = Value
            If Not m_Logger Is Nothing Then
                m_Logger.SetLogPath(m_strLoggingPath)
            End If
        End Set
    End Property

    'set/get for log level
    Public Property LoggingLevel() As Integer
        Get
            ' Returns the raw value last assigned, for example 5, not the 0x1F mask the logger
            ' derives from it.
            Return m_nLogLevel
        End Get
        Set(ByVal Value As Integer)
            m_nLogLevel = Value
            If Not m_Logger Is Nothing Then
                m_Logger.SetLogLevel(m_nLogLevel)
            End If
        End Set
    End Property

    Public Property ReportTemplatePath() As String
        Get
            Return m_strReportTemplatePath
        End Get
        Set(ByVal Value As String)
            ' Stored unchecked; a bad path only surfaces when ExportPrintReport loads the
            ' template.
            m_strReportTemplatePath = Value
            Dim strMessage As String
            If Not m_Logger Is Nothing Then
                strMessage = "Report Template Path = " & m_strReportTemplatePath
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If

        End Set
    End Property

    Public Property ExportPath() As String
        Get
            Return m_strExportPath
        End Get
        Set(ByVal Value As String)
            ' Used as the output file name without its extension, so reports\daily becomes
            ' reports\daily.pdf for PDF; when printing it only appears in the log.
            m_strExportPath = Value
            Dim strMessage As String

            If Not m_Logger Is Nothing Then
                strMessage = "Export Path = " & m_strExportPath
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If

        End Set
    End Property

    Public Property ExportFormat() As Integer

        Get
            Return m_nFormat
        End Get

        Set(ByVal Value As Integer)
            Dim strMessage As String
            ' Any value is accepted; codes without their own Case in ExportPrintReport export as
            ' PDF.
            m_nFormat = Value

            If Not m_Logger Is Nothing Then
                strMessage = "Export Format = " & m_nFormat
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If

        End Set
    End Property

    Public Property UserID() As String
        Get
            Return m_strUserID
        End Get

        Set(ByVal Value As String)
            m_strUserID = Value
            Dim strMessage As String
            If Not m_Logger Is Nothing Then
                strMessage = "UserID = " & m_strUserID
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If
        End Set
    End Property

    Public Property ContentStartDate() As String
        Get
            Return m_strContentStartDate
        End Get
        Set(ByVal Value As String)
            ' Passed into the $StartDate formula text unchanged, so it must already be a valid
            ' formula expression.
            m_strContentStartDate = Value
            Dim strMessage As String
            If Not m_Logger Is Nothing Then
                strMessage = "ContentStartDate = " & m_strContentStartDate
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If
        End Set
    End Property

    Public Property ContentEndDate() As String
        Get
            Return m_strContentEndDate
        End Get
        Set(ByVal Value As String)
            m_strContentEndDate = Value
            Dim strMessage As String
            If Not m_Logger Is Nothing Then
                strMessage = "ContentEndDate = " & m_strContentEndDate
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)
                End If
            End If
        End Set
    End Property

    Public Property ReportRecordSet() As ADODB.Recordset
        Get
            Return m_reportRecordSet
        End Get
        Set(ByVal Value As ADODB.Recordset)
            Dim strMessage As String
            Try

                strMessage = "ReportRecordSet- record set being cloned"
                ' The clone lets the caller close or move its own recordset without affecting
                ' the report. A clone that a failed run left open is closed first. If Value is
                ' Nothing or Clone fails, the error is logged and rethrown.
                If Not m_reportRecordSet Is Nothing AndAlso m_reportRecordSet.State <> ADODB.ObjectStateEnum.adStateClosed Then m_reportRecordSet.Close()
                m_reportRecordSet = Value.Clone(LockTypeEnum.adLockReadOnly)
                If Not (m_Logger Is Nothing) Then
                    m_Logger.Log(Constants.SCH_VERBOSE, strMessage)

                    strMessage = "Report Record Set - Record count = "
                    ' RecordCount is read only from an open clone; for a closed one the message
                    ' ends after the equals sign.
                    If Not (m_reportRecordSet.State = ADODB.ObjectStateEnum.adStateClosed) Then
                        strMessage = strMessage & m_reportRecordSet.RecordCount
                    End If
                    ' Logged at DEBUGGING, bit 8, so it needs LoggingLevel 4 or 5 to appear, while
                    ' the clone message above needs 5.
                    m_Logger.Log(Constants.SCH_DEBUGGING, strMessage)

                End If
            Catch exception As Exception

                If (Not (m_Logger Is Nothing)) Then
                    m_Logger.Log(Constants.SCH_ERROR, "An error occurred in ReportRecordSet")

                    m_Logger.Log(Constants.SCH_ERROR, "error Source = " & exception.Source)
                    m_Logger.Log(Constants.SCH_ERROR, "error Message =" & exception.Message)
                End If
                ' Rethrown so the caller sees the failure; if Clone threw, m_reportRecordSet still
                ' refers to the earlier, possibly closed, clone.
                Throw exception

            End Try
        End Set
    End Property

#End Region

#Region " Exposed Functions "

    ''' <summary>
    ''' Returns True on success and never returns False: any failure is logged with the template
    ''' path, the document is closed and the exception is rethrown.
    ''' </summary>
    Public Function ExportPrintReport() As Boolean Implements IExportPrintReport.ExportPrintReport
        Dim bResult As Boolean
        Dim strMessage As String

        Dim crExportOptions As CrystalDecisions.Shared.ExportOptions
        Dim crReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim crPDFOptions As CrystalDecisions.Shared.PdfRtfWordFormatOptions
        Dim crExcelOptions As CrystalDecisions.Shared.ExcelFormatOptions
        Dim crDiskFileDestinationOptions As  _
         CrystalDecisions.Shared.DiskFileDestinationOptions


        crReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        crExportOptions = New CrystalDecisions.Shared.ExportOptions
        crDiskFileDestinationOptions = _
          New CrystalDecisions.Shared.DiskFileDestinationOptions

        Dim strFileExtension As String
        Dim strExportFile As String

        Dim bPrintJob As Boolean

        Try

            bPrintJob = False

            ' Every logging call in the class is guarded this way, so a Nothing logger only
            ' silences messages.
            If Not m_Logger Is Nothing Then
                m_Logger.Log(Constants.SCH_VERBOSE, "Loading Report template in crDocument")
            End If
            'Open Report
            crReportDocument.Load(m_strReportTemplatePath, OpenReportMethod.OpenReportByDefault)

            ' Setting these value to false will allow report to use datasource
            ' given thru SetDataSource call
            crReportDocument.ReportOptions.EnableSaveDataWithReport = False
            crReportDocument.ReportOptions.EnableUseDummyData = False

            ' The freshly created ExportOptions object is replaced here; all option changes below
            ' go to the document's own options, which Export reads.
            crExportOptions = crReportDocument.ExportOptions

            If Not m_Logger Is Nothing Then
                m_Logger.Log(Constants.SCH_VERBOSE, "Setting export options based on format type")
            End If

            ' Only print, PDF, RTF, Word and EXCEL70_TABULAR_FORMAT have their own Case; every
            ' other code, for example 10 (EXCEL80_FORMAT) or 2 (XML_FORMAT), falls to Case Else
            ' and produces a .pdf file.
            Select Case m_nFormat

                Case Constants.PRINT_REPORT
                    ' Printing sets no export options and leaves strFileExtension unset; only the
                    ' export branch reads it.
                    bPrintJob = True

                Case Constants.PDF_FORMAT

                    crPDFOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                    crPDFOptions.UsePageRange = False

                    crExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat

                    crExportOptions.FormatOptions = crPDFOptions

                    strFileExtension = ".pdf"

                Case Constants.RTF_FORMAT

                    crPDFOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                    crPDFOptions.UsePageRange = False

                    crExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.RichText

                    crExportOptions.FormatOptions = crPDFOptions

                    strFileExtension = ".rtf"

                Case Constants.WORD_FORMAT

                    crPDFOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                    crPDFOptions.UsePageRange = False

                    crExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows

                    crExportOptions.FormatOptions = crPDFOptions

                    strFileExtension = ".doc"

                Case Constants.EXCEL70_TABULAR_FORMAT

                    crExcelOptions = New CrystalDecisions.Shared.ExcelFormatOptions
                    ' The tabular Excel output has no column headings and does not use a constant
                    ' column width.
                    crExcelOptions.ExcelTabHasColumnHeadings = False
                    crExcelOptions.ExcelUseConstantColumnWidth = False

                    crExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.Excel

                    crExportOptions.FormatOptions = crExcelOptions

                    strFileExtension = ".xls"

                Case Else

                    crPDFOptions = New CrystalDecisions.Shared.PdfRtfWordFormatOptions
                    crPDFOptions.UsePageRange = False

                    crExportOptions.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat

                    crExportOptions.FormatOptions = crPDFOptions

                    strFileExtension = ".pdf"

            End Select

            ' Formula fields are filled before the data source is bound; a missing field only logs
            ' a warning and the run continues.
            SetReportFormulaFieldsValue(crReportDocument)


            If Not m_Logger Is Nothing Then
                m_Logger.Log(Constants.SCH_VERBOSE, "Setting the data source")
            End If
            'set the data source
            crReportDocument.SetDataSource(m_reportRecordSet)

            If (bPrintJob = True) Then
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_INFORMATIONAL, "Printing all pages using default printer..")
                End If

                ' One copy, not collated; start and end page 0 print every page.
                crReportDocument.PrintToPrinter(1, False, 0, 0)

                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_INFORMATIONAL, "Printing of " & m_strExportPath & " done.")
                End If
                bResult = True
            Else
                ' The file is ExportPath plus the format's extension; ExportPath itself stays as
                ' set, so a second call writes the same file.
                strExportFile = m_strExportPath.Insert(m_strExportPath.Length, strFileExtension)

                crDiskFileDestinationOptions.DiskFileName = strExportFile

                crExportOptions.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile

                crExportOptions.DestinationOptions = crDiskFileDestinationOptions

                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_INFORMATIONAL, "Exporting " & strExportFile & "...")
                End If


                ' Writes the disk file set above in the chosen format; any exception it throws
                ' goes to the Catch below.
                crReportDocument.Export()


                bResult = True
                If Not m_Logger Is Nothing Then
                    m_Logger.Log(Constants.SCH_INFORMATIONAL, "Export of " & strExportFile & " done.")
                End If
            End If

            If Not m_Logger Is Nothing Then
                m_Logger.Log(Constants.SCH_VERBOSE, "closing record set")
            End If
            ' Closing and clearing the clone is why ReportRecordSet must be reassigned before the
            ' next call; without that the next run ends in an exception.
            m_reportRecordSet.Close()
            m_reportRecordSet = Nothing

            crDiskFileDestinationOptions = Nothing
            crPDFOptions = Nothing
            crExcelOptions = Nothing
            crExportOptions = Nothing

            ' The document is closed here on success and in the Catch on failure, releasing the
            ' loaded template either way.
            crReportDocument.Close()
            crReportDocument = Nothing

        Catch exception As Exception
            ' The message carries the error source, its text, then the template path, which
            ' identifies the report that failed.
            strMessage = "An Error occurred in ExportPrintReport:" & exception.Source & vbCrLf
            strMessage = strMessage & " " & exception.Message & vbCrLf
            strMessage = strMessage & m_strReportTemplatePath


            If ((Not (m_Logger Is Nothing))) Then
                m_Logger.Log(Constants.SCH_ERROR, strMessage)
            End If
            crReportDocument.Close()

            Throw exception

        End Try

        Return bResult

    End Function

#End Region

#Region " Private Methods "

    Private Function ConnectToServer() As Boolean

        Dim bResult As Boolean = False

        Return bResult

    End Function


#End Region

#Region " Protected Methods "


    ''' <summary>
    ''' Sets the $UserName, $StartDate and $EndDate formula fields of a loaded report from the
    ''' stored properties. Each field has its own Try, so a template lacking one field or rejecting
    ''' its text logs a warning and the remaining fields are still set; nothing is thrown to the
    ''' caller. ComVisible(False) keeps this public method off the COM interface.
    ''' </summary>
    <ComVisible(False)> Public Sub SetReportFormulaFieldsValue(ByRef crDoc As ReportDocument)
        Dim strmessage As String

        Dim objFormulaField As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
        Try


            If Not m_Logger Is Nothing Then
                m_Logger.Log(Constants.SCH_INFORMATIONAL, "SetReportFormulafieldsValue")
                m_Logger.Log(Constants.SCH_INFORMATIONAL, "User Name = " & m_strUserID)
                m_Logger.Log(Constants.SCH_INFORMATIONAL, "ContentStartDate = " & m_strContentStartDate)
                m_Logger.Log(Constants.SCH_INFORMATIONAL, "ContentEndDate = " & m_strContentEndDate)
            End If

            objFormulaField = crDoc.DataDefinition.FormulaFields.Item("$UserName")
            ' Wrapped in single quotes to form a string literal, with inner quotes doubled, so
            ' O'Neil becomes 'O''Neil'.
            objFormulaField.Text = "'" & Replace(m_strUserID, "'", "''") & "'"

        Catch exception As Exception
            If Not m_Logger Is Nothing Then
                strmessage = "Error while setting user ID" & m_strUserID & vbCrLf
                strmessage &= "Source = " & exception.Source & vbCrLf
                strmessage &= " " & exception.Message & vbCrLf
                m_Logger.Log(Constants.SCH_WARNING, strmessage)
            End If
        End Try

        Try
            objFormulaField = crDoc.DataDefinition.FormulaFields.Item("$StartDate")
            ' Unlike the user name, the date text is used as formula source unchanged, so its
            ' quoting or date syntax is up to the caller.
            objFormulaField.Text = m_strContentStartDate
        Catch exception As Exception
            If Not m_Logger Is Nothing Then
                strmessage = "Error while setting ContentStartDate" & m_strContentStartDate & vbCrLf
                strmessage &= "Source = " & exception.Source & vbCrLf
                strmessage &= " " & exception.Message & vbCrLf
                m_Logger.Log(Constants.SCH_WARNING, strmessage)
            End If
        End Try

        Try
            objFormulaField = crDoc.DataDefinition.FormulaFields.Item("$EndDate")
            ' A failure here does not undo the two fields already set.
            objFormulaField.Text = m_strContentEndDate

        Catch exception As Exception
            If Not m_Logger Is Nothing Then
                strmessage = "Error while setting ContentEndDate" & m_strContentEndDate & vbCrLf
                strmessage &= "Source = " & exception.Source & vbCrLf
                strmessage &= " " & exception.Message & vbCrLf
                m_Logger.Log(Constants.SCH_WARNING, strmessage)
            End If
        End Try

    End Sub

#End Region

End Class
