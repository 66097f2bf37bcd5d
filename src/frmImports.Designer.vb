<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImports
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImports))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.dgwImports = New System.Windows.Forms.DataGridView()
        Me.txbImportTelegram = New System.Windows.Forms.TextBox()
        Me.lblImportTelegram = New System.Windows.Forms.Label()
        Me.ckbAddHeader = New System.Windows.Forms.CheckBox()
        Me.Selected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DeviceAdd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceManu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceGene = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceMedia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Telegrams = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Comments = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgwImports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(453, 172)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(380, 172)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(67, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'dgwImports
        '
        Me.dgwImports.AllowUserToAddRows = False
        Me.dgwImports.AllowUserToDeleteRows = False
        Me.dgwImports.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.NullValue = Nothing
        Me.dgwImports.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgwImports.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgwImports.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgwImports.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwImports.CausesValidation = False
        Me.dgwImports.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwImports.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgwImports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgwImports.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Selected, Me.DeviceAdd, Me.DeviceId, Me.DeviceManu, Me.DeviceGene, Me.DeviceMedia, Me.Telegrams, Me.Comments})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgwImports.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgwImports.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dgwImports.Location = New System.Drawing.Point(12, 12)
        Me.dgwImports.MultiSelect = False
        Me.dgwImports.Name = "dgwImports"
        Me.dgwImports.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgwImports.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgwImports.RowHeadersVisible = False
        Me.dgwImports.RowHeadersWidth = 28
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.dgwImports.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.dgwImports.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgwImports.Size = New System.Drawing.Size(508, 154)
        Me.dgwImports.TabIndex = 4
        '
        'txbImportTelegram
        '
        Me.txbImportTelegram.AllowDrop = True
        Me.txbImportTelegram.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbImportTelegram.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txbImportTelegram.Location = New System.Drawing.Point(12, 34)
        Me.txbImportTelegram.Multiline = True
        Me.txbImportTelegram.Name = "txbImportTelegram"
        Me.txbImportTelegram.Size = New System.Drawing.Size(508, 77)
        Me.txbImportTelegram.TabIndex = 0
        '
        'lblImportTelegram
        '
        Me.lblImportTelegram.AutoSize = True
        Me.lblImportTelegram.Location = New System.Drawing.Point(12, 18)
        Me.lblImportTelegram.Name = "lblImportTelegram"
        Me.lblImportTelegram.Size = New System.Drawing.Size(163, 13)
        Me.lblImportTelegram.TabIndex = 6
        Me.lblImportTelegram.Text = "Enter the M-Bus telgram to import"
        '
        'ckbAddHeader
        '
        Me.ckbAddHeader.AutoSize = True
        Me.ckbAddHeader.Location = New System.Drawing.Point(12, 117)
        Me.ckbAddHeader.Name = "ckbAddHeader"
        Me.ckbAddHeader.Size = New System.Drawing.Size(272, 17)
        Me.ckbAddHeader.TabIndex = 7
        Me.ckbAddHeader.Text = "Add Header (4 bytes) + checksum and end (2 bytes)"
        Me.ckbAddHeader.UseVisualStyleBackColor = True
        '
        'Selected
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.NullValue = "False"
        Me.Selected.DefaultCellStyle = DataGridViewCellStyle6
        Me.Selected.FalseValue = "False"
        Me.Selected.FillWeight = 40.0!
        Me.Selected.Frozen = True
        Me.Selected.HeaderText = "Import"
        Me.Selected.Name = "Selected"
        Me.Selected.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Selected.TrueValue = "True"
        Me.Selected.Width = 40
        '
        'DeviceAdd
        '
        Me.DeviceAdd.HeaderText = "Add"
        Me.DeviceAdd.MinimumWidth = 20
        Me.DeviceAdd.Name = "DeviceAdd"
        Me.DeviceAdd.ReadOnly = True
        Me.DeviceAdd.Width = 40
        '
        'DeviceId
        '
        Me.DeviceId.HeaderText = "Device ID"
        Me.DeviceId.MinimumWidth = 20
        Me.DeviceId.Name = "DeviceId"
        Me.DeviceId.ReadOnly = True
        Me.DeviceId.Width = 70
        '
        'DeviceManu
        '
        Me.DeviceManu.HeaderText = "Manufacturer"
        Me.DeviceManu.MinimumWidth = 20
        Me.DeviceManu.Name = "DeviceManu"
        Me.DeviceManu.ReadOnly = True
        Me.DeviceManu.Width = 80
        '
        'DeviceGene
        '
        Me.DeviceGene.HeaderText = "Generation"
        Me.DeviceGene.MinimumWidth = 20
        Me.DeviceGene.Name = "DeviceGene"
        Me.DeviceGene.ReadOnly = True
        Me.DeviceGene.Width = 70
        '
        'DeviceMedia
        '
        Me.DeviceMedia.HeaderText = "Medium"
        Me.DeviceMedia.MinimumWidth = 20
        Me.DeviceMedia.Name = "DeviceMedia"
        Me.DeviceMedia.ReadOnly = True
        Me.DeviceMedia.Width = 60
        '
        'Telegrams
        '
        Me.Telegrams.HeaderText = "Telegrams"
        Me.Telegrams.MinimumWidth = 20
        Me.Telegrams.Name = "Telegrams"
        Me.Telegrams.ReadOnly = True
        Me.Telegrams.Width = 60
        '
        'Comments
        '
        Me.Comments.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Comments.HeaderText = "Comments"
        Me.Comments.Name = "Comments"
        '
        'frmImports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(532, 205)
        Me.Controls.Add(Me.ckbAddHeader)
        Me.Controls.Add(Me.lblImportTelegram)
        Me.Controls.Add(Me.txbImportTelegram)
        Me.Controls.Add(Me.dgwImports)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(470, 130)
        Me.Name = "frmImports"
        Me.ShowInTaskbar = False
        Me.Text = "Imports Counter from NG-MScan File"
        Me.TopMost = True
        CType(Me.dgwImports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents dgwImports As System.Windows.Forms.DataGridView
    Friend WithEvents txbImportTelegram As System.Windows.Forms.TextBox
    Friend WithEvents lblImportTelegram As System.Windows.Forms.Label
    Friend WithEvents ckbAddHeader As System.Windows.Forms.CheckBox
    Friend WithEvents Selected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DeviceAdd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceManu As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceGene As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceMedia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Telegrams As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Comments As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
