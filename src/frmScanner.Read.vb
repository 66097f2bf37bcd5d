' Reads data from M-Bus devices, and sends a DLMS sign-on request, from the scanner form, and logs
' every telegram sent or received in the Records grid. makeMBusRead picks single, range or
' checked-list mode, checks the addresses, and opens the COM port or PG5 gateway. It then calls
' readMBUsDevice once per address. readMBUsDevice sends an optional reset and then repeats data
' requests while the device signals more data, adding one MBusRecord per data record. devInd,
' Records and stopRead are shared form state: stopRead is polled between addresses and during
' waits, and Application.DoEvents lets the stop click run. The port must be set up before
' readMBUsDevice is called, and makeMBusRead's Finally closes it.
Option Explicit On

Imports NG_MScan.modDeclaration

Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each mode branch checks its input, sets up the port, clears the grid and reads. Every Exit
    ''' Sub inside the Try still passes through Finally, so the buttons, progress bar and COM port
    ''' are restored even after a validation message.
    ''' </summary>
    Private Sub makeMBusRead()
        Dim selCount As Integer
        Dim address As Integer
        Dim readCount As Integer
        Dim startAddress As Integer
        Dim endAddress As Integer
        Dim readMode As Integer
        Try
            ' The grid is emptied before the port is touched so that stale telegrams disappear at
            ' once; it is cleared again after port setup.
            devInd = 0
            Records.Clear()
            vdgvTelegrams.DataBind()
            vdgvTelegrams.Refresh()
            Application.DoEvents()
            ' The debug file name is blanked first so that one from an earlier read is not reused
            ' when Scanner.DebugFile is Nothing or empty.
            mBusCTRL.APPDebugFileName = ""
            If Not IsNothing(Scanner.DebugFile) Then
                If Scanner.DebugFile.Length <> 0 Then
                    mBusCTRL.APPDebugFileName = Scanner.DebugFile
                End If
            End If
            ' Mode 2 is the checked device list. Otherwise the test address or start >= end gives
            ' a single read (mode 0) with the end box pulled to the start value, and start < end
            ' gives a range (mode 1).
            If rbtAddrScanList.Checked Then
                readMode = 2
            ElseIf rbtAddrTestAddr.Checked OrElse Not (nudReadStart.Value < nudReadEnd.Value) Then
                readMode = 0
                ' Example: start 10 and end 5 select mode 0, and the end box is set to 10, so only
                ' address 10 is read.
                nudReadEnd.Value = nudReadStart.Value
            Else
                readMode = 1
            End If

            If readMode = 0 Then
                If rbtAddrTestAddr.Checked Then
                    ' The test address ignores the start box entirely.
                    address = 254
                Else
                    address = Convert.ToInt32(nudReadStart.Value)
                End If
                If address < 0 Then
                    Beep()
                    MsgBox("No M-Bus Address !", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' Address 254 is accepted here. Any other value up to 255 is also accepted in
                ' single mode, while range mode caps both ends at 250.
                If address = 254 Then
                ElseIf address > 255 Then
                    Beep()
                    MsgBox("Invalid M-Bus Address ! (max 255, 254 is Test Address)", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' A single read has no count to show, so the bar spins. Stop stays disabled here,
                ' although readMBUsDevice turns it on when Get All is checked.
                pgbRead.Style = ProgressBarStyle.Marquee
                btnRead.Enabled = False
                btnStopRead.Enabled = False
                txbReadAdd.Text = CStr(address)
                Me.Refresh()
                ' The COM setup result is not checked. On PG5 a failed or busy gateway ends the
                ' read, and any other connection type is refused.
                If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                    setCOMPort()
                ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                    If setPG5Port() Then
                        If pg5Gate.Busy Then
                            Beep()
                            MsgBox("PCD Gateway is Busy", MsgBoxStyle.Information)
                            Exit Sub
                        End If
                    Else
                        Beep()
                        MsgBox("PCD Gateway Aborted !" & vbCrLf & modDeclaration.PCD.ErrMsg, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                Else
                    Beep()
                    MsgBox("Unknow Channel Type : " & Scanner.ConnectionType.ToString(), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                ' Clearing again after port setup discards anything added while the port was being
                ' opened.
                devInd = 0
                Records.Clear()
                vdgvTelegrams.Refresh()
                Application.DoEvents()
                ' ScanAdd records what was read: "10" for a single address, "5,8" for a range and
                ' "" for the device list.
                Scanner.ScanAdd = CStr(address)
                ' The result is ignored because readMBUsDevice reports its own errors through
                ' labels, the status bar and error telegrams.
                If readMBUsDevice(address) Then
                End If
            ElseIf readMode = 1 Then
                startAddress = Convert.ToInt32(nudReadStart.Value)
                endAddress = Convert.ToInt32(nudReadEnd.Value)
                If startAddress > endAddress Then
                    Beep()
                    MsgBox("End Address is bigger that Start Address !", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If startAddress < 0 Then
                    Beep()
                    MsgBox("Start address is no M-Bus Address !", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                ' Range mode tops out at 250 for both ends, so the test address 254 cannot be part
                ' of a range.
                If startAddress > 250 Then
                    Beep()
                    MsgBox("Invalid start address (max 250, or 254 as Test Address)!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                If endAddress < 0 Then
                    Beep()
                    MsgBox("End address is no M-Bus Address !", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                If endAddress > 250 Then
                    Beep()
                    MsgBox("Invalid end address (max 250)!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                pgbRead.Value = 0
                ' Example: 5 to 8 gives Maximum 4, and readCount reaches 4 at the last address, so
                ' the bar ends full.
                pgbRead.Maximum = endAddress - startAddress + 1
                pgbRead.Enabled = True
                txbReadAdd.Text = ""
                btnRead.Enabled = False
                btnStopRead.Enabled = True
                ' stopRead is cleared before the loop so that a stop left from an earlier run does
                ' not end the read at the first address.
                stopRead = False
                readCount = 0
                If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                    setCOMPort()
                ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                    If setPG5Port() Then
                        If pg5Gate.Busy Then
                            Beep()
                            MsgBox("PCD Gateway is Busy", MsgBoxStyle.Information)
                            Exit Sub
                        End If
                    Else
                        Beep()
                        MsgBox("PCD Gateway Aborted !" & vbCrLf & modDeclaration.PCD.ErrMsg, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                Else
                    Beep()
                    MsgBox("Unknow Channel Type : " & Scanner.ConnectionType.ToString(), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                devInd = 0
                Records.Clear()
                vdgvTelegrams.Refresh()
                Application.DoEvents()
                Scanner.ScanAdd = CStr(startAddress) & "," & CStr(endAddress)
                For address = startAddress To endAddress
                    ' This is checked between addresses; a stop that readMBUsDevice caught during
                    ' a read is still set here.
                    If stopRead Then
                        stopRead = False
                        lblMoreData.Text = "Data read stopped !"
                        addTelegram(Now, MessageType.Error, "Read stopped by the user !")
                        Exit For
                    End If
                    readCount += 1
                    ' Progress and the address box are updated before the read, so they show the
                    ' address currently being queried.
                    pgbRead.Value = readCount
                    txbReadAdd.Text = CStr(address)
                    Me.Refresh()
                    If readMBUsDevice(address) Then
                    End If
                Next
            Else
                ' An empty selection only beeps; no message is shown, and Finally resets the
                ' controls.
                selCount = countSelectedDevices()
                If selCount = 0 Then
                    Beep()
                    Exit Sub
                End If
                pgbRead.Value = 0
                pgbRead.Maximum = selCount
                pgbRead.Enabled = True
                txbReadAdd.Text = ""
                btnRead.Enabled = False
                btnStopRead.Enabled = True
                stopRead = False
                readCount = 0
                If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                    setCOMPort()
                ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                    If setPG5Port() Then
                        If pg5Gate.Busy Then
                            Beep()
                            MsgBox("PCD Gateway is Busy", MsgBoxStyle.Information)
                            Exit Sub
                        End If
                    Else
                        Beep()
                        MsgBox("PCD Gateway Aborted !" & vbCrLf & modDeclaration.PCD.ErrMsg, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                Else
                    Beep()
                    MsgBox("Unknow Channel Type : " & Scanner.ConnectionType.ToString(), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                devInd = 0
                Records.Clear()
                vdgvTelegrams.Refresh()
                Application.DoEvents()
                Scanner.ScanAdd = ""
                ' Rows are late-bound: cell 0 is the checkbox and cell 1 is the address. Unchecked
                ' rows are skipped, do not count toward progress and are never tested for a stop.
                For Each row As Object In dgwDevices.Rows
                    If Convert.ToBoolean(row.cells(0).value) Then
                        If stopRead Then
                            stopRead = False
                            lblMoreData.Text = "Data read stopped !"
                            addTelegram(Now, MessageType.Error, "Read stopped by the user !")
                            Exit For
                        End If
                        ' A non-numeric address cell throws here, which ends the whole list read
                        ' through the outer Catch.
                        address = Convert.ToInt32(row.cells(1).value)
                        readCount += 1
                        pgbRead.Value = readCount
                        txbReadAdd.Text = CStr(address)
                        Me.Refresh()
                        If readMBUsDevice(address) Then
                        End If
                    End If
                Next
            End If
            ' Save As is enabled only when at least one record was collected in any mode.
            If Records.Count <> 0 Then
                tsmScanMenuSaveAs.Enabled = True
            Else
                tsmScanMenuSaveAs.Enabled = False
            End If
        Catch ex As Exception
            MsgBox("Error : " & ex.Message, MsgBoxStyle.OkOnly)
        Finally
            ' The COM channel is closed on every exit, including the PG5 path. stopRead is cleared
            ' so that the next read starts fresh.
            mBusCTRL.APPCloseCom()
            pgbRead.Style = ProgressBarStyle.Blocks
            pgbRead.Value = 0
            pgbRead.Enabled = False
            btnRead.Enabled = True
            btnStopRead.Enabled = False
            stopRead = False
            txbReadAdd.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Releases the M-Bus COM port and clears the grid, then sends one sign-on request over
    ''' DLMSChannel and waits until it finishes or its timeout passes. Only COM connections and the
    ''' single or range modes are accepted.
    ''' </summary>
    Private Sub makeDLMSRead()
        Try
            If Not IsNothing(mBusCTRL) Then
                ' The M-Bus control's port is closed first so that the DLMS channel can open the
                ' same COM port.
                If mBusCTRL.COMIsOpen <> 0 Then mBusCTRL.COMClose()
            End If
            devInd = 0
            Records.Clear()
            vdgvTelegrams.DataBind()
            vdgvTelegrams.Refresh()
            Application.DoEvents()
            ' List mode is rejected after the grid has already been cleared, so the old telegrams
            ' are gone even though nothing is read.
            If rbtAddrScanList.Checked Then
                MsgBox("Reading from the Device List is not supported in DLMS Mode!", MsgBoxStyle.Critical)
                Exit Sub
            End If
            ' An empty address sends "/?!" and address 123 sends "/?123!", each followed by CR LF.
            Dim dlmsAddress As String = txbDLMSAddress.Text.Trim()
            If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                setCOMPortDLMS()
                If dlmsAddress.Length = 0 Then
                    DLMSChannel.GetDLMSData("/?!" & vbCrLf)
                Else
                    DLMSChannel.GetDLMSData("/?" & dlmsAddress & "!" & vbCrLf)
                End If
                txbReadAdd.Text = dlmsAddress
                ' Switches to the second tab so that incoming telegrams are in view while the
                ' request runs.
                tbcTelegrams.SelectedIndex = 1
                ' bDLMS only changes the status text, 7E1 versus 8E1; the port itself is set by
                ' setCOMPortDLMS.
                If Scanner.Port.bDLMS Then
                    tssScannerStatus.Text = "DLMS Port open (COM" & CStr(Scanner.Port.COM) & ", " & CStr(Scanner.Port.Baudrate) & "bps, 7E1)"
                Else
                    tssScannerStatus.Text = "DLMS Port open (COM" & CStr(Scanner.Port.COM) & ", " & CStr(Scanner.Port.Baudrate) & "bps, 8E1)"
                End If
                btnRead.Enabled = False
                ' The form polls every 200 ms with DoEvents so the UI keeps working. Read is
                ' disabled meanwhile so a second request cannot start. When RemainingTime goes
                ' negative, the transmission is ended and the timeout in ms is logged as an error.
                While DLMSChannel.InUse
                    If DLMSChannel.RemainingTime < 0 Then
                        DLMSChannel.endTransmission()
                        addTelegram(Now, MessageType.Error, "Timeout of " & CStr(DLMSChannel.Timeout) & "ms elapsed!")
                        Exit While
                    End If
                    Threading.Thread.Sleep(200)
                    Application.DoEvents()
                End While
                btnRead.Enabled = True
            ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                MsgBox("PCD Gateway not yet supported in DLMS Mode!", MsgBoxStyle.Critical)
                Exit Sub
            Else
                Beep()
                MsgBox("Unknow Channel Type : " & Scanner.ConnectionType.ToString(), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' This block runs only on the COM path after the wait loop has ended; Finally then
            ' resets these controls again.
            pgbRead.Style = ProgressBarStyle.Marquee
            btnRead.Enabled = False
            btnStopRead.Enabled = False
            txbReadAdd.Text = dlmsAddress
            Me.Refresh()
            devInd = 0
            Records.Clear()
            vdgvTelegrams.Refresh()
            Application.DoEvents()
            Scanner.ScanAdd = dlmsAddress
        Catch ex As Exception
            MsgBox("Error : " & ex.Message, MsgBoxStyle.OkOnly)
        Finally
            ' Unlike the M-Bus read, Finally leaves mBusCTRL closed and does not touch the DLMS
            ' channel.
            pgbRead.Style = ProgressBarStyle.Blocks
            pgbRead.Value = 0
            pgbRead.Enabled = False
            btnRead.Enabled = True
            btnStopRead.Enabled = False
            stopRead = False
            txbReadAdd.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the request loop ran to its end or was stopped. It returns False when the
    ''' port is not open, the gateway is busy or fails, the reset gets no valid reply, or an
    ''' exception occurs. Each good telegram adds its records to Records and advances devInd.
    ''' </summary>
    Private Function readMBUsDevice(ByVal Add As Integer) As Boolean
        ' Caps the number of requests per device so that a device that always signals more data
        ' cannot keep the loop running forever.
        Const MaxTelegrams As Integer = 60
        Dim interval As Integer
        Dim waitCount As Integer
        Dim telCount As Integer
        Dim errCode As Integer
        Dim sendTime As DateTime
        ' fcb starts True on every call and is flipped only after a valid PG5 reply.
        Dim moreData As Boolean = True
        Dim fcb As Boolean = True
        Try
            Dim errText As String
            If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                ' An APPIsComOpen value of 0 means the port is ready; any other value is passed to
                ' getCOMErrorText.
                If mBusCTRL.APPIsComOpen = 0 Then
                    lblMoreData.Text = ""
                    ' When checked, a SND_NKE reset goes to the device before the first data
                    ' request, and its reply is logged.
                    If ckbSendNKE.Checked Then
                        sendTime = Now
                        lblMoreData.Text = "Reset counter"
                        mBusCTRL.APPSNDNKE(Add)
                        addTelegram(sendTime, MessageType.Outgoing, mBusCTRL.ML1SendBufferStr)
                        ' Status 255 means the reply is still pending; the form polls every 20 ms
                        ' with DoEvents until it changes.
                        Do While mBusCTRL.APPReceiveTest = 255
                            Application.DoEvents()
                            Threading.Thread.Sleep(20)
                        Loop
                        ' Status values below 4 count as a reply to the reset. Any higher value
                        ' logs the error, pauses 200 ms and skips this device.
                        If mBusCTRL.APPReceiveTest < 4 Then
                            addTelegram(Now, MessageType.Incoming, mBusCTRL.ML2Data)
                        Else
                            setErrorLabel(Add, mBusCTRL.APPReceiveError, tssScannerStatus.Text)
                            addTelegram(Now, MessageType.Error, getErrorText(mBusCTRL.APPReceiveError))
                            Threading.Thread.Sleep(200)
                            Return False
                        End If
                        ' Example: "450" gives 450 \ 100 = 4, so the loop sleeps 3 times, 300 ms
                        ' in all. An empty box or any value under 200 gives 2, a single 100 ms
                        ' sleep. Non-numeric text throws and returns False through Catch.
                        If txbTelInterval.Text.Length <> 0 Then
                            interval = Convert.ToInt32(txbTelInterval.Text)
                            If interval < 200 Then
                                waitCount = 2
                            Else
                                waitCount = interval \ 100
                            End If
                        Else
                            waitCount = 2
                        End If
                        ' The wait is split into 100 ms steps so that a stop is noticed within
                        ' about 100 ms.
                        Do While waitCount > 1
                            If stopRead Then GoTo readStopped
                            Threading.Thread.Sleep(100)
                            waitCount -= 1
                        Loop
                    End If
                    moreData = True
                    telCount = 0
                    If stopRead Then GoTo readStopped
                    While moreData
                        sendTime = Now
                        moreData = False
                        ' telCount includes the first request, so the cap allows exactly 60
                        ' requests.
                        telCount += 1
                        If telCount > MaxTelegrams Then
                            lblMoreData.Text = "To many Telegrams > " & CStr(MaxTelegrams)
                            addTelegram(Now, MessageType.Error, "To many Telegrams > " & CStr(MaxTelegrams))
                            Exit While
                        End If
                        If stopRead Then GoTo readStopped
                        If ckbGetAll.Checked Then
                            lblMoreData.Text = "Get Telegram " & CStr(telCount)
                            btnStopRead.Enabled = True
                        Else
                            lblMoreData.Text = "Get Data"
                        End If
                        ' Sends REQ_UD2 to the address and logs the outgoing frame before polling
                        ' for the reply.
                        mBusCTRL.APPREQUD2(Add)
                        addTelegram(sendTime, MessageType.Outgoing, mBusCTRL.ML1SendBufferStr)
                        Do While mBusCTRL.APPReceiveTest = 255
                            Application.DoEvents()
                            Threading.Thread.Sleep(20)
                        Loop
                        ' Only status 3 is treated as a data telegram. Any other value is logged
                        ' as an error and ends the loop, because moreData is still False.
                        If mBusCTRL.APPReceiveTest = 3 Then
                            addTelegram(Now, MessageType.Incoming, mBusCTRL.ML2Data)
                            Me.Refresh()
                            ' Records are numbered from 1, and each one is stored under its own
                            ' DataKey.
                            For recNo As Integer = 1 To mBusCTRL.APPDataRecordNumber
                                Rec = New MBusRecord(devInd, Records.Count, recNo, telCount, telCount, "", -1, mBusCTRL)
                                Records.Add(Rec, Rec.DataKey)
                            Next
                            ' devInd counts telegrams across the whole read, not devices, because
                            ' it is advanced once per good reply.
                            devInd += 1
                            setTelegramMax(mBusCTRL.APPAField, telCount)
                            refreshDataGrid()
                            ' The device asks for another request when its last record starts with
                            ' DIF 1F, which in M-Bus means more records follow. Example: 5 records
                            ' with record 5 "1F..." and Get All checked request a further telegram
                            ' after the interval wait. A telegram with only one record is always
                            ' treated as finished.
                            If mBusCTRL.APPDataRecordNumber > 1 Then
                                If mBusCTRL.APPDataRecord(mBusCTRL.APPDataRecordNumber).StartsWith("1F") Then
                                    If ckbGetAll.Checked Then
                                        moreData = True
                                        If txbTelInterval.Text.Length <> 0 Then
                                            interval = Convert.ToInt32(txbTelInterval.Text)
                                            If interval < 200 Then
                                                waitCount = 2
                                            Else
                                                waitCount = interval \ 100
                                            End If
                                        Else
                                            waitCount = 2
                                        End If
                                        Do While waitCount > 1
                                            If stopRead Then GoTo readStopped
                                            Threading.Thread.Sleep(100)
                                            waitCount -= 1
                                        Loop
                                    Else
                                        ' Without Get All, the more-data flag is only shown, and
                                        ' the loop ends after this telegram.
                                        lblMoreData.Text = "More Data to read "
                                    End If
                                Else
                                    lblMoreData.Text = "Terminated"
                                End If
                            Else
                                lblMoreData.Text = "Terminated after 1 value"
                            End If
                        Else
                            ' Even after an error reply the function still returns True, because
                            ' the device was queried.
                            setErrorLabel(Add, mBusCTRL.APPReceiveError, tssScannerStatus.Text)
                            addTelegram(Now, MessageType.Error, getErrorText(mBusCTRL.APPReceiveError))
                            lblMoreData.Text = "ERROR !"
                        End If
                    End While
                    Return True
                Else
                    getCOMErrorText(mBusCTRL.APPIsComOpen, tssScannerStatus.Text)
                    Return False
                End If
            ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                ' A busy gateway skips the device silently, showing no message.
                If pg5Gate.Busy Then
                    Return False
                End If
                ' The gateway is opened again for each device, and a failure puts the gateway's
                ' error text in the status bar.
                If pg5Gate.OpenPG5() Then
                    lblMoreData.Text = ""
                    If ckbSendNKE.Checked Then
                        sendTime = Now
                        lblMoreData.Text = "Reset counter"
                        ' The reset reply is not logged on this path. A failed reset pauses 200 ms
                        ' and skips the device.
                        If pg5Gate.SND_NKE(Add, True) Then
                            If txbTelInterval.Text.Length <> 0 Then
                                interval = Convert.ToInt32(txbTelInterval.Text)
                                If interval < 200 Then
                                    waitCount = 2
                                Else
                                    waitCount = interval \ 100
                                End If
                            Else
                                waitCount = 2
                            End If
                            Do While waitCount > 1
                                If stopRead Then GoTo readStopped
                                Threading.Thread.Sleep(100)
                                waitCount -= 1
                            Loop
                        Else
                            Threading.Thread.Sleep(200)
                            Return False
                        End If
                    End If
                    moreData = True
                    telCount = 0
                    If stopRead Then GoTo readStopped
                    While moreData
                        sendTime = Now
                        moreData = False
                        telCount += 1
                        If telCount > MaxTelegrams Then
                            lblMoreData.Text = "To many Telegrams > " & CStr(MaxTelegrams)
                            addTelegram(Now, MessageType.Error, "To many Telegrams > " & CStr(MaxTelegrams))
                            Exit While
                        End If
                        If stopRead Then GoTo readStopped
                        If ckbGetAll.Checked Then
                            lblMoreData.Text = "Get Telegram " & CStr(telCount)
                            btnStopRead.Enabled = True
                        Else
                            lblMoreData.Text = "Get Data"
                        End If
                        ' The gateway's raw reply is decoded by mBusCTRL, so the record and
                        ' more-data handling is the same as on COM.
                        If pg5Gate.sendREQUD2(Add, fcb, True) Then
                            mBusCTRL.APPInterpretTelegramHex(pg5Gate.RxBufferStr)
                            If mBusCTRL.APPReceiveTest = 3 Then
                                ' FCB changes only after a valid reply, so a failed request is
                                ' repeated with the same bit, as M-Bus expects for a retry.
                                fcb = Not fcb
                                For recNo As Integer = 1 To mBusCTRL.APPDataRecordNumber
                                    Rec = New MBusRecord(devInd, Records.Count, recNo, telCount, telCount, "", -1, mBusCTRL)
                                    Records.Add(Rec, Rec.DataKey)
                                Next
                                devInd += 1
                            Else
                                ' The error code is a bit set. Example: 5 gives "Timeout, Wrong
                                ' Checksum, " with the trailing separator kept. A code of 0 logs
                                ' nothing.
                                errCode = mBusCTRL.APPReceiveError
                                If errCode <> 0 Then
                                    errText = ""
                                    If (errCode And 1) <> 0 Then errText &= "Timeout, "
                                    If (errCode And 2) <> 0 Then errText &= "Wrong Parity, "
                                    If (errCode And 4) <> 0 Then errText &= "Wrong Checksum, "
                                    If (errCode And 8) <> 0 Then errText &= "Wrong Start Character, "
                                    If (errCode And 16) <> 0 Then errText &= "Wrong Length, "
                                    If (errCode And 32) <> 0 Then errText &= "Wrong Stop Character, "
                                    If (errCode And 64) <> 0 Then errText &= "Collision, "
                                    If (errCode And 128) <> 0 Then errText &= "Frame Error, "
                                    If (errCode And 256) <> 0 Then errText &= "Other UART Error, "
                                    addTelegram(Now, MessageType.Error, errText)
                                End If
                            End If
                            ' Unlike the COM path, the telegram count and grid are updated here
                            ' even after an error reply.
                            setTelegramMax(mBusCTRL.APPAField, telCount)
                            refreshDataGrid()
                            If mBusCTRL.APPDataRecordNumber > 1 Then
                                If mBusCTRL.APPDataRecord(mBusCTRL.APPDataRecordNumber).StartsWith("1F") Then
                                    If ckbGetAll.Checked Then
                                        moreData = True
                                        If txbTelInterval.Text.Length <> 0 Then
                                            interval = Convert.ToInt32(txbTelInterval.Text)
                                            If interval < 200 Then
                                                waitCount = 2
                                            Else
                                                waitCount = interval \ 100
                                            End If
                                        Else
                                            waitCount = 2
                                        End If
                                        Do While waitCount > 1
                                            If stopRead Then GoTo readStopped
                                            Threading.Thread.Sleep(100)
                                            waitCount -= 1
                                        Loop
                                    Else
                                        lblMoreData.Text = "More Data to read "
                                    End If
                                Else
                                    lblMoreData.Text = "Terminated"
                                End If
                            Else
                                lblMoreData.Text = "Terminated after 1 value"
                            End If
                        Else
                            ' A failed gateway request leaves moreData False, so the loop ends and
                            ' the function still returns True.
                            lblMoreData.Text = "ERROR !"
                        End If
                    End While
                    Return True
                Else
                    tssScannerStatus.Text = pg5Gate.ErrorText
                    Return False
                End If
            End If
        Catch ex As Exception
            tssScannerStatus.Text = "readMBUsDevice Error : " & ex.Message
            Return False
        End Try
        ' Reached when the connection type is neither COM nor PG5.
        Return False
' Reached only through GoTo, since every path above returns first. A stop handled here is reported
' as True and stays set, so the caller's loop ends at the next address.
readStopped:
        If stopRead Then
            lblMoreData.Text = "Data read stopped !"
            addTelegram(Now, MessageType.Error, "Read stopped by the user !")
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub frmScanner_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Column widths are recalculated on resize only after firstRead has been cleared.
        If Not firstRead Then resizeValGridColumns()
    End Sub

    Private Sub frmScanner_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    End Sub

End Class
