' Loads and saves the state of an M-Bus scanner or viewer MDI child form and drives its PCD
' gateway panel. loadScanFile reads INI settings into the shared Scanner and Gateway structures,
' then calls setGatewayView, setGatewayInfos, setGatewayStatus and setReadTab before filling the
' remaining controls. In viewer mode it also rebuilds the device grid and the record collection
' from the telegrams stored in the file. setGatewayStatus is rerun by GatewayTimer, which it
' starts itself while the gateway channel is ready and stops otherwise. The stop button and
' closing the gateway both set the shared stopScan flag.
Imports System.Threading
Imports System.ComponentModel
Imports System.IO.Ports
Imports MBUSRACX4CTRLLib
Imports NG_MScan.modDeclaration

Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------------
    ' frmScanner MDI child form

    '------------------------------------------------------------------------------------------
    ' MDI related
    Private Sub frmScanner_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' Whenever this form gains focus, it is stored in the shared ActiveChild variable, so code
        ' that works on the active MDI child reaches this instance.
        ActiveChild = Me
    End Sub



    ''' <summary>
    ''' Order matters here: every Scanner and Gateway value must be loaded before the set* view
    ''' routines run, because they read those values to choose titles, visibility and button states.
    ''' Any exception aborts the whole load and is shown in a message box.
    ''' </summary>
    Private Sub loadScanFile(sFile As String)
        Dim Item As String
        Dim Telegrams As String

        Dim CommentLines As String
        Dim DevName As String

        Dim i As Integer, iv As Integer, iTel As Integer
        Dim iDevs As Integer, sDevList As String, sDevs() As String, sList() As String
        Dim iScans As Integer
        Dim iMaxScan As Integer
        Dim iMaxTel As Integer

        Try
            ' devInd numbers the devices as records are added, and Records holds the records of
            ' the previous load, so both start empty.
            devInd = 0
            Records.Clear()

            If System.IO.File.Exists(sFile) Then

                ' Each numeric setting goes through Val, so a missing key ("") becomes 0 rather
                ' than raising an error. Only Views has a non-empty default.
                Scanner.Views = ReadIniFile(sFile, "Settings", "Views", "111")
                Scanner.Port.COM = Val(ReadIniFile(sFile, "Settings", "COM", ""))
                ' The port name is built from the number, so a missing COM key gives "COM0".
                Scanner.Port.Name = "COM" & Scanner.Port.COM
                Scanner.Port.Baudrate = Val(ReadIniFile(sFile, "Settings", "Baudrate", ""))
                Scanner.Port.Timeout = Val(ReadIniFile(sFile, "Settings", "Timeout", ""))
                Scanner.Port.Repetition = Val(ReadIniFile(sFile, "Settings", "Repetition", ""))
                Scanner.Port.RTS = Val(ReadIniFile(sFile, "Settings", "RTS", ""))
                Scanner.Port.DTR = Val(ReadIniFile(sFile, "Settings", "DTR", ""))

                Scanner.SNDNKE = Val(ReadIniFile(sFile, "Settings", "SND_NKE", ""))
                Scanner.TelInterval = Val(ReadIniFile(sFile, "Settings", "TelInterval", ""))
                Scanner.GetAll = Val(ReadIniFile(sFile, "Settings", "GetAll", ""))
                Scanner.ShowAll = Val(ReadIniFile(sFile, "Settings", "ShowAll", ""))
                Scanner.ScanAdd = ReadIniFile(sFile, "Settings", "ScanAdd", "")
                Scanner.ReadAdd = Val(ReadIniFile(sFile, "Settings", "ReadAdd", ""))
                Scanner.ConnectionType = Val(ReadIniFile(sFile, "Settings", "ConnectionType", ""))

                Scanner.PG5.Vers = Val(ReadIniFile(sFile, "Gateway", "PG5", ""))
                Scanner.PG5.Timeout = Val(ReadIniFile(sFile, "Gateway", "Timeout", ""))
                Scanner.PG5.Repetition = Val(ReadIniFile(sFile, "Gateway", "Repetition", ""))
                Scanner.PG5.KeepAlive = Val(ReadIniFile(sFile, "Gateway", "KeepAlive", ""))

                Gateway.Channel.Number = Val(ReadIniFile(sFile, "Gateway", "ChannelNum", ""))
                Gateway.ChannelType = ReadIniFile(sFile, "Gateway", "ChannelType", "")
                Gateway.BufferVers = Val(ReadIniFile(sFile, "Gateway", "BufferVers", ""))
                Gateway.DriverVers = Val(ReadIniFile(sFile, "Gateway", "DriverVers", ""))
                Gateway.Baudrate = Val(ReadIniFile(sFile, "Gateway", "Baudrate", ""))

                Gateway.Firmware = ReadIniFile(sFile, "Gateway", "Firmware", "")
                Gateway.Hardware = ReadIniFile(sFile, "Gateway", "Hardware", "")

            Else
                ' Without a file, only the views, GetAll and SND_NKE get defaults. Every other
                ' Scanner and Gateway field keeps whatever value it already had.
                Scanner.Views = "111"
                Scanner.GetAll = 1
                Scanner.SNDNKE = 1

            End If

            ' No gateway channel counts as in use until setGatewayStatus finds the channel ready
            ' and copies its number here.
            Scanner.GateChanNum = -1

            ' ----------------------------------
            'view settings
            setGatewayView()
            ' ----------------------------------

            setGatewayInfos()
            setGatewayStatus()
            setReadTab()

            ' SNDNKE is numeric and is tested as a Boolean, so any nonzero value checks the box.
            If Scanner.SNDNKE Then
                ckbSendNKE.Checked = True
            Else
                ckbSendNKE.Checked = False
            End If

            ' ----------------------------------
            lblMoreData.Text = ""
            txbTelInterval.Text = Scanner.TelInterval
            txbReadAdd.Text = Scanner.ReadAdd

            ' GetAll and ShowAll are likewise treated as true when nonzero. ShowAll and the
            ' adjust-to-window option are kept mutually exclusive in the menu.
            If Scanner.GetAll Then
                ckbGetAll.Checked = True
            Else
                ckbGetAll.Checked = False
            End If

            If Scanner.ShowAll Then
                tsmShowAllTelegrams.CheckState = CheckState.Checked
                tsmAdjustToWindowHight.CheckState = CheckState.Unchecked
            Else
                tsmShowAllTelegrams.CheckState = CheckState.Unchecked
                tsmAdjustToWindowHight.CheckState = CheckState.Checked
            End If

            ' The send controls always start from fixed selections; they are not restored from the
            ' file.
            cmbSndFunction.SelectedIndex = 0
            cmbSndBaudrate.SelectedIndex = 3
            rbtSndPriAdd.Checked = True

            setViews()

            ' A viewer shows saved data only, so the scanner tab page is switched to and disabled.
            If Scanner.WinType = WindowType.Viewer Then

                SplitContainerBase.Panel1Collapsed = False
                tbcScanner.SelectedIndex = 1
                tbcScanner.Enabled = False

                If Scanner.ScanAdd.Length = 0 Then
                Else
                    sDevs = Scanner.ScanAdd.Split(",")
                    If sDevs.Length > 1 Then
                    Else
                    End If
                End If

                ' --------------------------------------
                dgwDevices.Rows.Clear()
                ' The device list is read from Scanner.File, not from sFile. "List" holds the row
                ' count first and, optionally, the index of the row to select, e.g. "3,1" adds
                ' three rows and selects the second.
                sDevList = ReadIniFile(Scanner.File, "Devices", "List", "")
                If sDevList.Length Then
                    sList = sDevList.Split(",")

                    iDevs = Convert.ToInt32(sList(0))
                    For i = 1 To iDevs
                        sDevList = ReadIniFile(Scanner.File, "Devices", "List_" & i, "")
                        sDevs = sDevList.Split(",")
                        ' Each List_i entry needs at least six comma-separated fields. The first
                        ' is a numeric flag turned into the checkbox value, so "1,..." gives True.
                        dgwDevices.Rows.Add(Convert.ToBoolean(Val(sDevs(0))), sDevs(1), sDevs(2), sDevs(3), sDevs(4), sDevs(5))
                    Next

                    dgwDevices.ClearSelection()
                    If sList.Length > 1 Then
                        dgwDevices.Rows(Convert.ToInt32(sList(1))).Selected = True
                    End If
                    ' The grid is disabled so the loaded viewer data cannot be edited.
                    dgwDevices.Enabled = False
                End If

                ' Val turns a missing Scan count into 0, which skips the loop. The per-scan
                ' Telegrams count below uses Convert.ToInt32 directly, so an empty value throws
                ' and ends the load through the Catch.
                iMaxScan = Convert.ToInt32(Val(ReadIniFile(Scanner.File, "Devices", "Scan", "")))
                devInd = 0
                For iScans = 1 To iMaxScan
                    iMaxTel = Convert.ToInt32(ReadIniFile(Scanner.File, "Scan_" & iScans, "Telegrams", ""))
                    CommentLines = ReadIniFile(Scanner.File, "Scan_" & iScans, "Comments", "")
                    ' Multi-line comments are stored on one INI line with "~" in place of line
                    ' breaks; this restores them.
                    If CommentLines.Length Then CommentLines = CommentLines.Replace("~", Environment.NewLine)
                    DevName = ReadIniFile(Scanner.File, "Scan_" & iScans, "Name", "")
                    For iTel = 1 To iMaxTel
                        ' Telegram sections are named with no separator, e.g. "Scan_2Tel_1". The
                        ' hex bytes have their spaces stripped before the control interprets them.
                        Telegrams = ReadIniFile(Scanner.File, "Scan_" & iScans & "Tel_" & iTel, "Bytes", "")
                        Telegrams = Telegrams.Replace(" ", "").Trim
                        mBusCTRL.APPInterpretTelegramHex(Telegrams)

                        ' A receive test result of 3 is taken as a successfully interpreted
                        ' telegram. Any other value shows the control's receive error text and
                        ' skips this telegram's records.
                        If mBusCTRL.APPReceiveTest = 3 Then

                            For iv = 1 To mBusCTRL.APPDataRecordNumber
                                ' The selection flag per data record is stored as
                                ' "V<n>_Selection". When it is missing, "-1" is used, which falls
                                ' in the "<0=ShowVal" case.
                                Item = ReadIniFile(Scanner.File, "Scan_" & iScans & "Tel_" & iTel, "V" & iv & "_Selection", "")
                                ' <0=ShowVal 0=Don't Show 1=Show 2=Log
                                If Item.Length = 0 Then
                                    Item = "-1"
                                End If

                                ' The record gets the current device index, its position in
                                ' Records, and the record, telegram and telegram-count numbers. A
                                ' saved name or device name then overrides the record's own
                                ' values.
                                Rec = New MBusRecord(devInd, Records.Count, iv, iTel, iMaxTel, CommentLines, Item, mBusCTRL)
                                Item = ReadIniFile(Scanner.File, "Scan_" & iScans & "Tel_" & iTel, "V" & iv & "_Name", "")
                                If Item.Length > 0 Then
                                    Rec.Name = Item
                                End If
                                If DevName.Length > 0 Then
                                    Rec.DeviceName = DevName
                                End If

                                Records.Add(Rec, Rec.DataKey)
                            Next

                            ' devInd advances once per successfully interpreted telegram, not once
                            ' per scan section. A scan with two valid telegrams therefore counts
                            ' as two counters.
                            devInd += 1
                            If devInd > 1 Then
                                tssScannerStatus.Text = "Loaded " & devInd & " counters"
                            Else
                                tssScannerStatus.Text = "Loaded " & devInd & " counter"
                            End If

                        Else
                            tssScannerStatus.Text = "M-Bus Load Scan Error : " & getErrorText(mBusCTRL.APPReceiveError)
                        End If

                    Next iTel
                Next iScans

                ' The grid is refreshed only after all scans are read, so it shows the complete
                ' record set at once.
                refreshDataGrid()

            Else
                ' In scanner mode the scanner tab is selected and enabled again, since a viewer
                ' load may have disabled it.
                tbcScanner.SelectedIndex = 0
                tbcScanner.Enabled = True

            End If


        Catch ex As Exception
            MsgBox("loadScanFile Error : " & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The close is cancelled while a scan is running. Otherwise settings are saved before the
    ''' gateway is closed.
    ''' </summary>
    Private Sub frmScanner_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Returning after e.Cancel keeps settings unsaved and the gateway open while the form
            ' stays.
            If AppMain.scanRunning Then
                e.Cancel = True
                MsgBox("A scan is still running; please first stop the scan", MsgBoxStyle.Exclamation)
                Return
            End If

            saveScannerSettings()
            ClosePG5()

        Catch ex As Exception
            ' Errors are only logged, so a failure during saving never blocks the close.
            newLogEvent(LogTypes.EROR, "frmScanner_FormClosing error: " & ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' The user is asked only when the data has no file yet and at least one record exists.
    ''' Declining leaves the records unsaved.
    ''' </summary>
    Friend Sub PromptForSaveDataFile()
        Try
            If Scanner.File.Length = 0 Then
                If Records.Count Then
                    Dim Response As MsgBoxResult
                    ' MessageBox.Show returns a DialogResult, and comparing it with
                    ' MsgBoxResult.Yes works because both enumerations give Yes the same value.
                    Response = MessageBox.Show("Do you want to save the recorded information to an NG-MScan Data file?", DisplayName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If Response = MsgBoxResult.Yes Then
                        Dim bFolderChanged As Boolean
                        ' bFolderChanged is handed to SaveScannerFile and not used afterwards.
                        SaveScannerFile(bFolderChanged)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The gateway is closed only if the PCD reports a connection. Errors are swallowed so that
    ''' form closing can continue.
    ''' </summary>
    Friend Sub ClosePG5()
        Try
            If PCD.Connected Then
                newLogEvent(LogTypes.INFO, "Closing gateway...", "")
                pg5Gate.ClosePG5()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Child windows are closed according to this window's type.
    ''' </summary>
    Private Sub frmScanner_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        AppMain.closeChildren(Scanner.WinType)
    End Sub

    ''' <summary>
    ''' Only a scanner window writes its scan options, taken back from the text boxes. Both window
    ''' types store position and size under the section named after Scanner.Name.
    ''' </summary>
    Private Sub saveScannerSettings()
        Try
            If Scanner.WinType = WindowType.Scanner Then
                Scanner.TelInterval = Val(txbTelInterval.Text)
                Scanner.ReadAdd = Val(txbReadAdd.Text)

                ' ---------------------------------------------
                WriteIniFile(SettingsFile, Scanner.Name, "SND_NKE", Scanner.SNDNKE)
                WriteIniFile(SettingsFile, Scanner.Name, "TelInterval", Scanner.TelInterval)
                WriteIniFile(SettingsFile, Scanner.Name, "GetAll", Scanner.GetAll)
                WriteIniFile(SettingsFile, Scanner.Name, "ShowAll", Scanner.ShowAll)
                WriteIniFile(SettingsFile, Scanner.Name, "ReadAdd", Scanner.ReadAdd)

            ElseIf Scanner.WinType = WindowType.Viewer Then
            End If

            ' Location and size are each stored as "x,y" text, e.g. "120,80".
            WriteIniFile(SettingsFile, Scanner.Name, "WindowLocation", Me.Location.X & "," & Me.Location.Y)
            WriteIniFile(SettingsFile, Scanner.Name, "WindowSize", Me.Size.Width & "," & Me.Size.Height)

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "saveScannerSettings error: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' The title, gateway labels and secondary-address option are set from the window type and
    ''' connection type, then both tab controls are resized to fit the split panels.
    ''' </summary>
    Private Sub setGatewayView()
        Try
            Dim spltW, spltH As Integer

            If Scanner.WinType = WindowType.Viewer Then
                Me.Text = "M-Bus Viewer File : " & System.IO.Path.GetFileName(Scanner.File)
                lblGatewayStatus.Visible = False

                If Scanner.ConnectionType = ConnectionType.PG5 Then
                    ' A PG5 viewer jumps to the third telegram tab and disables the open/close
                    ' button, because a viewer never connects.
                    tbcTelegrams.SelectedIndex = 2
                    btnOpenClose.Enabled = False
                    lblGatewayStatus.Visible = True
                    lblCOMPortInfo.Visible = False
                    rbtSecondary.Enabled = False

                    ' A negative channel number means no channel, so the box keeps its previous
                    ' text.
                    If Gateway.Channel.Number >= 0 Then
                        txbChannelNum.Text = "Channel " & Gateway.Channel.Name
                    End If

                    txbChannelType.Text = Gateway.ChannelType
                    txbPCD.Text = Gateway.Hardware
                    txbFW.Text = Gateway.Firmware

                    Dim LDllV As Integer = Gateway.DriverVers
                    ' The driver version integer is split into groups by the format string. For
                    ' example, 1002003 formats as "1-002-003", the groups lose their leading
                    ' zeros, and the result is "1.2.3".
                    Dim DllV As String = LDllV.ToString("#-###-###")
                    Dim aV() As String = DllV.Split("-")
                    Dim LibVers As String = ""
                    For i As Integer = 0 To aV.Length - 1
                        LibVers &= aV(i).TrimStart("0") & "."
                    Next
                    txbLibVers.Text = LibVers.TrimEnd(".")

                Else
                    tbcTelegrams.SelectedIndex = 0
                End If
            Else

                If Scanner.ConnectionType = ConnectionType.PG5 Then
                    ' A PG5 scanner can open or close the gateway, but secondary addressing is
                    ' disabled. The COM scanner below does the reverse.
                    Me.Text = "M-Bus Scanner via PCD Gateway"
                    btnOpenClose.Enabled = True

                    lblGatewayStatus.Visible = True
                    lblCOMPortInfo.Visible = False

                    rbtSecondary.Enabled = False

                Else
                    Me.Text = "M-Bus Scanner on " & Scanner.Port.Name
                    btnOpenClose.Enabled = False
                    lblGatewayStatus.Visible = False

                    lblCOMPortInfo.Visible = True
                    rbtSecondary.Enabled = True

                End If
            End If

            ' tbcScanner fills Panel1 with a 3-pixel margin on each side, so it is 6 pixels
            ' smaller in each direction.
            spltW = SplitContainerTop.Panel1.Width - 6
            spltH = SplitContainerTop.Panel1.Height - 6

            tbcScanner.Location = New Point(3, 3)
            tbcScanner.Size = New Size(spltW, spltH)

            ' The telegram tabs take the remaining width less 27 pixels. With a 900-pixel base and
            ' a 300-pixel Panel1, the width is 900 - 294 - 27 = 579.
            spltW = SplitContainerBase.Width - spltW
            spltW = spltW - 27
            spltH = SplitContainerTop.Panel2.Height - 6

            tbcTelegrams.Size = New Size(spltW, spltH)
            tbcTelegrams.BringToFront()

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Each tick reruns the status routine, which both blinks the label and decides whether the
    ''' timer keeps running.
    ''' </summary>
    Private Sub GatewayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatewayTimer.Tick
        setGatewayStatus()
    End Sub

    ''' <summary>
    ''' The text boxes are filled only when a channel type is known and non-empty. Otherwise they
    ''' are cleared by the code after the If block.
    ''' </summary>
    Private Sub setGatewayInfos()
        Dim LDllV As Integer
        Dim DllV As String
        Dim LVstr As String

        Try
            If Not IsNothing(Gateway.ChannelType) Then

                If Gateway.Channel.Number >= 0 Then
                    txbChannelNum.Text = Gateway.Channel.Name
                Else
                    txbChannelNum.Text = ""
                End If

                If Gateway.ChannelType.Length > 0 Then
                    txbChannelType.Text = Gateway.ChannelType
                    txbPCD.Text = Gateway.Hardware
                    txbFW.Text = Gateway.Firmware

                    LDllV = Gateway.DriverVers
                    ' This differs from setGatewayView: only the first two groups lose their
                    ' leading zeros. For example, 1002003 becomes "1.2.003".
                    DllV = LDllV.ToString("#-###-###")
                    Dim aV() As String = DllV.Split("-")
                    LVstr = ""
                    For i As Integer = 0 To aV.Length - 1
                        If i < 2 Then
                            LVstr &= aV(i).TrimStart("0") & "."
                        Else
                            LVstr &= aV(i)
                        End If
                    Next
                    txbLibVers.Text = LVstr.TrimEnd(".")

                    Return
                End If
            End If

            txbChannelType.Text = ""
            txbPCD.Text = ""
            txbFW.Text = ""
            txbLibVers.Text = ""

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' blink is Static, so its value survives between timer ticks and alternates on each call while
    ''' the channel is ready.
    ''' </summary>
    Private Sub setGatewayStatus()
        Static blink As Boolean

        Try
            ' ---------------------------------------
            If Scanner.ConnectionType = ConnectionType.PG5 Then

                ' While a channel is being opened or closed, the panel is neutral and the button
                ' already reads "Close".
                If ChannelOpeningOrClosing Then
                    gpbGateway.BackColor = Color.White
                    btnOpenClose.Text = "Close PCD Gateway"

                Else
                    If Gateway.ChannelReady Then
                        ' Once the channel is ready, its number is recorded for scans and the
                        ' timer is started, so this routine keeps running through
                        ' GatewayTimer_Tick.
                        Scanner.GateChanNum = Gateway.Channel.Number
                        gpbGateway.BackColor = lblGatewayStatus.BackColor
                        btnOpenClose.Text = "Close PCD Gateway"
                        GatewayTimer.Start()

                        blink = Not blink
                        ' The label alternates between empty and the text kept in its Tag, which
                        ' makes it flash once per tick.
                        If blink Then
                            lblGatewayStatus.Text = ""
                        Else
                            lblGatewayStatus.Text = lblGatewayStatus.Tag
                        End If

                        If Scanner.PG5.KeepAlive Then
                            ' When keep-alive is configured, it is sent with 45 on every tick.
                            pg5Gate.SetKeepAlive(45)
                        End If

                    Else
                        gpbGateway.BackColor = Color.White
                        btnOpenClose.Text = "Open PCD Gateway"
                        blink = False
                        ' The timer stops here, so nothing reruns this routine until a button or a
                        ' load calls it again.
                        GatewayTimer.Stop()
                    End If
                End If

            Else
                ' Outside PG5 mode, an open gateway connection is closed and released so that it
                ' does not stay open.
                If PCD.Connected Then
                    pg5Gate.ClosePG5()
                    pg5Gate = Nothing
                End If
                gpbGateway.BackColor = Color.White
                btnOpenClose.Text = "Open PCD Gateway"
                blink = False
                GatewayTimer.Stop()
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' DLMS mode hides the M-Bus address range and options and allows only the range choice. M-Bus
    ''' mode limits the start address to 254.
    ''' </summary>
    Private Sub setReadTab()
        Try
            If Scanner.DLMSRequests Then
                grbReadAddress.Text = "DLMS Address to read"
                txbDLMSAddress.Visible = True
                nudReadStart.Visible = False
                lblToAddr.Visible = False
                nudReadEnd.Visible = False
                rbtAddrRange.Checked = True
                rbtAddrTestAddr.Enabled = False
                rbtAddrScanList.Enabled = False

                ckbSendNKE.Visible = False
                ckbGetAll.Visible = False
                txbTelInterval.Visible = False
                lbl_TelInterval.Visible = False
                lblMoreData.Visible = False

            Else
                grbReadAddress.Text = "M-Bus Address to read"
                txbDLMSAddress.Visible = False
                nudReadStart.Visible = True
                nudReadStart.Width = 47
                nudReadStart.Maximum = 254
                lblToAddr.Visible = True
                nudReadEnd.Visible = True
                rbtAddrRange.Checked = True
                rbtAddrTestAddr.Enabled = True
                ' The scan-list option is offered only when the device grid has rows.
                If dgwDevices.Rows.Count Then
                    rbtAddrScanList.Enabled = True
                Else
                    rbtAddrScanList.Enabled = False
                End If

                ckbSendNKE.Visible = True
                ckbGetAll.Visible = True
                txbTelInterval.Visible = True
                lbl_TelInterval.Visible = True
                lblMoreData.Visible = True

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub lblGatewayStatus_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblGatewayStatus.Click
        ' Clicking the status label shows the last telegram tab.
        tbcTelegrams.SelectedIndex = tbcTelegrams.TabCount - 1
    End Sub

    Private Sub btnOpenClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenClose.Click
        ' Clicks are ignored while an open or close is still in progress.
        If ChannelOpeningOrClosing Then Return

        If PCD.Connected Then
            pg5Gate.ClosePG5()
            pg5Gate = Nothing
            lblGatewayStatus.ForeColor = Color.Black
            lblGatewayStatus.Tag = "PCD Gateway is Closed"
            lblGatewayStatus.Text = lblGatewayStatus.Tag
            ' Closing the gateway also sets stopScan, as the stop button does.
            stopScan = True
        Else
            ' setPG5Port returning False means opening failed, and PCD.ErrMsg supplies the reason
            ' shown.
            If Not setPG5Port() Then
                Beep()
                MsgBox("PCD Gateway Aborted !" & vbCrLf & PCD.ErrMsg)
            End If
        End If

        ' The panel is refreshed after either path, so the button text and info boxes follow the
        ' new connection state.
        setGatewayInfos()
        setGatewayStatus()

    End Sub

    Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
        ' DLMS requests cannot be used for network scans, only for reading a single device.
        If Scanner.DLMSRequests Then
            MsgBox("Scanning the network using DLMS requests is not supported by NG-MScan." & vbCrLf & "Please use the tab 'Read Device' for reading a DLMS device.", MsgBoxStyle.Critical)
            Return

        End If

        ' The scan routine is chosen by connection type: COM uses the serial scan, and anything
        ' else goes through the gateway.
        If Scanner.ConnectionType = ConnectionType.COM Then
            makeMBusScan()
        Else
            makeMBusScanGateway()
        End If

    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        ' Stopping only sets the shared flag; the scan itself is not interrupted here.
        stopScan = True
    End Sub

End Class
