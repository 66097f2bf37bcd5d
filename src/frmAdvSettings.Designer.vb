<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdvSettings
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.gpbMBusInterpretation = New System.Windows.Forms.GroupBox()
        Me.lblOPTVIF7C = New System.Windows.Forms.Label()
        Me.ckbOPTVIF7CInterpretation = New System.Windows.Forms.CheckBox()
        Me.gpbReadOptions = New System.Windows.Forms.GroupBox()
        Me.ckbDLMSRequests = New System.Windows.Forms.CheckBox()
        Me.gpbWriteOptions = New System.Windows.Forms.GroupBox()
        Me.ckbSendCF53 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gpbMBusInterpretation.SuspendLayout()
        Me.gpbReadOptions.SuspendLayout()
        Me.gpbWriteOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(139, 208)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Annuler"
        '
        'gpbMBusInterpretation
        '
        Me.gpbMBusInterpretation.Controls.Add(Me.lblOPTVIF7C)
        Me.gpbMBusInterpretation.Controls.Add(Me.ckbOPTVIF7CInterpretation)
        Me.gpbMBusInterpretation.Location = New System.Drawing.Point(12, 12)
        Me.gpbMBusInterpretation.Name = "gpbMBusInterpretation"
        Me.gpbMBusInterpretation.Size = New System.Drawing.Size(273, 62)
        Me.gpbMBusInterpretation.TabIndex = 4
        Me.gpbMBusInterpretation.TabStop = False
        Me.gpbMBusInterpretation.Text = "M-Bus interpretation"
        '
        'lblOPTVIF7C
        '
        Me.lblOPTVIF7C.AutoSize = True
        Me.lblOPTVIF7C.Location = New System.Drawing.Point(33, 39)
        Me.lblOPTVIF7C.Name = "lblOPTVIF7C"
        Me.lblOPTVIF7C.Size = New System.Drawing.Size(150, 13)
        Me.lblOPTVIF7C.TabIndex = 33
        Me.lblOPTVIF7C.Text = "Does not conform to the norm!"
        '
        'ckbOPTVIF7CInterpretation
        '
        Me.ckbOPTVIF7CInterpretation.AutoSize = True
        Me.ckbOPTVIF7CInterpretation.Location = New System.Drawing.Point(15, 19)
        Me.ckbOPTVIF7CInterpretation.Name = "ckbOPTVIF7CInterpretation"
        Me.ckbOPTVIF7CInterpretation.Size = New System.Drawing.Size(168, 17)
        Me.ckbOPTVIF7CInterpretation.TabIndex = 32
        Me.ckbOPTVIF7CInterpretation.Text = "Plain text ASCII VIF inside VIB"
        Me.ckbOPTVIF7CInterpretation.UseVisualStyleBackColor = True
        '
        'gpbReadOptions
        '
        Me.gpbReadOptions.Controls.Add(Me.ckbDLMSRequests)
        Me.gpbReadOptions.Location = New System.Drawing.Point(12, 80)
        Me.gpbReadOptions.Name = "gpbReadOptions"
        Me.gpbReadOptions.Size = New System.Drawing.Size(273, 47)
        Me.gpbReadOptions.TabIndex = 34
        Me.gpbReadOptions.TabStop = False
        Me.gpbReadOptions.Text = "Read requests"
        '
        'ckbDLMSRequests
        '
        Me.ckbDLMSRequests.AutoSize = True
        Me.ckbDLMSRequests.Location = New System.Drawing.Point(15, 19)
        Me.ckbDLMSRequests.Name = "ckbDLMSRequests"
        Me.ckbDLMSRequests.Size = New System.Drawing.Size(145, 17)
        Me.ckbDLMSRequests.TabIndex = 32
        Me.ckbDLMSRequests.Text = "Use DLMS read requests"
        Me.ckbDLMSRequests.UseVisualStyleBackColor = True
        '
        'gpbWriteOptions
        '
        Me.gpbWriteOptions.Controls.Add(Me.ckbSendCF53)
        Me.gpbWriteOptions.Enabled = False
        Me.gpbWriteOptions.Location = New System.Drawing.Point(12, 133)
        Me.gpbWriteOptions.Name = "gpbWriteOptions"
        Me.gpbWriteOptions.Size = New System.Drawing.Size(273, 47)
        Me.gpbWriteOptions.TabIndex = 35
        Me.gpbWriteOptions.TabStop = False
        Me.gpbWriteOptions.Text = "Send data to device"
        '
        'ckbSendCF53
        '
        Me.ckbSendCF53.AutoSize = True
        Me.ckbSendCF53.Location = New System.Drawing.Point(15, 19)
        Me.ckbSendCF53.Name = "ckbSendCF53"
        Me.ckbSendCF53.Size = New System.Drawing.Size(171, 17)
        Me.ckbSendCF53.TabIndex = 32
        Me.ckbSendCF53.Text = "Begin with C Field value 0x53h"
        Me.ckbSendCF53.UseVisualStyleBackColor = True
        '
        'frmAdvSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(294, 249)
        Me.Controls.Add(Me.gpbWriteOptions)
        Me.Controls.Add(Me.gpbReadOptions)
        Me.Controls.Add(Me.gpbMBusInterpretation)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "frmAdvSettings"
        Me.Text = "Advanced settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gpbMBusInterpretation.ResumeLayout(False)
        Me.gpbMBusInterpretation.PerformLayout()
        Me.gpbReadOptions.ResumeLayout(False)
        Me.gpbReadOptions.PerformLayout()
        Me.gpbWriteOptions.ResumeLayout(False)
        Me.gpbWriteOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents gpbMBusInterpretation As System.Windows.Forms.GroupBox
    Friend WithEvents ckbOPTVIF7CInterpretation As System.Windows.Forms.CheckBox
    Friend WithEvents lblOPTVIF7C As System.Windows.Forms.Label
    Friend WithEvents gpbReadOptions As System.Windows.Forms.GroupBox
    Friend WithEvents ckbDLMSRequests As System.Windows.Forms.CheckBox
    Friend WithEvents gpbWriteOptions As System.Windows.Forms.GroupBox
    Friend WithEvents ckbSendCF53 As System.Windows.Forms.CheckBox
End Class
