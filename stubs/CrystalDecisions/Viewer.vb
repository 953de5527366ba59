' Stand-in for the report viewer control (a renderer is not rebuilt): it keeps the toolbar
' settings it is given and shows the text of the report given as ReportSource in a read-only
' text box.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private m_Text As New TextBox With {.Multiline = True, .ReadOnly = True, .WordWrap = False,
                                            .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
        Private m_ReportSource As Object

        Public Sub New()
            Controls.Add(m_Text)
        End Sub

        Public Property ActiveViewIndex As Integer
        Public Property DisplayBackgroundEdge As Boolean
        Public Property DisplayGroupTree As Boolean
        Public Property DisplayToolbar As Boolean
        Public Property EnableDrillDown As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowExportButton As Boolean
        Public Property ShowGotoPageButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowPageNavigateButtons As Boolean
        Public Property ShowPrintButton As Boolean
        Public Property ShowRefreshButton As Boolean
        Public Property ShowTextSearchButton As Boolean
        Public Property ShowZoomButton As Boolean

        Public Property ReportSource As Object
            Get
                Return m_ReportSource
            End Get
            Set(ByVal value As Object)
                m_ReportSource = value
                Dim report As ReportDocument = TryCast(value, ReportDocument)
                m_Text.Text = If(report Is Nothing, "", report.ReportText())
            End Set
        End Property
    End Class

End Namespace
