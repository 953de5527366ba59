Option Strict Off
Option Explicit On 

Partial Friend Class frmViewer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not CrxRpt Is Nothing) Then CrxRpt.Dispose()
            If (Not components Is Nothing) Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents CrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmViewer))
    Me.CrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer
    Me.SuspendLayout()
    '
    'CrystalReportViewer1
    '
    Me.CrystalReportViewer1.AccessibleDescription = CType(resources.GetObject("CrystalReportViewer1.AccessibleDescription"), String)
    Me.CrystalReportViewer1.AccessibleName = CType(resources.GetObject("CrystalReportViewer1.AccessibleName"), String)
    Me.CrystalReportViewer1.ActiveViewIndex = -1
    Me.CrystalReportViewer1.Anchor = CType(resources.GetObject("CrystalReportViewer1.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.CrystalReportViewer1.AutoScroll = CType(resources.GetObject("CrystalReportViewer1.AutoScroll"), Boolean)
    Me.CrystalReportViewer1.AutoScrollMargin = CType(resources.GetObject("CrystalReportViewer1.AutoScrollMargin"), System.Drawing.Size)
    Me.CrystalReportViewer1.AutoScrollMinSize = CType(resources.GetObject("CrystalReportViewer1.AutoScrollMinSize"), System.Drawing.Size)
    Me.CrystalReportViewer1.BackgroundImage = CType(resources.GetObject("CrystalReportViewer1.BackgroundImage"), System.Drawing.Image)
    Me.CrystalReportViewer1.DisplayBackgroundEdge = CType(resources.GetObject("CrystalReportViewer1.DisplayBackgroundEdge"), Boolean)
    Me.CrystalReportViewer1.DisplayGroupTree = CType(resources.GetObject("CrystalReportViewer1.DisplayGroupTree"), Boolean)
    Me.CrystalReportViewer1.DisplayToolbar = CType(resources.GetObject("CrystalReportViewer1.DisplayToolbar"), Boolean)
    Me.CrystalReportViewer1.Dock = CType(resources.GetObject("CrystalReportViewer1.Dock"), System.Windows.Forms.DockStyle)
    Me.CrystalReportViewer1.Enabled = CType(resources.GetObject("CrystalReportViewer1.Enabled"), Boolean)
    Me.CrystalReportViewer1.EnableDrillDown = CType(resources.GetObject("CrystalReportViewer1.EnableDrillDown"), Boolean)
    Me.CrystalReportViewer1.Font = CType(resources.GetObject("CrystalReportViewer1.Font"), System.Drawing.Font)
    Me.CrystalReportViewer1.ImeMode = CType(resources.GetObject("CrystalReportViewer1.ImeMode"), System.Windows.Forms.ImeMode)
    Me.CrystalReportViewer1.Location = CType(resources.GetObject("CrystalReportViewer1.Location"), System.Drawing.Point)
    Me.CrystalReportViewer1.Name = "CrystalReportViewer1"
    Me.CrystalReportViewer1.ReportSource = Nothing
    Me.CrystalReportViewer1.RightToLeft = CType(resources.GetObject("CrystalReportViewer1.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.CrystalReportViewer1.ShowCloseButton = CType(resources.GetObject("CrystalReportViewer1.ShowCloseButton"), Boolean)
    Me.CrystalReportViewer1.ShowExportButton = CType(resources.GetObject("CrystalReportViewer1.ShowExportButton"), Boolean)
    Me.CrystalReportViewer1.ShowGotoPageButton = CType(resources.GetObject("CrystalReportViewer1.ShowGotoPageButton"), Boolean)
    Me.CrystalReportViewer1.ShowGroupTreeButton = CType(resources.GetObject("CrystalReportViewer1.ShowGroupTreeButton"), Boolean)
    Me.CrystalReportViewer1.ShowPageNavigateButtons = CType(resources.GetObject("CrystalReportViewer1.ShowPageNavigateButtons"), Boolean)
    Me.CrystalReportViewer1.ShowPrintButton = CType(resources.GetObject("CrystalReportViewer1.ShowPrintButton"), Boolean)
    Me.CrystalReportViewer1.ShowRefreshButton = CType(resources.GetObject("CrystalReportViewer1.ShowRefreshButton"), Boolean)
    Me.CrystalReportViewer1.ShowTextSearchButton = CType(resources.GetObject("CrystalReportViewer1.ShowTextSearchButton"), Boolean)
    Me.CrystalReportViewer1.ShowZoomButton = CType(resources.GetObject("CrystalReportViewer1.ShowZoomButton"), Boolean)
    Me.CrystalReportViewer1.Size = CType(resources.GetObject("CrystalReportViewer1.Size"), System.Drawing.Size)
    Me.CrystalReportViewer1.TabIndex = CType(resources.GetObject("CrystalReportViewer1.TabIndex"), Integer)
    Me.CrystalReportViewer1.Visible = CType(resources.GetObject("CrystalReportViewer1.Visible"), Boolean)
    '
    'frmViewer
    '
    Me.AccessibleDescription = CType(resources.GetObject("$this.AccessibleDescription"), String)
    Me.AccessibleName = CType(resources.GetObject("$this.AccessibleName"), String)
    Me.Anchor = CType(resources.GetObject("$this.Anchor"), System.Windows.Forms.AnchorStyles)
    Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
    Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
    Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
    Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
    Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
    Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.CrystalReportViewer1})
    Me.Dock = CType(resources.GetObject("$this.Dock"), System.Windows.Forms.DockStyle)
    Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
    Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
    Me.KeyPreview = True
    Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
    Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
    Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
    Me.Name = "frmViewer"
    Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
    Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
    Me.Text = resources.GetString("$this.Text")
    Me.Visible = CType(resources.GetObject("$this.Visible"), Boolean)
    Me.ResumeLayout(False)

  End Sub

End Class
