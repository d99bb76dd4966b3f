<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.splitCompatibility = New System.Windows.Forms.SplitContainer()
        Me.tableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblCompatibility = New System.Windows.Forms.Label()
        Me.btnCompatibilityRefresh = New System.Windows.Forms.Button()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.treeOutput = New System.Windows.Forms.TreeView()
        Me.tool = New System.Windows.Forms.ToolStrip()
        Me.toolCopy = New System.Windows.Forms.ToolStripButton()
        Me.toolClear = New System.Windows.Forms.ToolStripButton()
        Me.toolSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolExport = New System.Windows.Forms.ToolStripDropDownButton()
        Me.toolExportText = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolExportCSV = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSummary = New System.Windows.Forms.ToolStripButton()
        Me.toolSummaryFiltered = New System.Windows.Forms.ToolStripButton()
        Me.treeSearch = New ctrlTreeViewExtended()
        Me.status = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.mnu = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilOutput = New System.Windows.Forms.ImageList(Me.components)
        Me.ilSearch = New System.Windows.Forms.ImageList(Me.components)
        Me.context = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportCSV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSummaryFiltered = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.splitCompatibility, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitCompatibility.Panel1.SuspendLayout()
        Me.splitCompatibility.Panel2.SuspendLayout()
        Me.splitCompatibility.SuspendLayout()
        Me.tableLayout.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.tool.SuspendLayout()
        Me.status.SuspendLayout()
        Me.mnu.SuspendLayout()
        Me.context.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitCompatibility
        '
        Me.splitCompatibility.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitCompatibility.Location = New System.Drawing.Point(0, 0)
        Me.splitCompatibility.Name = "splitCompatibility"
        Me.splitCompatibility.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitCompatibility.Panel1
        '
        Me.splitCompatibility.Panel1.Controls.Add(Me.tableLayout)
        Me.splitCompatibility.Panel1Collapsed = True
        '
        'splitCompatibility.Panel2
        '
        Me.splitCompatibility.Panel2.Controls.Add(Me.splitMain)
        Me.splitCompatibility.Panel2.Controls.Add(Me.status)
        Me.splitCompatibility.Panel2.Controls.Add(Me.mnu)
        Me.splitCompatibility.Size = New System.Drawing.Size(655, 507)
        Me.splitCompatibility.SplitterDistance = 252
        Me.splitCompatibility.TabIndex = 0
        '
        'tableLayout
        '
        Me.tableLayout.ColumnCount = 1
        Me.tableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableLayout.Controls.Add(Me.lblCompatibility, 0, 0)
        Me.tableLayout.Controls.Add(Me.btnCompatibilityRefresh, 0, 1)
        Me.tableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayout.Location = New System.Drawing.Point(0, 0)
        Me.tableLayout.Name = "tableLayout"
        Me.tableLayout.RowCount = 2
        Me.tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableLayout.Size = New System.Drawing.Size(150, 252)
        Me.tableLayout.TabIndex = 2
        '
        'lblCompatibility
        '
        Me.lblCompatibility.AutoSize = True
        Me.lblCompatibility.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCompatibility.Location = New System.Drawing.Point(3, 0)
        Me.lblCompatibility.Name = "lblCompatibility"
        Me.lblCompatibility.Size = New System.Drawing.Size(144, 126)
        Me.lblCompatibility.TabIndex = 0
        Me.lblCompatibility.Text = "<compatibility message>"
        Me.lblCompatibility.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'btnCompatibilityRefresh
        '
        Me.btnCompatibilityRefresh.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnCompatibilityRefresh.Location = New System.Drawing.Point(35, 129)
        Me.btnCompatibilityRefresh.Name = "btnCompatibilityRefresh"
        Me.btnCompatibilityRefresh.Size = New System.Drawing.Size(79, 23)
        Me.btnCompatibilityRefresh.TabIndex = 0
        Me.btnCompatibilityRefresh.Text = "Refresh"
        Me.btnCompatibilityRefresh.UseVisualStyleBackColor = True
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Location = New System.Drawing.Point(0, 24)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.treeOutput)
        Me.splitMain.Panel1.Controls.Add(Me.tool)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.treeSearch)
        Me.splitMain.Size = New System.Drawing.Size(655, 461)
        Me.splitMain.SplitterDistance = 323
        Me.splitMain.TabIndex = 6
        '
        'treeOutput
        '
        Me.treeOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeOutput.Location = New System.Drawing.Point(0, 25)
        Me.treeOutput.Name = "treeOutput"
        Me.treeOutput.Size = New System.Drawing.Size(323, 436)
        Me.treeOutput.TabIndex = 2
        '
        'tool
        '
        Me.tool.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolCopy, Me.toolClear, Me.toolSep1, Me.toolExport, Me.toolSep2, Me.toolSummary, Me.toolSummaryFiltered})
        Me.tool.Location = New System.Drawing.Point(0, 0)
        Me.tool.Name = "tool"
        Me.tool.Size = New System.Drawing.Size(323, 25)
        Me.tool.TabIndex = 1
        Me.tool.Text = "ToolStrip1"
        '
        'toolCopy
        '
        Me.toolCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolCopy.Image = My.Resources.Resources.copy
        Me.toolCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolCopy.Name = "toolCopy"
        Me.toolCopy.Size = New System.Drawing.Size(23, 22)
        Me.toolCopy.Text = "Copy"
        '
        'toolClear
        '
        Me.toolClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolClear.Image = My.Resources.Resources.clear
        Me.toolClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolClear.Name = "toolClear"
        Me.toolClear.Size = New System.Drawing.Size(23, 22)
        Me.toolClear.Text = "Clear"
        '
        'toolSep1
        '
        Me.toolSep1.Name = "toolSep1"
        Me.toolSep1.Size = New System.Drawing.Size(6, 25)
        '
        'toolExport
        '
        Me.toolExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolExportText, Me.toolExportCSV})
        Me.toolExport.Image = My.Resources.Resources.output_export
        Me.toolExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolExport.Name = "toolExport"
        Me.toolExport.Size = New System.Drawing.Size(29, 22)
        Me.toolExport.Text = "Export"
        '
        'toolExportText
        '
        Me.toolExportText.Name = "toolExportText"
        Me.toolExportText.Size = New System.Drawing.Size(134, 22)
        Me.toolExportText.Text = "To Text File"
        '
        'toolExportCSV
        '
        Me.toolExportCSV.Name = "toolExportCSV"
        Me.toolExportCSV.Size = New System.Drawing.Size(134, 22)
        Me.toolExportCSV.Text = "To CSV File"
        '
        'toolSep2
        '
        Me.toolSep2.Name = "toolSep2"
        Me.toolSep2.Size = New System.Drawing.Size(6, 25)
        '
        'toolSummary
        '
        Me.toolSummary.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSummary.Image = My.Resources.Resources.summary_sns_art5
        Me.toolSummary.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSummary.Name = "toolSummary"
        Me.toolSummary.Size = New System.Drawing.Size(23, 22)
        Me.toolSummary.Text = "Summary"
        '
        'toolSummaryFiltered
        '
        Me.toolSummaryFiltered.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSummaryFiltered.Image = My.Resources.Resources.summary_snlb
        Me.toolSummaryFiltered.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSummaryFiltered.Name = "toolSummaryFiltered"
        Me.toolSummaryFiltered.Size = New System.Drawing.Size(23, 22)
        Me.toolSummaryFiltered.Text = "Summary (Filtered)"
        '
        'treeSearch
        '
        Me.treeSearch.ClosedFolderImage = "CFOLDER"
        Me.treeSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeSearch.DragAcrossTreeview = False
        Me.treeSearch.Location = New System.Drawing.Point(0, 0)
        Me.treeSearch.Name = "treeSearch"
        Me.treeSearch.OpenFolderImage = "OFOLDER"
        Me.treeSearch.ShowTransparentCursorImage = True
        Me.treeSearch.Size = New System.Drawing.Size(328, 461)
        Me.treeSearch.TabIndex = 0
        '
        'status
        '
        Me.status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel})
        Me.status.Location = New System.Drawing.Point(0, 485)
        Me.status.Name = "status"
        Me.status.Size = New System.Drawing.Size(655, 22)
        Me.status.TabIndex = 4
        Me.status.Text = "StatusStrip1"
        '
        'statusLabel
        '
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(640, 17)
        Me.statusLabel.Spring = True
        Me.statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mnu
        '
        Me.mnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuHelp})
        Me.mnu.Location = New System.Drawing.Point(0, 0)
        Me.mnu.Name = "mnu"
        Me.mnu.Size = New System.Drawing.Size(655, 24)
        Me.mnu.TabIndex = 5
        Me.mnu.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "File"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(92, 22)
        Me.mnuFileExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(107, 22)
        Me.mnuHelpAbout.Text = "About"
        '
        'ilOutput
        '
        Me.ilOutput.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilOutput.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilOutput.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilSearch
        '
        Me.ilSearch.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilSearch.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilSearch.TransparentColor = System.Drawing.Color.Transparent
        '
        'context
        '
        Me.context.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopy, Me.mnuClear, Me.mnuSep3, Me.mnuExport, Me.mnuSep4, Me.mnuSummary, Me.mnuSummaryFiltered})
        Me.context.Name = "context"
        Me.context.Size = New System.Drawing.Size(191, 126)
        '
        'mnuCopy
        '
        Me.mnuCopy.Image = My.Resources.Resources.copy
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(190, 22)
        Me.mnuCopy.Text = "Copy"
        '
        'mnuClear
        '
        Me.mnuClear.Image = My.Resources.Resources.clear
        Me.mnuClear.Name = "mnuClear"
        Me.mnuClear.Size = New System.Drawing.Size(190, 22)
        Me.mnuClear.Text = "Clear"
        '
        'mnuSep3
        '
        Me.mnuSep3.Name = "mnuSep3"
        Me.mnuSep3.Size = New System.Drawing.Size(187, 6)
        '
        'mnuExport
        '
        Me.mnuExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportText, Me.mnuExportCSV})
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(190, 22)
        Me.mnuExport.Text = "Export Results"
        '
        'mnuExportText
        '
        Me.mnuExportText.Name = "mnuExportText"
        Me.mnuExportText.Size = New System.Drawing.Size(134, 22)
        Me.mnuExportText.Text = "To Text File"
        '
        'mnuExportCSV
        '
        Me.mnuExportCSV.Name = "mnuExportCSV"
        Me.mnuExportCSV.Size = New System.Drawing.Size(134, 22)
        Me.mnuExportCSV.Text = "To CSV File"
        '
        'mnuSep4
        '
        Me.mnuSep4.Name = "mnuSep4"
        Me.mnuSep4.Size = New System.Drawing.Size(187, 6)
        '
        'mnuSummary
        '
        Me.mnuSummary.Image = My.Resources.Resources.summary_snlb
        Me.mnuSummary.Name = "mnuSummary"
        Me.mnuSummary.Size = New System.Drawing.Size(190, 22)
        Me.mnuSummary.Text = "To Summary"
        '
        'mnuSummaryFiltered
        '
        Me.mnuSummaryFiltered.Image = My.Resources.Resources.summary_sns_art5
        Me.mnuSummaryFiltered.Name = "mnuSummaryFiltered"
        Me.mnuSummaryFiltered.Size = New System.Drawing.Size(190, 22)
        Me.mnuSummaryFiltered.Text = "To Summary (filtered)"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 507)
        Me.Controls.Add(Me.splitCompatibility)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.mnu
        Me.Name = "frmMain"
        Me.Text = "ZendaDor - Free Article 5 Browser"
        Me.splitCompatibility.Panel1.ResumeLayout(False)
        Me.splitCompatibility.Panel2.ResumeLayout(False)
        Me.splitCompatibility.Panel2.PerformLayout()
        CType(Me.splitCompatibility, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitCompatibility.ResumeLayout(False)
        Me.tableLayout.ResumeLayout(False)
        Me.tableLayout.PerformLayout()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.tool.ResumeLayout(False)
        Me.tool.PerformLayout()
        Me.status.ResumeLayout(False)
        Me.status.PerformLayout()
        Me.mnu.ResumeLayout(False)
        Me.mnu.PerformLayout()
        Me.context.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents splitCompatibility As SplitContainer
    Friend WithEvents tableLayout As TableLayoutPanel
    Friend WithEvents lblCompatibility As Label
    Friend WithEvents btnCompatibilityRefresh As Button
    Friend WithEvents ilOutput As ImageList
    Friend WithEvents ilSearch As ImageList
    Friend WithEvents status As StatusStrip
    Friend WithEvents statusLabel As ToolStripStatusLabel
    Friend WithEvents context As ContextMenuStrip
    Friend WithEvents mnuCopy As ToolStripMenuItem
    Friend WithEvents mnuClear As ToolStripMenuItem
    Friend WithEvents mnuSep3 As ToolStripSeparator
    Friend WithEvents mnuExport As ToolStripMenuItem
    Friend WithEvents mnuExportText As ToolStripMenuItem
    Friend WithEvents mnuExportCSV As ToolStripMenuItem
    Friend WithEvents mnuSep4 As ToolStripSeparator
    Friend WithEvents mnuSummary As ToolStripMenuItem
    Friend WithEvents mnuSummaryFiltered As ToolStripMenuItem
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents treeOutput As TreeView
    Friend WithEvents tool As ToolStrip
    Friend WithEvents toolCopy As ToolStripButton
    Friend WithEvents toolClear As ToolStripButton
    Friend WithEvents toolSep1 As ToolStripSeparator
    Friend WithEvents toolExport As ToolStripDropDownButton
    Friend WithEvents toolExportText As ToolStripMenuItem
    Friend WithEvents toolExportCSV As ToolStripMenuItem
    Friend WithEvents toolSep2 As ToolStripSeparator
    Friend WithEvents toolSummary As ToolStripButton
    Friend WithEvents toolSummaryFiltered As ToolStripButton
    Friend WithEvents treeSearch As ctrlTreeViewExtended
    Friend WithEvents mnu As MenuStrip
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuFileExit As ToolStripMenuItem
    Friend WithEvents mnuHelp As ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As ToolStripMenuItem
End Class
