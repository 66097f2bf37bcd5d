Imports System.Drawing
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports VIBlend.WinForms.DataGridView

' The scanner's jobs, with the program started through its own Main as a user starts it: the
' scanner on COM8 reads the meters of the program's own Simulator on COM9 of a pty pair.
<TestFixture>
Public Class ScannerJobTests

    ' Meter 1 has one value of each function (OK, Max, Min, Error); meter 2 two chained telegrams.
    Const T1 As String = "68 27 27 68 08 01 72 78 56 34 12 43 04 01 07 10 00 00 00 04 13 39 30 00 00 14 13 40 30 00 00 24 13 20 30 00 00 34 13 00 00 00 00 D3 16"
    Const T2a As String = "68 16 16 68 08 02 72 21 43 65 87 43 04 01 04 20 00 00 00 04 06 10 27 00 00 1F 98 16"
    Const T2b As String = "68 15 15 68 08 02 72 21 43 65 87 43 04 01 04 21 00 00 00 04 13 A0 86 01 00 77 16"
    Shared ReadOnly DataDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Belrarex", "NGMScan")
    ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "NGMScanJobs")
    ReadOnly ini As String = Path.Combine(dir, "jobs.ngms")
    ReadOnly startDir As String = Environment.CurrentDirectory
    ReadOnly startSettings As String = SettingsFile
    Dim socat As Process

    <OneTimeSetUp>
    Public Sub StartLine()
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        File.WriteAllText("simu.ngmd", String.Join(vbCrLf, "[Devices]", "Scan=2", "[Scan_1]", "Telegrams=1", "[Scan_1Tel_1]", "Bytes=" & T1,
            "[Scan_2]", "Telegrams=2", "[Scan_2Tel_1]", "Bytes=" & T2a, "[Scan_2Tel_2]", "Bytes=" & T2b, ""))
        socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM8 pty,raw,echo=0,link=COM9") With {.WorkingDirectory = dir, .UseShellExecute = False})
        While Not File.Exists("COM9") : Thread.Sleep(50) : End While
    End Sub

    <OneTimeTearDown>
    Public Sub StopLine()
        socat.Kill()
        Environment.CurrentDirectory = startDir
        SettingsFile = startSettings
        ScannerNb = 0 : ViewerNb = 0 : SimulatorNb = 0
    End Sub

    ' Runs the program through its own Main with the given command line, clicking the licence
    ' boxes; once the main window is shown, body gets it, then the window is closed (a save prompt
    ' answered No). The data folder's base settings are kept as they were.
    Private Sub RunProgram(ByVal body As Action(Of AppMain), ByVal ParamArray args As String())
        Dim base As String = Path.Combine(DataDir, "Settings.ngmb")
        Dim saved As Byte() = If(File.Exists(base), File.ReadAllBytes(base), Nothing)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim shown As Boolean
        Global.NG_MScan.My.MyProject.Forms.AppMain = Nothing
        Dim main As AppMain = Global.NG_MScan.My.MyProject.Forms.AppMain
        AddHandler main.Shown, Sub() shown = True
        Dim watch As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler watch.Tick,
            Sub()
                If Not shown OrElse Not watch.Enabled Then Return
                watch.Stop()
                Try
                    body(main)
                Catch ex As Exception
                    failure = ExceptionDispatchInfo.Capture(ex)
                End Try
                main.Close()
            End Sub
        Try
            Using licence As IDisposable = UiSupport.Answer("NGMScan"), prompt As IDisposable = UiSupport.Answer("NG-MScan", "No"), w As IDisposable = watch
                watch.Start()
                Global.NG_MScan.My.MyApplication.Main(args)
            End Using
        Finally
            If saved IsNot Nothing Then File.WriteAllBytes(base, saved) Else File.Delete(base)
        End Try
        failure?.Throw()
    End Sub

    ' Starts the program with a settings file restoring Scanner_1 on COM8 and the Simulator on COM9
    ' with the meters above, clicks the simulator's Start and gives body the scanner, its tab chosen;
    ' then stops the simulator, whose port the end of a process would otherwise close.
    Private Sub WithScannerAndSimulator(ByVal body As Action(Of frmScanner))
        File.WriteAllText(ini, String.Join(vbCrLf, "[NG-MScan]", "Scanner=1", "Simulator=1", "[Scanner_1]", "ConnectionType=0", "COM=8", "Timeout=1", "Repetition=0",
            "[Simulator_1]", "COM=9", "File=" & Path.Combine(dir, "simu.ngmd"), ""))
        RunProgram(
            Sub(main)
                Dim simu As frmSimulator = Child(Of frmSimulator)(main)
                simu.btnStartStop.PerformClick()
                main.tbcMain.SelectedIndex = 0
                Try
                    body(Child(Of frmScanner)(main))
                Finally
                    main.tbcMain.SelectedIndex = 1
                    simu.btnStartStop.PerformClick()
                End Try
            End Sub, ini)
    End Sub

    Private Shared Function Child(Of T As Form)(ByVal main As AppMain) As T
        Return main.tbcMain.TabPages.Cast(Of TabPage)().SelectMany(Function(p) p.Controls.OfType(Of T)()).First()
    End Function

    ' The telegram log of a window, one "TX/RX hex" line per row.
    Private Shared Function LogOf(ByVal grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value) & " " & CStr(r.Cells(2).Value).Trim()).ToArray()
    End Function

    ' A first start opens Scanner_1 and writes the settings file; a start with a settings
    ' file and a data file on the command line reads it and restores its windows; a start with only
    ' a data file opens it as Viewer 1, which File > Exit writes to the settings file.
    <Test>
    Public Sub StartsFirstWithDefaultsThenFromTheCommandLine()
        Dim def As String = Path.Combine(DataDir, "NGMScan.ngms")
        Dim saved As Byte() = If(File.Exists(def), File.ReadAllBytes(def), Nothing)
        Dim tabs As String = ""
        Dim tabsOf As Action(Of AppMain) = Sub(main) tabs = String.Join("|", main.tbcMain.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))
        Try
            File.Delete(def)
            RunProgram(tabsOf)
            Assert.AreEqual("M-Bus Scanner on COM1", tabs)
            Assert.That(File.ReadAllText(def), Does.Contain("Scanner=1").And.Contain("[Scanner_1]"))
            Dim data As String = Path.Combine(dir, "meter.ngmd")
            File.WriteAllText(data, String.Join(vbCrLf, "[Application]", "Name=NG-MScan 2", "[Devices]", "Scan=1", "[Scan_1]", "Telegrams=1", "[Scan_1Tel_1]", "Bytes=" & T1, ""))
            File.WriteAllText(ini, String.Join(vbCrLf, "[NG-MScan]", "Scanner=1", "Viewer=1", "[Scanner_1]", "ConnectionType=0", "COM=7", "[Reader_1]", "File=" & data, ""))
            RunProgram(tabsOf, ini, data)
            Assert.AreEqual("M-Bus Scanner on COM7|M-Bus Viewer File : meter.ngmd", tabs)
            Assert.That(File.ReadAllText(Path.Combine(DataDir, "MBusLog.txt")), Does.Contain("Using passed settings file '" & ini & "'"))
            File.Delete(def)
            RunProgram(Sub(main) main.ExitToolStripMenuItem.PerformClick(), data)
            Assert.That(File.ReadAllText(def), Does.Contain("Viewer=1").And.Contain("[Reader_1]" & vbCrLf & "WindowVisible=1" & vbCrLf & "WindowActivated=0" & vbCrLf & "File=" & data))
        Finally
            If saved IsNot Nothing Then File.WriteAllBytes(def, saved) Else File.Delete(def)
        End Try
    End Sub

    ' A primary scan of a short range lists the meters found; Select None, then Select All,
    ' checks them all again; a row chosen gives its address to the Read and Send tabs.
    <Test>
    Public Sub PrimaryScanFillsTheDeviceList()
        Dim found As String = ""
        WithScannerAndSimulator(
            Sub(scan)
                scan.rbtPrimary.Checked = True
                scan.nudScanStart.Value = 1
                scan.nudScanEnd.Value = 3
                scan.btnScan.PerformClick()
                scan.UnselectAllToolStripMenuItem.PerformClick()
                scan.SelectAllToolStripMenuItem.PerformClick()
                scan.dgwDevices.Rows(1).Selected = True
                found = String.Join("|", scan.dgwDevices.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & " " & r.Cells(1).Value & " " & r.Cells(2).Value))
                found &= "|" & scan.nudReadStart.Value & " " & scan.txbSndPriAdd.Text
                ' A start above the end scans the start address alone.
                scan.nudScanStart.Value = 2
                scan.nudScanEnd.Value = 1
                scan.btnScan.PerformClick()
                found &= "|" & String.Join(",", scan.dgwDevices.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value))
            End Sub)
        Assert.AreEqual("True 1 12345678|True 2 87654321|2 2|2", found)
    End Sub

    ' A range read with SND_NKE and Get All shows the values grouped per meter, Max/Min in
    ' aqua and Error in red, and the telegrams in the log.
    <Test>
    Public Sub RangeReadShowsTheValuesPerMeter()
        Dim grid As vDataGridView = Nothing, shot As Bitmap = Nothing, log As String = ""
        WithScannerAndSimulator(
            Sub(scan)
                scan.tbcScanner.SelectedIndex = 1
                scan.nudReadStart.Value = 1
                scan.nudReadEnd.Value = 2
                scan.ckbSendNKE.Checked = True
                scan.ckbGetAll.Checked = True
                scan.btnRead.PerformClick()
                log = String.Join(vbLf, LogOf(scan.dgvTelegrams))
                grid = scan.SplitCountainerDevices.Panel2.Controls.OfType(Of vDataGridView)().First()
                shot = New Bitmap(grid.Width, grid.Height)
                grid.DrawToBitmap(shot, New Rectangle(0, 0, grid.Width, grid.Height))
            End Sub)
        Dim meters As List(Of HierarchyItem) = grid.RowsHierarchy.Items
        Assert.AreEqual(2, meters.Count)
        Assert.That(meters(0).Caption, Does.StartWith("Primary address: 1 / Secondary address: 12345678"))
        Assert.That(meters(1).Caption, Does.StartWith("Primary address: 2 / Secondary address: 87654321"))
        Assert.AreEqual(3, meters(1).Items.Count, "both chained telegrams")
        Dim rows As List(Of HierarchyItem) = meters(0).Items
        Assert.AreEqual({"OK (0)", "Max (1)", "Min (2)", "Error (3)"}, rows.Select(Function(r) r.Cells(7).Value).ToArray())
        Assert.IsNull(rows(0).CellsStyle)
        Assert.AreSame(rows(1).CellsStyle, rows(2).CellsStyle)
        Dim colours As New HashSet(Of Integer)
        For x As Integer = 0 To shot.Width - 1 Step 4
            For y As Integer = 0 To shot.Height - 1 Step 2
                colours.Add(shot.GetPixel(x, y).ToArgb())
            Next
        Next
        Assert.That(colours, Does.Contain(Color.Aqua.ToArgb()).And.Contain(Color.Tomato.ToArgb()))
        Assert.That(log, Does.Contain("TX 10 40 01 41 16" & vbLf & "RX E5").And.Contain("RX " & T1).And.Contain("RX " & T2a).And.Contain("RX " & T2b))
    End Sub

    ' Stop, clicked while a meter of a range is read, ends the range there; Read stays
    ' disabled while the range runs.
    <Test>
    Public Sub StopEndsARangeRead()
        Dim log As String() = Nothing, readEnabled As Boolean = True
        WithScannerAndSimulator(
            Sub(scan)
                scan.tbcScanner.SelectedIndex = 1
                scan.ckbSendNKE.Checked = False
                scan.ckbGetAll.Checked = True
                scan.nudReadStart.Value = 2
                scan.nudReadEnd.Value = 3
                Using stopper As New Windows.Forms.Timer With {.Interval = 20}
                    AddHandler stopper.Tick, Sub()
                                                 If scan.txbReadAdd.Text <> "2" Then Return
                                                 stopper.Stop()
                                                 readEnabled = scan.btnRead.Enabled
                                                 scan.btnStopRead.PerformClick()
                                             End Sub
                    stopper.Start()
                    scan.btnRead.PerformClick()
                End Using
                log = LogOf(scan.dgvTelegrams)
            End Sub)
        Assert.IsFalse(readEnabled)
        Assert.That(log, Does.Contain("Err Read stopped by the user !"))
        Assert.IsEmpty(log.Where(Function(l) l.StartsWith("TX 10 ") AndAlso l.Substring(9, 2) = "03"), "no request to address 3")
    End Sub

    ' The telegram log fitted to the window: a log too low for one row still shows the newest
    ' telegram.
    <Test>
    Public Sub FittedLogKeepsTheNewestTelegram()
        Dim log As String() = Nothing
        WithScannerAndSimulator(
            Sub(scan)
                scan.tsmAdjustToWindowHight.PerformClick()
                scan.dgvTelegrams.Dock = DockStyle.None
                scan.dgvTelegrams.Height = scan.dgvTelegrams.ColumnHeadersHeight
                scan.tbcScanner.SelectedIndex = 2
                scan.cmbSndFunction.SelectedIndex = 0
                scan.rbtSndPriAdd.Checked = True
                scan.txbSndPriAdd.Text = "1"
                scan.btnSndData.PerformClick()
                log = LogOf(scan.dgvTelegrams)
            End Sub)
        Assert.AreEqual({"RX E5"}, log)
    End Sub

    ' Each send function's frame reaches the meters' end of the line, to a primary address,
    ' 254, 255 and a secondary address through a Select.
    <Test>
    Public Sub SendFunctionsPutTheirFramesOnTheLine()
        Dim received As String() = Nothing
        WithScannerAndSimulator(
            Sub(scan)
                scan.tbcScanner.SelectedIndex = 2
                Dim send = Sub(func As Integer, addr As RadioButton, data As String)
                               scan.cmbSndFunction.SelectedIndex = func
                               addr.Checked = True
                               scan.txbSndUserData.Text = data
                               scan.btnSndData.PerformClick()
                               ' A user's pause between clicks: the simulator takes bytes arriving together as one frame.
                               Dim until As Date = Now.AddMilliseconds(100)
                               While Now < until : Application.DoEvents() : End While
                           End Sub
                scan.txbSndPriAdd.Text = "1"
                send(0, scan.rbtSndPriAdd, "")
                send(1, scan.rbtSnd254, "5")
                scan.cmbSndBaudrate.SelectedIndex = 5
                Using UiSupport.Answer("NG-MScan2")
                    send(2, scan.rbtSnd255, "")
                End Using
                scan.txbSndSecAdd.Text = "8765 4321"
                send(3, scan.rbtSndSecAdd, "7")
                scan.txbSndPriAdd.Text = "2"
                send(4, scan.rbtSndPriAdd, "1 23")
                received = LogOf(Child(Of frmSimulator)(CType(scan.ParentForm, AppMain)).dgvTelegrams)
            End Sub)
        Assert.AreEqual({"RX 10 40 01 41 16", "RX 68 04 04 68 73 FE 50 05 C6 16", "RX 68 03 03 68 53 FF BD 0F 16",
            "RX 68 0B 0B 68 53 FD 52 21 43 65 87 FF FF FF FF EE 16", "RX 68 06 06 68 53 FD 51 01 7A 07 23 16",
            "RX 68 05 05 68 73 02 51 01 23 EA 16"}, received.Where(Function(l) l.StartsWith("RX")).ToArray())
    End Sub

    ' Tools > COM Port and Tools > Settings of the scanner's menu, OK, write their
    ' values to the settings file, and they stay there when the program rewrites it at Exit.
    <Test>
    Public Sub PortAndAdvancedSettingsAreSaved()
        Dim tab As String = "", modemLines As String = "", answerTimeout As Integer
        Dim saved As Func(Of String, String, String) = Function(sec, key) LogFileModule.ReadIniFile(ini, sec, key)
        WithScannerAndSimulator(
            Sub(scan)
                Using UiSupport.Answer("COM port settings", "OK",
                    Sub(f As frmCOMPort)
                        f.nudCOM.Value = 5
                        f.cmbBaudrate.SelectedItem = "9600"
                        f.ckbDLMS.Checked = True
                        f.cmbTimeout.SelectedIndex = f.cmbTimeout.Items.Count - 1   ' the longest profile
                        f.nudRepetition.Value = 2
                        f.ckbRTS.Checked = True
                        f.nudPG5Timeout.Value = 3000
                        f.nudPG5Repetition.Value = 4
                        f.ckbKeepAlive.Checked = True
                    End Sub)
                    scan.tsmScannerCOMPort.PerformClick()
                End Using
                ' A read sets the control's timeouts from the profile (COM5 is not there).
                scan.tbcScanner.SelectedIndex = 1
                scan.btnRead.PerformClick()
                answerTimeout = CType(GetType(frmScanner).GetField("mBusCTRL", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(scan), MBUSRACX4CTRLLib.MBusRacX4).COMTimeout
                Using UiSupport.Answer("Advanced settings", "OK",
                    Sub(f As frmAdvSettings)
                        f.ckbDLMSRequests.Checked = True
                        f.ckbSendCF53.Checked = True
                    End Sub)
                    scan.tsmScannerSettings.PerformClick()
                End Using
                tab = CType(scan.ParentForm, AppMain).tbcMain.TabPages(0).Text
                ' RTS and DTR are not rewritten at Exit.
                modemLines = saved("Scanner_1", "RTS") & saved("Scanner_1", "DTR")
                GetType(AppMain).GetMethod("rewriteSettings", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(scan.ParentForm, Nothing)
            End Sub)
        Assert.AreEqual({"M-Bus Scanner on COM5", "10"}, {tab, modemLines})
        Assert.AreEqual(10000, answerTimeout)
        Assert.AreEqual({"5", "9600", "1", "4", "2", "0", "1", "1"}, {"COM", "Baudrate", "DLMS_ComPort", "Timeout", "Repetition", "ConnectionType", "DLMS_Requests", "SendCFieldStartValue53"}.Select(Function(k) saved("Scanner_1", k)).ToArray())
        Assert.AreEqual({"3000", "4", "1"}, {"Timeout", "Repetition", "KeepAlive"}.Select(Function(k) saved("Gateway_1", k)).ToArray())
    End Sub

    ' While a scan runs, closing the main window and the scanner's File > Exit are refused.
    <Test>
    Public Sub ClosingIsRefusedWhileAScanRuns()
        Dim refused As Boolean
        WithScannerAndSimulator(
            Sub(scan)
                Dim main As AppMain = CType(scan.ParentForm, AppMain)
                ' Records whether the program cancelled, then keeps the window for the rest of the test.
                Dim closing As FormClosingEventHandler = Sub(o, e)
                                                             refused = e.Cancel
                                                             e.Cancel = True
                                                         End Sub
                Dim attempt As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler attempt.Tick,
                    Sub()
                        attempt.Stop()
                        AddHandler main.FormClosing, closing
                        main.Close()
                        RemoveHandler main.FormClosing, closing
                        scan.ExitToolStripMenuItem.PerformClick()
                        refused = refused AndAlso Not scan.IsDisposed AndAlso main.tbcMain.TabPages.Count = 2
                        scan.btnStop.PerformClick()
                    End Sub
                attempt.Start()
                scan.nudScanStart.Value = 10
                scan.nudScanEnd.Value = 20
                scan.btnScan.PerformClick()
                attempt.Dispose()
            End Sub)
        Assert.IsTrue(refused)
    End Sub

    ' Read tab rules: start >= end reads the start address alone (the end box follows it, up to
    ' 254), the test address reads 254 whatever the boxes hold, a range beyond 250 is refused.
    <Test>
    Public Sub ReadAddressRules()
        Dim sent As New List(Of String)
        WithScannerAndSimulator(
            Sub(scan)
                scan.tbcScanner.SelectedIndex = 1
                scan.ckbSendNKE.Checked = False
                scan.ckbGetAll.Checked = False
                Dim read = Sub(mode As RadioButton, start As Integer, last As Integer)
                               mode.Checked = True
                               scan.nudReadStart.Value = start
                               scan.nudReadEnd.Value = last
                               scan.dgvTelegrams.Rows.Clear()
                               scan.btnRead.PerformClick()
                               sent.Add(String.Join(",", LogOf(scan.dgvTelegrams).Where(Function(l) l.StartsWith("TX 10 ")).Select(Function(l) l.Substring(9, 2))))
                           End Sub
                read(scan.rbtAddrRange, 2, 1)
                read(scan.rbtAddrRange, 254, 0)
                read(scan.rbtAddrTestAddr, 1, 2)
                read(scan.rbtAddrRange, 1, 251)
            End Sub)
        Assert.AreEqual({"02", "FE", "FE", ""}, sent.ToArray())
    End Sub

    ' Send tab rules: a primary address must be a number up to 254, a secondary one 0..99999999,
    ' a new primary address 1..250, user data at least one byte; anything else sends nothing.
    <Test>
    Public Sub SendChecksRefuseBadInput()
        Dim sent As New List(Of Integer)
        WithScannerAndSimulator(
            Sub(scan)
                scan.tbcScanner.SelectedIndex = 2
                Dim send = Sub(func As Integer, addr As RadioButton, address As String, data As String)
                               scan.cmbSndFunction.SelectedIndex = func
                               addr.Checked = True
                               scan.txbSndPriAdd.Text = address
                               scan.txbSndSecAdd.Text = address
                               scan.txbSndUserData.Text = data
                               scan.dgvTelegrams.Rows.Clear()
                               scan.btnSndData.PerformClick()
                               sent.Add(LogOf(scan.dgvTelegrams).Count(Function(l) l.StartsWith("TX")))
                           End Sub
                send(0, scan.rbtSndPriAdd, "x1", "")
                send(0, scan.rbtSndPriAdd, "255", "")
                send(0, scan.rbtSndPriAdd, "254", "")
                send(0, scan.rbtSndSecAdd, "123456789", "")
                send(0, scan.rbtSndSecAdd, "-1", "")
                send(3, scan.rbtSndPriAdd, "1", "251")
                send(3, scan.rbtSndPriAdd, "1", "0")
                send(4, scan.rbtSndPriAdd, "1", "A")
            End Sub)
        Assert.AreEqual({0, 0, 1, 0, 0, 0, 0, 0}, sent.ToArray())
    End Sub

End Class
