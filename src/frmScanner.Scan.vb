' Scans an M-Bus line for devices and fills the devices grid from what answers, either directly
' over a serial port or through a PCD gateway channel. makeMBusScan opens the port with setCOMPort
' and then runs a primary address sweep or a secondary search. makeMBusScanGateway opens the
' gateway with setPG5Port and runs a primary sweep only. Both reset the grid first and add rows
' through loadNewDeviceGrid for each answer, or through loadDevicesGrid for a whole slave list.
' The stopScan and closeScan flags are set by other handlers while the loops pump messages, and
' scanRunning stays True until each Finally block clears it.
Imports VIBlend.WinForms.DataGridView
Imports VIBlend.WinForms.Controls
Imports NG_MScan.modDeclaration


Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form


#Region "RAC"

    ''' <summary>
    ''' Direct scan over the serial port. Every exit path, including a failed port open or an
    ''' exception, ends in the Finally block, which closes the port and restores the buttons, cursor
    ''' and progress bar.
    ''' </summary>
    Private Sub makeMBusScan()
        Dim idMask As String
        Dim serialBuffer As String
        Dim MBusAddress As Integer

        Try
            ' Set before anything else so the rest of the form can see that a scan is in progress;
            ' Finally clears it again on every path.
            AppMain.scanRunning = True

            stopScan = False
            closeScan = False
            btnScan.Enabled = False


            ' The debug file name is cleared first, so an empty or missing Scanner.DebugFile
            ' leaves the driver with no debug file rather than with a name from an earlier run.
            mBusCTRL.APPDebugFileName = ""
            If Not IsNothing(Scanner.DebugFile) Then
                If Scanner.DebugFile.Length <> 0 Then
                    mBusCTRL.APPDebugFileName = Scanner.DebugFile
                End If
            End If

            ' setCOMPort swallows its own exceptions, so success is judged only by APPIsComOpen on
            ' the next line, where 0 means the port is open and any value above 0 is an error
            ' code.
            setCOMPort()


            If mBusCTRL.APPIsComOpen = 0 Then
                Me.Cursor = Cursors.WaitCursor

                ' This also resets the grid
                ' =========================
                resetDevicesGrid()

                ' This clamp makes the range run at least once, with one address, instead of
                ' skipping the loop; the progress bar below needs it too.
                If nudScanStart.Value > nudScanEnd.Value Then nudScanEnd.Value = nudScanStart.Value
                ' The maximum is one past the end address because the loop sets the value to
                ' address + 1; for a range of 1 to 5 the bar runs from 1 to 6 and reads 6, that is
                ' full, after address 5.
                pgbScan.Minimum = CInt(nudScanStart.Value)
                pgbScan.Maximum = CInt(nudScanEnd.Value + 1)
                pgbScan.Value = CInt(nudScanStart.Value)
                txbAddress.Text = ""
                btnStop.Enabled = True


                If rbtPrimary.Checked = True Then

                    txbAddress.Visible = True
                    pgbScan.Style = ProgressBarStyle.Blocks

                    ' Set to 0 before the sweep, which then sends each REQUD2 explicitly with
                    ' APPREQUD2.
                    mBusCTRL.OPTAutoREQUD2 = 0

                    ' Each address in the range gets exactly one request cycle: send, wait for a
                    ' receive result, check the stop flags, then record a device if one answered.
                    For MBusAddress = CInt(nudScanStart.Value) To CInt(nudScanEnd.Value)

                        ' update progress bar
                        pgbScan.Value = MBusAddress + 1

                        ' We are saving the sent address in the current Label
                        txbAddress.Text = CStr(MBusAddress)

                        ' The labels which say "Wait" are hidden during sending the primary requests
                        ' ==========================================================================
                        lblWaitScanList.Visible = False
                        lblWaitTelegramList.Visible = False


                        ' Sending REQUD2 to one primary address
                        mBusCTRL.APPREQUD2(MBusAddress)

                        ' The outgoing frame is taken from ML1SendBufferStr right after APPREQUD2,
                        ' so it shows the request that was just built for this address.
                        addTelegram(Now(), MessageType.Outgoing, mBusCTRL.ML1SendBufferStr)
                        ' ====================================================================

                        ' Wait until the telegram is received
                        ' ===================================
                        While mBusCTRL.APPReceiveTest = 255
                            ' DoEvents keeps the form responsive during the wait, so the Stop and
                            ' close handlers can set stopScan or closeScan; the Sleep keeps the
                            ' loop from spinning at full CPU while APPReceiveTest stays at 255.
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(20)
                        End While

                        ' The last command was stopped by the user...
                        ' ===========================================================================

                        If stopScan = True Then
                            ' The flag is cleared at once so that the next scan does not stop at
                            ' its first address.
                            stopScan = False
                            Exit For
                        End If
                        ' On a close request the form is closed from inside the loop; Exit For
                        ' still passes through Finally, which closes the port and clears
                        ' scanRunning.
                        If closeScan = True Then
                            AppMain.scanRunning = False
                            Me.Close()
                            Exit For
                        End If


                        ' If a device is found, add a telegram for this device to the telegram window
                        ' ===========================================================================
                        If mBusCTRL.APPReceiveTest = 3 Then
                            ' Only receive result 3 counts as a found device; ML2Data holds the
                            ' received data for the telegram list, and loadNewDeviceGrid reads the
                            ' device fields that mBusCTRL now holds.
                            addTelegram(Now(), MessageType.Incoming, mBusCTRL.ML2Data)
                            loadNewDeviceGrid(MBusAddress)
                            Me.Refresh()
                        End If

                    Next MBusAddress

                    ' The count is updated once after the whole sweep rather than once per device.
                    countSelectedDevices()


                ElseIf rbtSecondary.Checked = True Then
                    txbAddress.Visible = False

                    ' A secondary search has no address range to track, so the bar switches to
                    ' marquee mode for as long as SCRStatus stays above 0.
                    pgbScan.Style = ProgressBarStyle.Marquee
                    pgbScan.MarqueeAnimationSpeed = 10

                    mBusCTRL.SCRSlaveSearchSecondary(0)

                    ' The search runs inside the driver and this loop only waits for SCRStatus to
                    ' fall to 0; SCRBreak is called before leaving early so the driver stops
                    ' searching before the port is closed in Finally.
                    While mBusCTRL.SCRStatus > 0
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(20)
                        If stopScan = True Then
                            mBusCTRL.SCRBreak()
                            stopScan = False
                            Exit While
                        End If
                        If closeScan = True Then
                            mBusCTRL.SCRBreak()
                            AppMain.scanRunning = False
                            Me.Close()
                            Exit While
                        End If
                    End While

                    ' MBusAddress is never assigned in this branch, so it is still 0 when it is
                    ' passed here.
                    setErrorLabel(MBusAddress, mBusCTRL.APPReceiveError, tssScannerStatus.Text)
                    ' After the search ends, or after a break, the driver's slave list is loaded
                    ' as fixed-width records; see loadDevicesGrid for the record layout.
                    loadDevicesGrid(mBusCTRL.SCRRetrieveSlaveListDec)

                ElseIf rbtSecondarySpecial.Checked = True Then
                    txbAddress.Visible = False

                    pgbScan.Style = ProgressBarStyle.Marquee
                    pgbScan.MarqueeAnimationSpeed = 10


                    idMask = "FFFFFFFF" 'ID 
                    serialBuffer = "FFFFFFFF" ' manufacturer and medium Bytes

                    ' Same wait-and-break pattern as the plain secondary search, but the search is
                    ' started with explicit ID, manufacturer/medium and further mask strings.
                    mBusCTRL.SCRSlaveSearchSecondarySpecial(0, idMask, serialBuffer, "FFFF", "FF", "03")

                    While mBusCTRL.SCRStatus > 0
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(20)
                        If stopScan = True Then
                            mBusCTRL.SCRBreak()
                            stopScan = False
                            Exit While
                        End If
                        If closeScan = True Then
                            mBusCTRL.SCRBreak()
                            AppMain.scanRunning = False
                            Me.Close()
                            Exit While
                        End If
                    End While
                    setErrorLabel(MBusAddress, mBusCTRL.APPReceiveError, tssScannerStatus.Text)

                    loadDevicesGrid(mBusCTRL.SCRRetrieveSlaveListDec)

                End If

            Else
                ' The port never opened, so only the error text is shown in the status strip;
                ' Finally still calls APPCloseCom.
                getCOMErrorText(mBusCTRL.APPIsComOpen, tssScannerStatus.Text)
            End If

        Catch ex As Exception
            ' Any exception is shown to the user and the cleanup in Finally then runs as usual.
            MsgBox("Error : " & ex.Message)
        Finally
            Call mBusCTRL.APPCloseCom()
            pgbScan.Style = ProgressBarStyle.Blocks
            pgbScan.Minimum = 0
            pgbScan.Value = 0
            pgbScan.Enabled = False
            btnScan.Enabled = True
            btnStop.Enabled = False
            stopScan = False
            txbAddress.Text = ""
            lblWaitScanList.Visible = False
            lblWaitTelegramList.Visible = False
            Me.Cursor = Cursors.Default

            AppMain.scanRunning = False

        End Try
    End Sub

    ' This scan will set up a channel (in the background), open via gateway, do the scan and close the channel.
    '
    ' The performance is not good, as the gateway itself is MUCH slower than the "direct" RAC6 method.
    ' So direct scants are preferable.
    '
    ' The Gateway scan is very useful if you want to re-scan one missing device or if multiple PCs
    ' are used to scan multiple ports (e.g. the Gateway cannot be used).
    '
    ' This Scan is important and will be used for troubleshooting (within certain limitations),
    '
    Private Sub makeMBusScanGateway()
        ' Gateway scan supports primary addressing only; every request goes through pg5Gate
        ' instead of the direct serial driver.
        Dim AddrCnt As Integer

        ' The Exit Sub statements below run inside the Try block, so Finally still restores the UI
        ' and clears scanRunning when the gateway is busy or cannot be opened.
        Try
            ' Set the flag, so that clicking on the GUI is no more possible
            AppMain.scanRunning = True

            stopScan = False
            closeScan = False
            btnScan.Enabled = False

            ' Set up the channel
            If setPG5Port() Then
                If pg5Gate.Busy = True Then
                    Beep()
                    MsgBox("PCD Gateway is Busy", MsgBoxStyle.Information)
                    Exit Sub
                End If
            Else
                Beep()
                ' PCD.ErrMsg holds the exception text when setPG5Port failed with an exception.
                MsgBox("PCD Gateway Aborted !" & vbCrLf & "Reason: " & PCD.ErrMsg, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            ' This also resets the grid
            ' =========================
            resetDevicesGrid()

            ' Same range clamp and progress bar setup as the direct scan: the maximum is end + 1
            ' because the loop stores address + 1.
            If nudScanStart.Value > nudScanEnd.Value Then nudScanEnd.Value = nudScanStart.Value
            pgbScan.Minimum = CInt(nudScanStart.Value)
            pgbScan.Maximum = CInt(nudScanEnd.Value + 1)
            pgbScan.Value = CInt(nudScanStart.Value)
            txbAddress.Text = ""
            btnStop.Enabled = True

            ' A reset will automatically check the Primary button...
            ' ======================================================
            If rbtPrimary.Checked = False Then rbtPrimary.Checked = True

            ' Always true here, since the primary option was forced just above.
            If rbtPrimary.Checked = True Then
                ' A second reset directly after the first; it clears the grid again and shows the
                ' wait labels once more.
                resetDevicesGrid()
                txbAddress.Visible = True
                pgbScan.Style = ProgressBarStyle.Blocks

                mBusCTRL.OPTAutoREQUD2 = 0

                ' The start and end are logged after the clamp, so the log shows the range that is
                ' actually scanned.
                newLogEvent(LogTypes.INFO, "Starting M-Bus scan over gateway from " & CStr(nudScanStart.Value) & " to " & CStr(nudScanEnd.Value), "")

                ' Each address gets one gateway REQUD2; an answer counts as found only when
                ' sendREQUD2 returns True, and its raw hex reply is then handed to the direct
                ' driver for decoding.
                For AddrCnt = CInt(nudScanStart.Value) To CInt(nudScanEnd.Value)

                    ' update progress bar
                    pgbScan.Value = AddrCnt + 1

                    ' We are saving the sent address in the current Label
                    txbAddress.Text = CStr(AddrCnt)


                    ' Sending REQUD2 to one primary address
                    ' * Dispcharge Summary
                    ' * enable the sending of NKE before every telegram, set true
                    ' * reset telegrams after every request,      set false
                    ' =========================================================================================


                    If pg5Gate.sendREQUD2(AddrCnt, True, False) = True Then
                        ' Interpret Answers
                        mBusCTRL.APPInterpretTelegramHex(pg5Gate.RxBufferStr)

                        'And add a new device to the grid
                        loadNewDeviceGrid(AddrCnt)

                        ' Repaints the form after each found device so that the row shows up while
                        ' the sweep is still running.
                        Me.Refresh()

                    End If

                    ' The last command was stopped by the user...
                    ' ===========================================================================

                    If stopScan = True Then
                        ' Stop and close are checked after the request has returned, so the
                        ' address in progress always finishes before the sweep ends.
                        stopScan = False
                        Exit For
                    End If

                    ' Closing the form from inside the loop still runs Finally after Exit For.
                    If closeScan = True Then
                        AppMain.scanRunning = False
                        Me.Close()
                        Exit For
                    End If
                Next

                ' After we were using the GW REQ_UD2, F27 is not working anymore,
                ' so re-initialise this module
                If IsNothing(pg5Gate) Then
                    ' pg5Gate can be Nothing here, so the re-init is skipped and a warning is
                    ' logged instead.
                    newLogEvent(LogTypes.WARN, "Could not re-initialize F27x module after the scan (maybe the Gateway was closed during the scan)", "")
                Else
                    ' The re-init runs on both normal completion and a user stop, because both
                    ' leave the loop and reach this point.
                    pg5Gate.sendF27ReInit()
                End If

                ' countSelectedDevices returns the count, which is logged as the number of devices
                ' found.
                Dim foundDevices As Integer = countSelectedDevices()
                newLogEvent(LogTypes.INFO, "Finishing scan, found " & CStr(foundDevices) & " devices", "")

            End If       ' Primary scan finished

        Catch ex As Exception
            ' Unlike the direct scan, errors are written to the log rather than shown in a message
            ' box.
            newLogEvent(LogTypes.EROR, "makeMBusScanGateway error: " & ex.Message, "")
        Finally
            ' Same cleanup as the direct scan, including APPCloseCom on the serial driver, even
            ' though this path talks through the gateway.
            Call mBusCTRL.APPCloseCom()
            pgbScan.Style = ProgressBarStyle.Blocks
            pgbScan.Minimum = 0
            pgbScan.Value = 0
            pgbScan.Enabled = False
            btnScan.Enabled = True
            btnStop.Enabled = False
            stopScan = False
            txbAddress.Text = ""
            lblWaitScanList.Visible = False
            lblWaitTelegramList.Visible = False
            Me.Cursor = Cursors.Default

            AppMain.scanRunning = False
        End Try

    End Sub


    ''' <summary>
    ''' Configures the direct driver from the Scanner.Port settings and opens the port; the caller
    ''' checks APPIsComOpen afterwards because exceptions are swallowed here.
    ''' </summary>
    Private Sub setCOMPort()
        Try

            ' Close the DLMS channel if it was opened via DLMS channel config tab and not via MBus scan !!
            If Not IsNothing(DLMSChannel) Then
                ' The DLMS channel is closed and released before the driver is initialised on the
                ' port.
                DLMSChannel.ClosePort()
                DLMSChannel = Nothing
            End If


            ' Port number and baud rate come from the saved settings; the frame format lines below
            ' are fixed values, not settings.
            mBusCTRL.APPInitCom(Scanner.Port.COM, Scanner.Port.Baudrate)
            mBusCTRL.COMDatabits = 8
            mBusCTRL.COMParity = 1
            mBusCTRL.COMStopbits = 1
            mBusCTRL.LNGLanguage = 0

            mBusCTRL.COMTimeoutParam = 0


            ' This value is to get a MBUS_SINGLECHAR response also, if the Retry number
            ' in SCANOptions is set to 1
            mBusCTRL.SCRSlaveSearchTimeoutRetries = Scanner.Port.Repetition + 1

            ' Retries for the response
            ' Values between 1 and 3
            mBusCTRL.COMRetries = Scanner.Port.Repetition + 1
            ' RTS and DTR options are passed straight through from the port settings.
            mBusCTRL.COMRTSOption = Scanner.Port.RTS
            mBusCTRL.COMDTROption = Scanner.Port.DTR

            ' Any stored timeout profile outside 0..4 is reset to profile 0 and written back to
            ' the settings.
            If scanner.Port.Timeout < 0 Or scanner.Port.Timeout > 4 Then scanner.Port.Timeout = 0
            ' Each higher profile sets a longer overall timeout, offset, per-byte timeout and dead
            ' time; profile 0, the fallback for out-of-range values, is the shortest.
            Select Case scanner.Port.Timeout
                Case 0 ' initial value
                    mBusCTRL.COMTimeout = 330
                    mBusCTRL.COMTimeoutOffset = 50
                    mBusCTRL.COMTimeoutByte = 4
                    mBusCTRL.COMDeadtime = 11
                Case 1
                    mBusCTRL.COMTimeout = 600
                    mBusCTRL.COMTimeoutOffset = 200
                    mBusCTRL.COMTimeoutByte = 8
                    mBusCTRL.COMDeadtime = 11
                Case 2
                    mBusCTRL.COMTimeout = 1200
                    mBusCTRL.COMTimeoutOffset = 1000
                    mBusCTRL.COMTimeoutByte = 50
                    mBusCTRL.COMDeadtime = 15
                Case 3
                    mBusCTRL.COMTimeout = 5000
                    mBusCTRL.COMTimeoutOffset = 5000
                    mBusCTRL.COMTimeoutByte = 300
                    mBusCTRL.COMDeadtime = 20
                Case 4
                    mBusCTRL.COMTimeout = 10000
                    mBusCTRL.COMTimeoutOffset = 10000
                    mBusCTRL.COMTimeoutByte = 1000
                    mBusCTRL.COMDeadtime = 50
            End Select


            ' The open result is reported through APPIsComOpen, not by a return value.
            mBusCTRL.COMOpen()

            Application.DoEvents()

            ' A value above 0 is turned into error text in the status strip; otherwise the status
            ' shows the port number that was opened.
            If mBusCTRL.APPIsComOpen > 0 Then
                getCOMErrorText(mBusCTRL.APPIsComOpen, tssScannerStatus.Text)
            Else
                tssScannerStatus.Text = "COM" & CStr(mBusCTRL.COMPort) & " is open"

            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Derives the gateway timeouts from the PG5 settings: the driver timeout is at least 1500 ms,
    ''' and the gateway timeout adds 2000 ms, or 3000 ms once the driver timeout is over 2500. For
    ''' example, 1000 gives 1500/3500, 2000 gives 2000/4000, 3000 gives 3000/6000, and 0 or less
    ''' gives 1500/3000. It must run after pg5Gate exists, because exceptions here are swallowed
    ''' silently.
    ''' </summary>
    Private Sub setTimeoutAndRepet()
        Try
            pg5Gate.Repetitions = Scanner.PG5.Repetition

            If Scanner.PG5.Timeout > 0 Then
                If Scanner.PG5.Timeout < 1500 Then pg5Gate.DriverTimeout = 1500 Else pg5Gate.DriverTimeout = Scanner.PG5.Timeout

                If pg5Gate.DriverTimeout > 2500 Then
                    pg5Gate.GatewayTimeoutMS = pg5Gate.DriverTimeout + 3000
                Else
                    pg5Gate.GatewayTimeoutMS = pg5Gate.DriverTimeout + 2000
                End If
            Else
                pg5Gate.DriverTimeout = 1500
                pg5Gate.GatewayTimeoutMS = 3000
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the gateway channel and returns True on success; on failure it returns False, and when
    ''' the failure was an exception it also stores the message in PCD.ErrMsg for the caller. The
    ''' Finally block resets the cursor and ChannelOpeningOrClosing on every path.
    ''' </summary>
    Private Function setPG5Port() As Boolean
        Dim gatewayCreated As Boolean = False

        Try
            ' Raised while the channel is being opened and cleared in both result branches and
            ' again in Finally.
            ChannelOpeningOrClosing = True

            Me.Cursor = Cursors.WaitCursor
            lblGatewayStatus.ForeColor = Color.Red
            ' The label text is always copied from its Tag, so the Tag and the displayed text stay
            ' the same.
            lblGatewayStatus.Tag = "Open PCD Gateway"
            lblGatewayStatus.Text = CStr(lblGatewayStatus.Tag)

            ' create new PG5Gateway object only at the first call
            '       -----------------------------------------------
            If IsNothing(pg5Gate) Then
                ' gatewayCreated remembers that this call built the object, so the INI writes
                ' below happen only on the first successful open.
                pg5Gate = New PG5Gateway()
                gatewayCreated = True
            End If
            ' Timeouts are applied on every call, so changed PG5 settings take effect the next
            ' time the gateway is opened.
            setTimeoutAndRepet()

            ' Set pointer to TextBox object for displaying the PG5 status and
            ' pointer to datagridview for displaying telegrams
            pg5Gate.DisplayWindow = ScannerStatusStrip
            ' The gateway writes its status to the status strip and its telegrams to the telegram
            ' grid.
            pg5Gate.DisplayTelegrams = Me.dgvTelegrams

            If pg5Gate.OpenPG5() Then
                ' The channel number from Gateway.Channel is stored in the scanner settings after
                ' a successful open.
                Me.scanner.GateChanNum = CInt(Gateway.Channel.Number)

                ChannelOpeningOrClosing = False

                ' refresh global c_ph_variables
                setGatewayInfos()
                setGatewayStatus()
                lblGatewayStatus.ForeColor = Color.Red
                lblGatewayStatus.Tag = "PCD Gateway is Active"
                lblGatewayStatus.Text = CStr(lblGatewayStatus.Tag)
                If gatewayCreated Then

                    ' Gateway channel and version details go into the gateway's own section of the
                    ' settings file, named by scanner.GatewayName.
                    WriteIniFile(SettingsFile, scanner.GatewayName, "ChannelNum", CStr(Gateway.Channel.Number))
                    WriteIniFile(SettingsFile, scanner.GatewayName, "ChannelType", Gateway.ChannelType)
                    WriteIniFile(SettingsFile, scanner.GatewayName, "BufferVers", CStr(Gateway.BufferVers))
                    WriteIniFile(SettingsFile, scanner.GatewayName, "DriverVers", CStr(Gateway.DriverVers))
                    WriteIniFile(SettingsFile, scanner.GatewayName, "Baudrate", CStr(Gateway.Baudrate))
                    WriteIniFile(SettingsFile, scanner.GatewayName, "Firmware", Gateway.Firmware)
                    WriteIniFile(SettingsFile, scanner.GatewayName, "Hardware", Gateway.Hardware)

                End If
                Return True

            Else
                ChannelOpeningOrClosing = False


                setGatewayInfos()
                setGatewayStatus()

                lblGatewayStatus.ForeColor = Color.Black
                lblGatewayStatus.Tag = "PCD Gateway is Closed"
                lblGatewayStatus.Text = CStr(lblGatewayStatus.Tag)

                setGatewayStatus()
                Return False
            End If

        Catch ex As Exception
            ' This message reaches the user through the Aborted box in makeMBusScanGateway.
            PCD.ErrMsg = "setPG5Port Error : " & ex.Message
            Return False
        Finally
            Me.Cursor = Cursors.Default
            ChannelOpeningOrClosing = False
        End Try

    End Function

    ''' <summary>
    ''' Clears the device list and puts the read controls back to the address-range mode.
    ''' </summary>
    Private Sub resetDevicesGrid()
        ' The user has clicked the "reset" button...

        Try
            ' resetGRid stays True only while the rows are cleared; Finally sets it back to False
            ' even if clearing fails.
            resetGRid = True
            dgwDevices.Rows.Clear()

            nudReadStart.Enabled = True
            nudReadEnd.Enabled = True
            rbtAddrRange.Checked = True
            rbtAddrScanList.Enabled = False
            ' The wait labels are shown while a scan runs and are hidden again by the primary
            ' loop, by loadDevicesGrid and by the scan cleanup.
            lblWaitScanList.Visible = True
            lblWaitTelegramList.Visible = True

        Catch ex As Exception
        Finally
            resetGRid = False
        End Try

    End Sub

    ''' <summary>
    ''' Builds a grid row from the telegram that mBusCTRL decoded last, so it is only correct when
    ''' called right after a successful receive or APPInterpretTelegramHex. add is the primary
    ''' address that was scanned.
    ''' </summary>
    Private Sub loadNewDeviceGrid(ByVal add As Integer)
        Try
            Dim Dev As New MBus_Device

            Dev.Primary = CStr(add)
            Dev.ID = CStr(mBusCTRL.APPDeviceIDDec)
            Dev.ManufactCode = mBusCTRL.APPManufacturerID
            Dev.Manufacturer = mBusCTRL.APPManufacturerIDAsc
            Dev.Generation = CStr(mBusCTRL.APPGenerationNo)
            Dev.MediumCode = mBusCTRL.APPMedium
            Dev.Medium = mBusCTRL.APPMediumAsc
            Dev.fabrication = ""

            ' Each row starts with True in its first column and has an empty fabrication column.
            dgwDevices.Rows.Add(True, Dev.Primary, Dev.ID, Dev.Manufacturer, Dev.Generation, Dev.Medium, Dev.fabrication)
            dgwDevices.Refresh()

        Catch ex As Exception
            ' A failure while building the row is shown to the user and the scan goes on with the
            ' next address.
            MsgBox(ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Splits the driver's slave list into fixed 51-character records and adds one grid row per
    ''' record. The loop runs while more than 50 characters remain, so a 102-character list gives
    ''' two rows and any shorter tail is ignored. An exception stops the parsing silently, and rows
    ''' already added stay in the grid.
    ''' </summary>
    Private Sub loadDevicesGrid(ByVal sMBusList As String)
        Dim Dev As MBus_Device

        Try

            lblWaitScanList.Visible = False
            lblWaitTelegramList.Visible = False

            ' Format of String
            ' 002315900310704030503700score
            ' 1234567890123456789012345678901234567890123456789012345678901234567890


            While sMBusList.Length > 50
                ' Device List Format
                ' 0 Primary = Slaveinfo.ToString(0, 3).ToInt16()
                ' 1 Secundary ID = Slaveinfo.ToString(3, 8)
                ' 2 Manufacturer Code = Byte ( 1 ... 16)
                ' 3 Manufacturer = Slaveinfo.ToString(11, 3)
                ' 4 Generation = Slaveinfo.ToString(14, 3)
                ' 5 Medium Code  = Slaveinfo.ToString(17, 2)
                ' 6 Medium = Slaveinfo.Medium

                Dev.Slave = sMBusList.Substring(0, 51)
                ' Convert.ToInt16 drops leading zeros from the three-digit field, so "005" becomes
                ' "5", the same form loadNewDeviceGrid uses.
                Dev.Primary = CStr(Convert.ToInt16(Dev.Slave.Substring(0, 3)))
                Dev.ID = Dev.Slave.Substring(3, 8)
                Dev.ManufactCode = 0
                Dev.Manufacturer = Dev.Slave.Substring(11, 3)
                Dev.Generation = Dev.Slave.Substring(14, 3)
                ' Val returns 0 when the two medium characters are not numeric, instead of
                ' throwing.
                Dev.MediumCode = CInt(Val(Dev.Slave.Substring(17, 2)))
                ' The medium text is looked up from the numeric code rather than read from the
                ' record.
                Dev.Medium = mBusCTRL.ML7ExtractMedium(1, Dev.MediumCode)
                ' Takes the rest of the record from offset 43, so the last 8 characters of each
                ' 51-character record.
                Dev.fabrication = Dev.Slave.Substring(43)


                dgwDevices.Rows.Add(True, Dev.Primary, Dev.ID, Dev.Manufacturer, Dev.Generation, Dev.Medium, Dev.fabrication)

                ' Drops the record just parsed; the loop condition then checks whether a full
                ' record remains.
                sMBusList = sMBusList.Substring(51)
            End While

            countSelectedDevices()

        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "Other Protocolls"

    ''' <summary>
    ''' Stores the checkbox as 1 or 0 in the scanner settings.
    ''' </summary>
    Private Sub ckbSendNKE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbSendNKE.CheckedChanged
        If ckbSendNKE.Checked = True Then
            scanner.SNDNKE = 1
        Else
            scanner.SNDNKE = 0
        End If
    End Sub

    ''' <summary>
    ''' Same 1/0 mapping as the NKE option, stored as scanner.GetAll.
    ''' </summary>
    Private Sub ckbGetAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbGetAll.CheckedChanged
        If ckbGetAll.Checked = True Then
            scanner.GetAll = 1
        Else
            scanner.GetAll = 0
        End If

    End Sub

    ''' <summary>
    ''' A DLMSRequests value of 0 selects the M-Bus read; any other value selects the DLMS read.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        If Scanner.DLMSRequests = 0 Then
            makeMBusRead()
        Else
            makeDLMSRead()
        End If

    End Sub

    ''' <summary>
    ''' The M-Bus read is stopped by setting the stopRead flag, while a DLMS read is ended by
    ''' closing the DLMS channel.
    ''' </summary>
    Private Sub btnStopRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopRead.Click
        If Scanner.DLMSRequests = 0 Then
            stopRead = True
        Else
            CloseDLMS()
        End If
    End Sub

#End Region

End Class
