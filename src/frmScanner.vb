' Sets up one window that either scans M-Bus devices or views telegrams taken from a file or from
' a single imported hex telegram. The constructor copies the passed settings into Scanner, sets
' options on its own mBusCTRL control, and adjusts menus and controls by WinType. It then builds
' the grid with loadTelegramsGrid and fills it through loadImportedTegram or loadScanFile. These
' steps share Records, devInd and Scanner, and the grid must be built first because it creates the
' Records collection that the loaders fill.
Imports System.Threading
Imports VIBlend.WinForms.DataGridView

Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

    Dim firstRead As Boolean = True
    ''' <summary>
    ''' Each window has its own control instance. The constructor sets its options, and
    ''' loadImportedTegram and the MBusRecord constructor read decoded telegram data from it.
    ''' </summary>
    Dim mBusCTRL As New MBUSRACX4CTRLLib.MBusRacX4
    ''' <summary>
    ''' This initial instance is replaced by the Scan argument in the constructor.
    ''' </summary>
    Dim Scanner As New modDeclaration.MBus_Scanner

#Region " ScannerWindow "

    Friend Sub New(ByVal Scan As modDeclaration.MBus_Scanner, ByVal sNum As Integer, ByVal sTabIndex As Integer)
        Try
            ' Location and Size come from the saved window settings and are applied before
            ' InitializeComponent runs.
            Me.Location = Scan.Window.Location
            Me.Size = Scan.Window.Size

            scanNum = sNum
            myTabIndex = sTabIndex

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'License
            VIBlend.Utilities.Licensing.LicenseContent = "<VIBLEND_LICENSE_KEY>"
            ' A failed license check only shows a message; construction still continues.
            If Not VIBlend.Utilities.Licensing.ValidateLicense(vdgvTelegrams) Then
                MsgBox("ViBlend License Error !" & vbNewLine & vbNewLine & "Please contact Belrarex support.", MsgBoxStyle.Critical)
            End If

            'Set Class to Window Data Field
            Scanner = Scan

            ' These options are set before any telegram is interpreted, so imported and file
            ' telegrams are decoded with the same settings.
            mBusCTRL.OPTAutoREQUD1 = 0
            mBusCTRL.LNGLanguage = 0
            mBusCTRL.OPTMessagesOn = 1
            mBusCTRL.OPTOnlyVIFUnitsWithoutMultiplier = 0

            ' Save is offered only when a file path is set, so a window opened from an imported
            ' telegram with an empty path cannot save.
            If (Scanner.File.Length <> 0) Then
                tsmScanMenuSave.Enabled = True
            Else
                tsmScanMenuSave.Enabled = False
            End If

            lblGatewayStatus.Text = ""

            ' Any WinType other than Viewer or Scanner leaves Type and these controls as the
            ' designer set them.
            If Scanner.WinType = modDeclaration.WindowType.Viewer Then
                Type = modDeclaration.WindowType.Viewer

                ' An imported telegram has no file, so the title names the viewer rather than a
                ' file name.
                If (Scanner.ImportTelegram.Length <> 0) Then
                    Me.Text = "M-Bus Telegram Viewer"
                    AppMain.tbcMain.TabPages(sTabIndex).Text = "M-Bus Telegram Viewer"
                Else
                    Me.Text = "M-Bus Viewer File : " & System.IO.Path.GetFileName(Scanner.File)
                    AppMain.tbcMain.TabPages(sTabIndex).Text = "M-Bus Viewer File : " & System.IO.Path.GetFileName(Scanner.File)
                End If

                tsmScanMenuOpenFile.Visible = True
                tbcTelegrams.TabIndex = 0
                ' In a viewer the telegram tabs are disabled, while a scanner enables them.
                tbcTelegrams.Enabled = False
                txbDeviceComments.ReadOnly = False
                txbDeviceComments.BackColor = SystemColors.Window
                btnClearDevValues.Enabled = False
                ImportToolStripMenuItem.Visible = True

            ElseIf Scanner.WinType = modDeclaration.WindowType.Scanner Then
                Type = modDeclaration.WindowType.Scanner
                'Set Window Text and TabPage Text

                If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                    AppMain.tbcMain.TabPages(sTabIndex).Text = "M-Bus Scanner on " & Scanner.Port.Name
                ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                    AppMain.tbcMain.TabPages(sTabIndex).Text = "M-Bus Scanner via PCD Gateway"
                Else
                    AppMain.tbcMain.TabPages(sTabIndex).Text = "M-Bus Scanner"
                End If

                tsmScanMenuOpenFile.Visible = False
                tbcTelegrams.Enabled = True
                txbDeviceComments.ReadOnly = False
                btnClearDevValues.Enabled = True
                lblGatewayStatus.ForeColor = Color.Black
                ' The status text is kept in Tag and copied into Text.
                lblGatewayStatus.Tag = "PCD Gateway is Closed"
                lblGatewayStatus.Text = lblGatewayStatus.Tag
                ImportToolStripMenuItem.Visible = False

            End If
            Me.Name = Scanner.Name

            ' Old rows are cleared before the row template is changed, so only rows added later
            ' get the 16-pixel fixed height.
            dgvTelegrams.Rows.Clear()
            dgvTelegrams.RowTemplate.Height = 16
            dgvTelegrams.RowTemplate.Resizable = DataGridViewTriState.[False]

            ' This must run before either loader, because it creates the Records collection they
            ' clear and fill.
            loadTelegramsGrid()

            'Check if Importtelegram

            If (Scanner.ImportTelegram.Length <> 0) Then
                ' loadImportedTegram returns False only when it throws. In that case the gateway
                ' label is blanked, and the label stays hidden either way.
                lblGatewayStatus.Visible = False
                If loadImportedTegram() = False Then
                    lblGatewayStatus.Text = ""
                End If
                tssScannerStatus.Text = ""
                tssPG5Status.Text = ""
            Else
                ' For a scanner, the tab text is then copied from the window title that
                ' loadScanFile sets.
                loadScanFile(Scanner.File)
                ' loadScanFile takes the port from the data file.
                If Scanner.WinType = modDeclaration.WindowType.Scanner Then AppMain.tbcMain.TabPages(sTabIndex).Text = Me.Text
            End If

            DLMSReadBuffer = ""

        Catch ex As Exception
            ' If the failure came before the assignment to Scanner, this check reads the field's
            ' initial instance.
            If Scanner.WinType = modDeclaration.WindowType.Viewer Then
                MsgBox("Open new Viewer Window Failed : " & ex.Message)
            Else
                MsgBox("Open new Scanner Window Failed : " & ex.Message)
            End If
        End Try
    End Sub

    Private Sub setPanels()
    End Sub

    'Telegram Tab Page

    Private Sub loadTelegramsGrid()
        Try
            ' Both grids are cleared, and Records is replaced by a new empty collection that
            ' becomes the data source.
            dgwDevices.Rows.Clear()

            vdgvTelegrams.Clear()
            Records = New Collection

            vdgvTelegrams.Clear()

            vdgvTelegrams.RowsHierarchy.AllowDragDrop = False
            vdgvTelegrams.ColumnsHierarchy.AllowDragDrop = False

            vdgvTelegrams.EnableToolTips = True

            ' In each BoundField the first argument is the column header and the second is the
            ' property read from each record.
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("M-Bus Device", ""))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Sel", "Selection"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Tel - Pos", "Posi"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Tariff", "Tarif"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Unit", "Unit"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Storage", "Storage"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Function", "FunctTxt"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Format", "DIF"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Value Information", "VIF"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Value", "Value"))
            vdgvTelegrams.BoundFields.Add(New VIBlend.WinForms.DataGridView.BoundField("Name", "Name"))

            ' Records are grouped under their Device property, and the group column is shown as
            ' "Address".
            vdgvTelegrams.GroupingColumns.Add(New VIBlend.WinForms.DataGridView.BoundField("Address", "Device"))
            vdgvTelegrams.GroupingEnabled = True

            vdgvTelegrams.DataSource = Records
            vdgvTelegrams.DataBind()
            vdgvTelegrams.ColumnsHierarchy.Fixed = True
        Catch ex As Exception
            MsgBox("loadTelegramsGrid Function Error : " & ex.Message)
        End Try
    End Sub

    Private Function loadImportedTegram() As Boolean
        Try
            ' devInd counts telegrams loaded into this window and is used as the device index of
            ' new records.
            devInd = 0

            Records.Clear()
            Scanner.Views = "111"

            modDeclaration.Gateway.ChannelType = ""
            modDeclaration.Gateway.Firmware = ""
            modDeclaration.Gateway.Hardware = ""

            ' Fixed port defaults are written for imported telegrams. For example, COM 255 gives
            ' the name "COM255" at 2400 baud.
            Scanner.Port.COM = 255
            Scanner.Port.Name = "COM" & CStr(Scanner.Port.COM)
            Scanner.Port.Baudrate = 2400
            Scanner.Port.Timeout = 1
            Scanner.Port.Repetition = 2
            Scanner.Port.RTS = 0
            Scanner.Port.DTR = 0
            Scanner.SNDNKE = 0
            Scanner.TelInterval = 250
            Scanner.GetAll = 0
            Scanner.ShowAll = 0
            Scanner.ScanAdd = 0
            Scanner.ReadAdd = 0
            Scanner.ConnectionType = modDeclaration.ConnectionType.COM
            Scanner.GateChanNum = -1

            ' An empty telegram shows an error but still refreshes the grid and returns True.
            If Scanner.ImportTelegram.Length <> 0 Then
                SplitContainerBase.Panel1Collapsed = True
                tsmToolsMenu.Visible = False
                WindowToolStripMenuItem.Visible = False

                mBusCTRL.APPInterpretTelegramHex(Scanner.ImportTelegram)

                ' A test result of 3 is treated as a successful decode; any other value shows the
                ' text for APPReceiveError.
                If mBusCTRL.APPReceiveTest = 3 Then
                    ' One MBusRecord is made for each data record, 1 to APPDataRecordNumber.
                    ' Records.Count gives its running index, and DataKey is the collection key, so
                    ' a repeated key throws and ends in the catch below.
                    For x = 1 To mBusCTRL.APPDataRecordNumber

                        Rec = New MBusRecord(devInd, Records.Count, x, 1, 1, "", -1, mBusCTRL)
                        Records.Add(Rec, Rec.DataKey)

                    Next

                    ' One imported telegram counts as one device. The comment box title uses the
                    ' address of the last record created.
                    devInd += 1
                    gpbDeviceComments.Text = "Counter " & Rec.Address & " Comment"
                Else
                    lblImportError.Text = "Import Error : " & getErrorText(mBusCTRL.APPReceiveError)
                    lblImportError.Visible = True
                End If
            Else
                lblImportError.Text = "Import Error : Empty Telegram"
                lblImportError.Visible = True
            End If

            ' Every path that does not throw refreshes the grid from Records, including the error
            ' paths.
            refreshDataGrid()

            Return True

        Catch ex As Exception
            ' An exception shows its message in the import label, and the False result makes the
            ' constructor blank the gateway status.
            lblImportError.Text = "Import Error : " & ex.Message
            lblImportError.Visible = True
            Return False
        End Try
    End Function

#End Region

End Class
