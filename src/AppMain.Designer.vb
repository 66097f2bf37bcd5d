<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppMain))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewScanner = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewViewer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewSimulator = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenAsScannerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenAsReaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenAsSimulatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenRecentFileViewerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer01 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer02 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer03 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer04 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer05 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer06 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer07 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer08 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer09 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentViewer10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenRecentFileSimulatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator01 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator02 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator03 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator04 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator05 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator06 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator07 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator08 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator09 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentAsSimulator10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewScannerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewViewerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewSimulatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewConfiguratorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.closeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tbcMain = New System.Windows.Forms.TabControl()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.ToolsMenu, Me.WindowsMenu, Me.HelpMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.MdiWindowListItem = Me.WindowsMenu
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(933, 24)
        Me.MenuStrip.TabIndex = 8
        Me.MenuStrip.Text = "MenuStrip"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.mnuSave, Me.mnuSaveAs, Me.ToolStripSeparator2, Me.OpenRecentFileViewerToolStripMenuItem, Me.OpenRecentFileSimulatorToolStripMenuItem, Me.ToolStripSeparator3, Me.ExitToolStripMenuItem})
        Me.FileMenu.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(42, 20)
        Me.FileMenu.Text = "&Files"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewScanner, Me.mnuNewViewer, Me.mnuNewSimulator})
        Me.NewToolStripMenuItem.Image = My.Resources.Resources.NewDocument
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.NewToolStripMenuItem.Text = "&New..."
        '
        'mnuNewScanner
        '
        Me.mnuNewScanner.Name = "mnuNewScanner"
        Me.mnuNewScanner.Size = New System.Drawing.Size(180, 22)
        Me.mnuNewScanner.Text = "Scanner"
        '
        'mnuNewViewer
        '
        Me.mnuNewViewer.Name = "mnuNewViewer"
        Me.mnuNewViewer.Size = New System.Drawing.Size(180, 22)
        Me.mnuNewViewer.Text = "Viewer"
        Me.mnuNewViewer.Visible = False
        '
        'mnuNewSimulator
        '
        Me.mnuNewSimulator.Name = "mnuNewSimulator"
        Me.mnuNewSimulator.Size = New System.Drawing.Size(180, 22)
        Me.mnuNewSimulator.Text = "Simulator"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenAsScannerToolStripMenuItem, Me.OpenAsReaderToolStripMenuItem, Me.OpenAsSimulatorToolStripMenuItem})
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.OpenToolStripMenuItem.Text = "&Open Data File..."
        '
        'OpenAsScannerToolStripMenuItem
        '
        Me.OpenAsScannerToolStripMenuItem.Name = "OpenAsScannerToolStripMenuItem"
        Me.OpenAsScannerToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.OpenAsScannerToolStripMenuItem.Text = "As Scanner..."
        '
        'OpenAsReaderToolStripMenuItem
        '
        Me.OpenAsReaderToolStripMenuItem.Name = "OpenAsReaderToolStripMenuItem"
        Me.OpenAsReaderToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.OpenAsReaderToolStripMenuItem.Text = "As Viewer..."
        '
        'OpenAsSimulatorToolStripMenuItem
        '
        Me.OpenAsSimulatorToolStripMenuItem.Name = "OpenAsSimulatorToolStripMenuItem"
        Me.OpenAsSimulatorToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.OpenAsSimulatorToolStripMenuItem.Text = "As Simulator..."
        '
        'mnuSave
        '
        Me.mnuSave.Image = My.Resources.Resources.Save16_16
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Size = New System.Drawing.Size(225, 22)
        Me.mnuSave.Text = "&Save to Data File"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Image = My.Resources.Resources.Save16_16
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Size = New System.Drawing.Size(225, 22)
        Me.mnuSaveAs.Text = "Save to Data File &As..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(222, 6)
        '
        'OpenRecentFileViewerToolStripMenuItem
        '
        Me.OpenRecentFileViewerToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RecentViewer01, Me.RecentViewer02, Me.RecentViewer03, Me.RecentViewer04, Me.RecentViewer05, Me.RecentViewer06, Me.RecentViewer07, Me.RecentViewer08, Me.RecentViewer09, Me.RecentViewer10})
        Me.OpenRecentFileViewerToolStripMenuItem.Name = "OpenRecentFileViewerToolStripMenuItem"
        Me.OpenRecentFileViewerToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.OpenRecentFileViewerToolStripMenuItem.Text = "&Recent Data File as viewer..."
        '
        'RecentViewer01
        '
        Me.RecentViewer01.Enabled = False
        Me.RecentViewer01.Name = "RecentViewer01"
        Me.RecentViewer01.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer01.Text = "1: "
        '
        'RecentViewer02
        '
        Me.RecentViewer02.Enabled = False
        Me.RecentViewer02.Name = "RecentViewer02"
        Me.RecentViewer02.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer02.Text = "2:"
        '
        'RecentViewer03
        '
        Me.RecentViewer03.Enabled = False
        Me.RecentViewer03.Name = "RecentViewer03"
        Me.RecentViewer03.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer03.Text = "3:"
        '
        'RecentViewer04
        '
        Me.RecentViewer04.Enabled = False
        Me.RecentViewer04.Name = "RecentViewer04"
        Me.RecentViewer04.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer04.Text = "4:"
        '
        'RecentViewer05
        '
        Me.RecentViewer05.Enabled = False
        Me.RecentViewer05.Name = "RecentViewer05"
        Me.RecentViewer05.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer05.Text = "5:"
        '
        'RecentViewer06
        '
        Me.RecentViewer06.Enabled = False
        Me.RecentViewer06.Name = "RecentViewer06"
        Me.RecentViewer06.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer06.Text = "6:"
        '
        'RecentViewer07
        '
        Me.RecentViewer07.Enabled = False
        Me.RecentViewer07.Name = "RecentViewer07"
        Me.RecentViewer07.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer07.Text = "7:"
        '
        'RecentViewer08
        '
        Me.RecentViewer08.Enabled = False
        Me.RecentViewer08.Name = "RecentViewer08"
        Me.RecentViewer08.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer08.Text = "8:"
        '
        'RecentViewer09
        '
        Me.RecentViewer09.Enabled = False
        Me.RecentViewer09.Name = "RecentViewer09"
        Me.RecentViewer09.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer09.Text = "9:"
        '
        'RecentViewer10
        '
        Me.RecentViewer10.Enabled = False
        Me.RecentViewer10.Name = "RecentViewer10"
        Me.RecentViewer10.Size = New System.Drawing.Size(89, 22)
        Me.RecentViewer10.Text = "10:"
        '
        'OpenRecentFileSimulatorToolStripMenuItem
        '
        Me.OpenRecentFileSimulatorToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RecentAsSimulator01, Me.RecentAsSimulator02, Me.RecentAsSimulator03, Me.RecentAsSimulator04, Me.RecentAsSimulator05, Me.RecentAsSimulator06, Me.RecentAsSimulator07, Me.RecentAsSimulator08, Me.RecentAsSimulator09, Me.RecentAsSimulator10})
        Me.OpenRecentFileSimulatorToolStripMenuItem.Name = "OpenRecentFileSimulatorToolStripMenuItem"
        Me.OpenRecentFileSimulatorToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.OpenRecentFileSimulatorToolStripMenuItem.Text = "Recent Data File as simulator"
        '
        'RecentAsSimulator01
        '
        Me.RecentAsSimulator01.Name = "RecentAsSimulator01"
        Me.RecentAsSimulator01.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator01.Text = "1:"
        '
        'RecentAsSimulator02
        '
        Me.RecentAsSimulator02.Name = "RecentAsSimulator02"
        Me.RecentAsSimulator02.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator02.Text = "2:"
        '
        'RecentAsSimulator03
        '
        Me.RecentAsSimulator03.Name = "RecentAsSimulator03"
        Me.RecentAsSimulator03.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator03.Text = "3:"
        '
        'RecentAsSimulator04
        '
        Me.RecentAsSimulator04.Name = "RecentAsSimulator04"
        Me.RecentAsSimulator04.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator04.Text = "4:"
        '
        'RecentAsSimulator05
        '
        Me.RecentAsSimulator05.Name = "RecentAsSimulator05"
        Me.RecentAsSimulator05.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator05.Text = "5:"
        '
        'RecentAsSimulator06
        '
        Me.RecentAsSimulator06.Name = "RecentAsSimulator06"
        Me.RecentAsSimulator06.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator06.Text = "6:"
        '
        'RecentAsSimulator07
        '
        Me.RecentAsSimulator07.Name = "RecentAsSimulator07"
        Me.RecentAsSimulator07.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator07.Text = "7:"
        '
        'RecentAsSimulator08
        '
        Me.RecentAsSimulator08.Name = "RecentAsSimulator08"
        Me.RecentAsSimulator08.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator08.Text = "8:"
        '
        'RecentAsSimulator09
        '
        Me.RecentAsSimulator09.Name = "RecentAsSimulator09"
        Me.RecentAsSimulator09.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator09.Text = "9:"
        '
        'RecentAsSimulator10
        '
        Me.RecentAsSimulator10.Name = "RecentAsSimulator10"
        Me.RecentAsSimulator10.Size = New System.Drawing.Size(89, 22)
        Me.RecentAsSimulator10.Text = "10:"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(222, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Image = My.Resources.Resources.CloseIcon
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'ToolsMenu
        '
        Me.ToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewScannerToolStripMenuItem, Me.ToolStripMenuItem1, Me.NewViewerToolStripMenuItem, Me.ToolStripSeparator1, Me.NewSimulatorToolStripMenuItem, Me.ToolStripMenuItem3, Me.NewConfiguratorToolStripMenuItem})
        Me.ToolsMenu.Name = "ToolsMenu"
        Me.ToolsMenu.Size = New System.Drawing.Size(46, 20)
        Me.ToolsMenu.Text = "&Tools"
        Me.ToolsMenu.Visible = False
        '
        'NewScannerToolStripMenuItem
        '
        Me.NewScannerToolStripMenuItem.Name = "NewScannerToolStripMenuItem"
        Me.NewScannerToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.NewScannerToolStripMenuItem.Text = "New &Scanner"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(166, 6)
        '
        'NewViewerToolStripMenuItem
        '
        Me.NewViewerToolStripMenuItem.Name = "NewViewerToolStripMenuItem"
        Me.NewViewerToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.NewViewerToolStripMenuItem.Text = "New &Viewer"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(166, 6)
        '
        'NewSimulatorToolStripMenuItem
        '
        Me.NewSimulatorToolStripMenuItem.Name = "NewSimulatorToolStripMenuItem"
        Me.NewSimulatorToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.NewSimulatorToolStripMenuItem.Text = "New S&imulator"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(166, 6)
        Me.ToolStripMenuItem3.Visible = False
        '
        'NewConfiguratorToolStripMenuItem
        '
        Me.NewConfiguratorToolStripMenuItem.Name = "NewConfiguratorToolStripMenuItem"
        Me.NewConfiguratorToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.NewConfiguratorToolStripMenuItem.Text = "New Configurator"
        Me.NewConfiguratorToolStripMenuItem.Visible = False
        '
        'WindowsMenu
        '
        Me.WindowsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.TileHorizontalToolStripMenuItem, Me.ToolStripMenuItem2, Me.CloseAllToolStripMenuItem})
        Me.WindowsMenu.Enabled = False
        Me.WindowsMenu.Name = "WindowsMenu"
        Me.WindowsMenu.ShowShortcutKeys = False
        Me.WindowsMenu.Size = New System.Drawing.Size(68, 20)
        Me.WindowsMenu.Text = "&Windows"
        Me.WindowsMenu.Visible = False
        '
        'CascadeToolStripMenuItem
        '
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CascadeToolStripMenuItem.Text = "&Cascade"
        '
        'TileVerticalToolStripMenuItem
        '
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.TileVerticalToolStripMenuItem.Text = "Tile &Verticale"
        '
        'TileHorizontalToolStripMenuItem
        '
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.TileHorizontalToolStripMenuItem.Text = "Tile &Horizontale"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(153, 6)
        '
        'CloseAllToolStripMenuItem
        '
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CloseAllToolStripMenuItem.Text = "&Close All"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IndexToolStripMenuItem, Me.ToolStripSeparator8, Me.AboutToolStripMenuItem})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Size = New System.Drawing.Size(44, 20)
        Me.HelpMenu.Text = "Help"
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Image = CType(resources.GetObject("IndexToolStripMenuItem.Image"), System.Drawing.Image)
        Me.IndexToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.IndexToolStripMenuItem.Text = "&Help"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(113, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.AboutIcon
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'tbcMain
        '
        Me.tbcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbcMain.Location = New System.Drawing.Point(0, 24)
        Me.tbcMain.Name = "tbcMain"
        Me.tbcMain.SelectedIndex = 0
        Me.tbcMain.Size = New System.Drawing.Size(933, 579)
        Me.tbcMain.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.tbcMain.TabIndex = 12
        '
        'AppMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(933, 603)
        Me.Controls.Add(Me.tbcMain)
        Me.Controls.Add(Me.MenuStrip)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.MinimumSize = New System.Drawing.Size(220, 120)
        Me.Name = "AppMain"
        Me.Text = "NG-MScan 2"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewScannerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewConfiguratorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenAsScannerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenAsReaderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenAsSimulatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSimulatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewViewerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents closeTimer As System.Windows.Forms.Timer
    Friend WithEvents tbcMain As System.Windows.Forms.TabControl
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewScanner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewViewer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewSimulator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenRecentFileViewerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer01 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenRecentFileSimulatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer02 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer03 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer04 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer05 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer06 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer07 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer08 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer09 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentViewer10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RecentAsSimulator01 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator02 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator03 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator04 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator05 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator06 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator07 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator08 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator09 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentAsSimulator10 As System.Windows.Forms.ToolStripMenuItem

End Class
