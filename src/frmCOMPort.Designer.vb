<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCOMPort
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
        Me.gpbCOMPort = New System.Windows.Forms.GroupBox()
        Me.lblCOM = New System.Windows.Forms.Label()
        Me.nudCOM = New System.Windows.Forms.NumericUpDown()
        Me.lblBaudrate = New System.Windows.Forms.Label()
        Me.cmbBaudrate = New System.Windows.Forms.ComboBox()
        Me.ckbDLMS = New System.Windows.Forms.CheckBox()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.cmbTimeout = New System.Windows.Forms.ComboBox()
        Me.lblRepetition = New System.Windows.Forms.Label()
        Me.nudRepetition = New System.Windows.Forms.NumericUpDown()
        Me.ckbRTS = New System.Windows.Forms.CheckBox()
        Me.ckbDTR = New System.Windows.Forms.CheckBox()
        Me.gpbConnection = New System.Windows.Forms.GroupBox()
        Me.rbtCOM = New System.Windows.Forms.RadioButton()
        Me.rbtPG5 = New System.Windows.Forms.RadioButton()
        Me.gpbGateway = New System.Windows.Forms.GroupBox()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.cmbChannel = New System.Windows.Forms.ComboBox()
        Me.lblPG5Timeout = New System.Windows.Forms.Label()
        Me.nudPG5Timeout = New System.Windows.Forms.NumericUpDown()
        Me.lblPG5Repetition = New System.Windows.Forms.Label()
        Me.nudPG5Repetition = New System.Windows.Forms.NumericUpDown()
        Me.ckbKeepAlive = New System.Windows.Forms.CheckBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.gpbCOMPort.SuspendLayout()
        CType(Me.nudCOM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRepetition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpbConnection.SuspendLayout()
        Me.gpbGateway.SuspendLayout()
        CType(Me.nudPG5Timeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPG5Repetition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gpbCOMPort
        '
        Me.gpbCOMPort.Controls.Add(Me.lblCOM)
        Me.gpbCOMPort.Controls.Add(Me.nudCOM)
        Me.gpbCOMPort.Controls.Add(Me.lblBaudrate)
        Me.gpbCOMPort.Controls.Add(Me.cmbBaudrate)
        Me.gpbCOMPort.Controls.Add(Me.ckbDLMS)
        Me.gpbCOMPort.Controls.Add(Me.lblTimeout)
        Me.gpbCOMPort.Controls.Add(Me.cmbTimeout)
        Me.gpbCOMPort.Controls.Add(Me.lblRepetition)
        Me.gpbCOMPort.Controls.Add(Me.nudRepetition)
        Me.gpbCOMPort.Controls.Add(Me.ckbRTS)
        Me.gpbCOMPort.Controls.Add(Me.ckbDTR)
        Me.gpbCOMPort.Location = New System.Drawing.Point(12, 12)
        Me.gpbCOMPort.Name = "gpbCOMPort"
        Me.gpbCOMPort.Size = New System.Drawing.Size(290, 132)
        Me.gpbCOMPort.TabIndex = 0
        Me.gpbCOMPort.TabStop = False
        Me.gpbCOMPort.Text = "COM port"
        '
        'lblCOM
        '
        Me.lblCOM.AutoSize = True
        Me.lblCOM.Location = New System.Drawing.Point(15, 24)
        Me.lblCOM.Name = "lblCOM"
        Me.lblCOM.Text = "Port COM"
        '
        'nudCOM
        '
        Me.nudCOM.Location = New System.Drawing.Point(110, 20)
        Me.nudCOM.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudCOM.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCOM.Name = "nudCOM"
        Me.nudCOM.Size = New System.Drawing.Size(60, 20)
        Me.nudCOM.TabIndex = 1
        Me.nudCOM.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblBaudrate
        '
        Me.lblBaudrate.AutoSize = True
        Me.lblBaudrate.Location = New System.Drawing.Point(15, 50)
        Me.lblBaudrate.Name = "lblBaudrate"
        Me.lblBaudrate.Text = "Baud rate"
        '
        'cmbBaudrate
        '
        Me.cmbBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudrate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400"})
        Me.cmbBaudrate.Location = New System.Drawing.Point(110, 46)
        Me.cmbBaudrate.Name = "cmbBaudrate"
        Me.cmbBaudrate.Size = New System.Drawing.Size(80, 21)
        Me.cmbBaudrate.TabIndex = 2
        '
        'ckbDLMS
        '
        Me.ckbDLMS.AutoSize = True
        Me.ckbDLMS.Location = New System.Drawing.Point(200, 48)
        Me.ckbDLMS.Name = "ckbDLMS"
        Me.ckbDLMS.TabIndex = 3
        Me.ckbDLMS.Text = "DLMS 7E1"
        '
        'lblTimeout
        '
        Me.lblTimeout.AutoSize = True
        Me.lblTimeout.Location = New System.Drawing.Point(15, 77)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Text = "Timeout"
        '
        'cmbTimeout
        '
        Me.cmbTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimeout.Items.AddRange(New Object() {"Short", "Medium", "Long", "Very long", "Longest"})
        Me.cmbTimeout.Location = New System.Drawing.Point(110, 73)
        Me.cmbTimeout.Name = "cmbTimeout"
        Me.cmbTimeout.Size = New System.Drawing.Size(80, 21)
        Me.cmbTimeout.TabIndex = 4
        '
        'lblRepetition
        '
        Me.lblRepetition.AutoSize = True
        Me.lblRepetition.Location = New System.Drawing.Point(15, 104)
        Me.lblRepetition.Name = "lblRepetition"
        Me.lblRepetition.Text = "Repetitions"
        '
        'nudRepetition
        '
        Me.nudRepetition.Location = New System.Drawing.Point(110, 100)
        Me.nudRepetition.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.nudRepetition.Name = "nudRepetition"
        Me.nudRepetition.Size = New System.Drawing.Size(60, 20)
        Me.nudRepetition.TabIndex = 5
        '
        'ckbRTS
        '
        Me.ckbRTS.AutoSize = True
        Me.ckbRTS.Location = New System.Drawing.Point(185, 102)
        Me.ckbRTS.Name = "ckbRTS"
        Me.ckbRTS.TabIndex = 6
        Me.ckbRTS.Text = "RTS"
        '
        'ckbDTR
        '
        Me.ckbDTR.AutoSize = True
        Me.ckbDTR.Location = New System.Drawing.Point(235, 102)
        Me.ckbDTR.Name = "ckbDTR"
        Me.ckbDTR.TabIndex = 7
        Me.ckbDTR.Text = "DTR"
        '
        'gpbConnection
        '
        Me.gpbConnection.Controls.Add(Me.rbtCOM)
        Me.gpbConnection.Controls.Add(Me.rbtPG5)
        Me.gpbConnection.Location = New System.Drawing.Point(12, 150)
        Me.gpbConnection.Name = "gpbConnection"
        Me.gpbConnection.Size = New System.Drawing.Size(290, 48)
        Me.gpbConnection.TabIndex = 1
        Me.gpbConnection.TabStop = False
        Me.gpbConnection.Text = "Connection"
        '
        'rbtCOM
        '
        Me.rbtCOM.AutoSize = True
        Me.rbtCOM.Location = New System.Drawing.Point(15, 20)
        Me.rbtCOM.Name = "rbtCOM"
        Me.rbtCOM.TabIndex = 0
        Me.rbtCOM.Text = "COM port"
        '
        'rbtPG5
        '
        Me.rbtPG5.AutoSize = True
        Me.rbtPG5.Location = New System.Drawing.Point(140, 20)
        Me.rbtPG5.Name = "rbtPG5"
        Me.rbtPG5.TabIndex = 1
        Me.rbtPG5.Text = "PCD gateway"
        '
        'gpbGateway
        '
        Me.gpbGateway.Controls.Add(Me.lblChannel)
        Me.gpbGateway.Controls.Add(Me.cmbChannel)
        Me.gpbGateway.Controls.Add(Me.lblPG5Timeout)
        Me.gpbGateway.Controls.Add(Me.nudPG5Timeout)
        Me.gpbGateway.Controls.Add(Me.lblPG5Repetition)
        Me.gpbGateway.Controls.Add(Me.nudPG5Repetition)
        Me.gpbGateway.Controls.Add(Me.ckbKeepAlive)
        Me.gpbGateway.Location = New System.Drawing.Point(12, 204)
        Me.gpbGateway.Name = "gpbGateway"
        Me.gpbGateway.Size = New System.Drawing.Size(290, 132)
        Me.gpbGateway.TabIndex = 2
        Me.gpbGateway.TabStop = False
        Me.gpbGateway.Text = "PCD gateway"
        '
        'lblChannel
        '
        Me.lblChannel.AutoSize = True
        Me.lblChannel.Location = New System.Drawing.Point(15, 24)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Text = "M-Bus channel"
        '
        'cmbChannel
        '
        Me.cmbChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel.Location = New System.Drawing.Point(110, 20)
        Me.cmbChannel.Name = "cmbChannel"
        Me.cmbChannel.Size = New System.Drawing.Size(160, 21)
        Me.cmbChannel.TabIndex = 0
        '
        'lblPG5Timeout
        '
        Me.lblPG5Timeout.AutoSize = True
        Me.lblPG5Timeout.Location = New System.Drawing.Point(15, 50)
        Me.lblPG5Timeout.Name = "lblPG5Timeout"
        Me.lblPG5Timeout.Text = "Timeout (ms)"
        '
        'nudPG5Timeout
        '
        Me.nudPG5Timeout.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudPG5Timeout.Location = New System.Drawing.Point(110, 46)
        Me.nudPG5Timeout.Maximum = New Decimal(New Integer() {30000, 0, 0, 0})
        Me.nudPG5Timeout.Name = "nudPG5Timeout"
        Me.nudPG5Timeout.Size = New System.Drawing.Size(60, 20)
        Me.nudPG5Timeout.TabIndex = 1
        '
        'lblPG5Repetition
        '
        Me.lblPG5Repetition.AutoSize = True
        Me.lblPG5Repetition.Location = New System.Drawing.Point(15, 77)
        Me.lblPG5Repetition.Name = "lblPG5Repetition"
        Me.lblPG5Repetition.Text = "Repetitions"
        '
        'nudPG5Repetition
        '
        Me.nudPG5Repetition.Location = New System.Drawing.Point(110, 73)
        Me.nudPG5Repetition.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPG5Repetition.Name = "nudPG5Repetition"
        Me.nudPG5Repetition.Size = New System.Drawing.Size(60, 20)
        Me.nudPG5Repetition.TabIndex = 2
        '
        'ckbKeepAlive
        '
        Me.ckbKeepAlive.AutoSize = True
        Me.ckbKeepAlive.Location = New System.Drawing.Point(15, 102)
        Me.ckbKeepAlive.Name = "ckbKeepAlive"
        Me.ckbKeepAlive.TabIndex = 3
        Me.ckbKeepAlive.Text = "Keep alive"
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(154, 346)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(71, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(231, 346)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(71, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'frmCOMPort
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(314, 381)
        Me.Controls.Add(Me.gpbCOMPort)
        Me.Controls.Add(Me.gpbConnection)
        Me.Controls.Add(Me.gpbGateway)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCOMPort"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "COM port settings"
        Me.gpbCOMPort.ResumeLayout(False)
        Me.gpbCOMPort.PerformLayout()
        CType(Me.nudCOM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRepetition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpbConnection.ResumeLayout(False)
        Me.gpbConnection.PerformLayout()
        Me.gpbGateway.ResumeLayout(False)
        Me.gpbGateway.PerformLayout()
        CType(Me.nudPG5Timeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPG5Repetition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gpbCOMPort As System.Windows.Forms.GroupBox
    Friend WithEvents lblCOM As System.Windows.Forms.Label
    Friend WithEvents nudCOM As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBaudrate As System.Windows.Forms.Label
    Friend WithEvents cmbBaudrate As System.Windows.Forms.ComboBox
    Friend WithEvents ckbDLMS As System.Windows.Forms.CheckBox
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents cmbTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents lblRepetition As System.Windows.Forms.Label
    Friend WithEvents nudRepetition As System.Windows.Forms.NumericUpDown
    Friend WithEvents ckbRTS As System.Windows.Forms.CheckBox
    Friend WithEvents ckbDTR As System.Windows.Forms.CheckBox
    Friend WithEvents gpbConnection As System.Windows.Forms.GroupBox
    Friend WithEvents rbtCOM As System.Windows.Forms.RadioButton
    Friend WithEvents rbtPG5 As System.Windows.Forms.RadioButton
    Friend WithEvents gpbGateway As System.Windows.Forms.GroupBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents cmbChannel As System.Windows.Forms.ComboBox
    Friend WithEvents lblPG5Timeout As System.Windows.Forms.Label
    Friend WithEvents nudPG5Timeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPG5Repetition As System.Windows.Forms.Label
    Friend WithEvents nudPG5Repetition As System.Windows.Forms.NumericUpDown
    Friend WithEvents ckbKeepAlive As System.Windows.Forms.CheckBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
