<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSimulator
    Inherits System.Windows.Forms.Form

    'Form overrides Dispose to clean up the component list.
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
        Me.MenuSimulator = New System.Windows.Forms.MenuStrip()
        Me.tsmFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlPort = New System.Windows.Forms.Panel()
        Me.lblCOM = New System.Windows.Forms.Label()
        Me.nudCOM = New System.Windows.Forms.NumericUpDown()
        Me.lblBaudrate = New System.Windows.Forms.Label()
        Me.cmbBaudrate = New System.Windows.Forms.ComboBox()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.SplitContainerSimu = New System.Windows.Forms.SplitContainer()
        Me.dgvMeters = New System.Windows.Forms.DataGridView()
        Me.colAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colManufacturer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMedium = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTelegram = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValues = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvTelegrams = New System.Windows.Forms.DataGridView()
        Me.colTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDirection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTelegramData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ssSimulator = New System.Windows.Forms.StatusStrip()
        Me.tssStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuSimulator.SuspendLayout()
        Me.pnlPort.SuspendLayout()
        CType(Me.nudCOM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerSimu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerSimu.Panel1.SuspendLayout()
        Me.SplitContainerSimu.Panel2.SuspendLayout()
        Me.SplitContainerSimu.SuspendLayout()
        CType(Me.dgvMeters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvTelegrams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ssSimulator.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuSimulator
        '
        Me.MenuSimulator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFile})
        Me.MenuSimulator.Location = New System.Drawing.Point(0, 0)
        Me.MenuSimulator.Name = "MenuSimulator"
        Me.MenuSimulator.Size = New System.Drawing.Size(750, 24)
        Me.MenuSimulator.TabIndex = 0
        '
        'tsmFile
        '
        Me.tsmFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSave, Me.tsmSaveAs, Me.tsmClose})
        Me.tsmFile.Name = "tsmFile"
        Me.tsmFile.Size = New System.Drawing.Size(37, 20)
        Me.tsmFile.Text = "File"
        '
        'tsmSave
        '
        Me.tsmSave.Name = "tsmSave"
        Me.tsmSave.Size = New System.Drawing.Size(152, 22)
        Me.tsmSave.Text = "Save"
        '
        'tsmSaveAs
        '
        Me.tsmSaveAs.Name = "tsmSaveAs"
        Me.tsmSaveAs.Size = New System.Drawing.Size(152, 22)
        Me.tsmSaveAs.Text = "Save As..."
        '
        'tsmClose
        '
        Me.tsmClose.Name = "tsmClose"
        Me.tsmClose.Size = New System.Drawing.Size(152, 22)
        Me.tsmClose.Text = "Close Simulator"
        '
        'pnlPort
        '
        Me.pnlPort.Controls.Add(Me.lblCOM)
        Me.pnlPort.Controls.Add(Me.nudCOM)
        Me.pnlPort.Controls.Add(Me.lblBaudrate)
        Me.pnlPort.Controls.Add(Me.cmbBaudrate)
        Me.pnlPort.Controls.Add(Me.btnStartStop)
        Me.pnlPort.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPort.Location = New System.Drawing.Point(0, 24)
        Me.pnlPort.Name = "pnlPort"
        Me.pnlPort.Size = New System.Drawing.Size(750, 34)
        Me.pnlPort.TabIndex = 1
        '
        'lblCOM
        '
        Me.lblCOM.AutoSize = True
        Me.lblCOM.Location = New System.Drawing.Point(9, 10)
        Me.lblCOM.Name = "lblCOM"
        Me.lblCOM.Size = New System.Drawing.Size(52, 13)
        Me.lblCOM.TabIndex = 0
        Me.lblCOM.Text = "COM port"
        '
        'nudCOM
        '
        Me.nudCOM.Location = New System.Drawing.Point(67, 7)
        Me.nudCOM.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudCOM.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCOM.Name = "nudCOM"
        Me.nudCOM.Size = New System.Drawing.Size(50, 20)
        Me.nudCOM.TabIndex = 1
        Me.nudCOM.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblBaudrate
        '
        Me.lblBaudrate.AutoSize = True
        Me.lblBaudrate.Location = New System.Drawing.Point(135, 10)
        Me.lblBaudrate.Name = "lblBaudrate"
        Me.lblBaudrate.Size = New System.Drawing.Size(50, 13)
        Me.lblBaudrate.TabIndex = 2
        Me.lblBaudrate.Text = "Baudrate"
        '
        'cmbBaudrate
        '
        Me.cmbBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudrate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400"})
        Me.cmbBaudrate.Location = New System.Drawing.Point(191, 6)
        Me.cmbBaudrate.Name = "cmbBaudrate"
        Me.cmbBaudrate.Size = New System.Drawing.Size(70, 21)
        Me.cmbBaudrate.TabIndex = 3
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(280, 5)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStartStop.TabIndex = 4
        Me.btnStartStop.Text = "Start"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'SplitContainerSimu
        '
        Me.SplitContainerSimu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerSimu.Location = New System.Drawing.Point(0, 58)
        Me.SplitContainerSimu.Name = "SplitContainerSimu"
        Me.SplitContainerSimu.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerSimu.Panel1
        '
        Me.SplitContainerSimu.Panel1.Controls.Add(Me.dgvMeters)
        '
        'SplitContainerSimu.Panel2
        '
        Me.SplitContainerSimu.Panel2.Controls.Add(Me.dgvTelegrams)
        Me.SplitContainerSimu.Size = New System.Drawing.Size(750, 370)
        Me.SplitContainerSimu.SplitterDistance = 150
        Me.SplitContainerSimu.TabIndex = 2
        '
        'dgvMeters
        '
        Me.dgvMeters.AllowUserToAddRows = False
        Me.dgvMeters.AllowUserToDeleteRows = False
        Me.dgvMeters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAddress, Me.colID, Me.colManufacturer, Me.colMedium, Me.colTelegram, Me.colValues})
        Me.dgvMeters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMeters.Location = New System.Drawing.Point(0, 0)
        Me.dgvMeters.Name = "dgvMeters"
        Me.dgvMeters.ReadOnly = True
        Me.dgvMeters.RowHeadersVisible = False
        Me.dgvMeters.Size = New System.Drawing.Size(750, 150)
        Me.dgvMeters.TabIndex = 0
        '
        'colAddress
        '
        Me.colAddress.HeaderText = "Address"
        Me.colAddress.Name = "colAddress"
        Me.colAddress.Width = 60
        '
        'colID
        '
        Me.colID.HeaderText = "ID"
        Me.colID.Name = "colID"
        Me.colID.Width = 80
        '
        'colManufacturer
        '
        Me.colManufacturer.HeaderText = "Manufacturer"
        Me.colManufacturer.Name = "colManufacturer"
        Me.colManufacturer.Width = 80
        '
        'colMedium
        '
        Me.colMedium.HeaderText = "Medium"
        Me.colMedium.Name = "colMedium"
        Me.colMedium.Width = 150
        '
        'colTelegram
        '
        Me.colTelegram.HeaderText = "Telegram"
        Me.colTelegram.Name = "colTelegram"
        Me.colTelegram.Width = 60
        '
        'colValues
        '
        Me.colValues.HeaderText = "Values"
        Me.colValues.Name = "colValues"
        Me.colValues.Width = 60
        '
        'dgvTelegrams
        '
        Me.dgvTelegrams.AllowUserToAddRows = False
        Me.dgvTelegrams.AllowUserToDeleteRows = False
        Me.dgvTelegrams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTime, Me.colDirection, Me.colTelegramData})
        Me.dgvTelegrams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTelegrams.Location = New System.Drawing.Point(0, 0)
        Me.dgvTelegrams.Name = "dgvTelegrams"
        Me.dgvTelegrams.ReadOnly = True
        Me.dgvTelegrams.RowHeadersVisible = False
        Me.dgvTelegrams.Size = New System.Drawing.Size(750, 216)
        Me.dgvTelegrams.TabIndex = 0
        '
        'colTime
        '
        Me.colTime.HeaderText = "Time"
        Me.colTime.Name = "colTime"
        Me.colTime.Width = 70
        '
        'colDirection
        '
        Me.colDirection.HeaderText = "Dir"
        Me.colDirection.Name = "colDirection"
        Me.colDirection.Width = 40
        '
        'colTelegramData
        '
        Me.colTelegramData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colTelegramData.HeaderText = "Telegram"
        Me.colTelegramData.Name = "colTelegramData"
        '
        'ssSimulator
        '
        Me.ssSimulator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssStatus})
        Me.ssSimulator.Location = New System.Drawing.Point(0, 428)
        Me.ssSimulator.Name = "ssSimulator"
        Me.ssSimulator.Size = New System.Drawing.Size(750, 22)
        Me.ssSimulator.TabIndex = 3
        '
        'tssStatus
        '
        Me.tssStatus.Name = "tssStatus"
        Me.tssStatus.Size = New System.Drawing.Size(0, 17)
        '
        'frmSimulator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(750, 450)
        Me.Controls.Add(Me.SplitContainerSimu)
        Me.Controls.Add(Me.pnlPort)
        Me.Controls.Add(Me.ssSimulator)
        Me.Controls.Add(Me.MenuSimulator)
        Me.MainMenuStrip = Me.MenuSimulator
        Me.Name = "frmSimulator"
        Me.Text = "M-Bus Simulator"
        Me.MenuSimulator.ResumeLayout(False)
        Me.MenuSimulator.PerformLayout()
        Me.pnlPort.ResumeLayout(False)
        Me.pnlPort.PerformLayout()
        CType(Me.nudCOM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSimu.Panel1.ResumeLayout(False)
        Me.SplitContainerSimu.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSimu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSimu.ResumeLayout(False)
        CType(Me.dgvMeters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvTelegrams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ssSimulator.ResumeLayout(False)
        Me.ssSimulator.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuSimulator As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlPort As System.Windows.Forms.Panel
    Friend WithEvents lblCOM As System.Windows.Forms.Label
    Friend WithEvents nudCOM As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBaudrate As System.Windows.Forms.Label
    Friend WithEvents cmbBaudrate As System.Windows.Forms.ComboBox
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents SplitContainerSimu As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvMeters As System.Windows.Forms.DataGridView
    Friend WithEvents colAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colManufacturer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMedium As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTelegram As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colValues As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvTelegrams As System.Windows.Forms.DataGridView
    Friend WithEvents colTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDirection As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTelegramData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ssSimulator As System.Windows.Forms.StatusStrip
    Friend WithEvents tssStatus As System.Windows.Forms.ToolStripStatusLabel
End Class
