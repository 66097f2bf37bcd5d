' The PG5 add-on job: telegrams through PG5Gateway and SAIA_PG5, the PCD driver stand-in
' (bin/libScommDll52.so) and its M-Bus line, one end of a pty pair, to the Simulator's
' CommManager on the other end, answering as a meter at address 5.
<TestFixture>
Public Class GatewayTests

    Private Const Telegram As String = "682D2D6808057278563412430401042A0000000406393000000C137856341212598F19026C0F334406102700001F0102031816"
    ''' <summary>
    ''' Temp folder holding the pty links, the driver copy, the symbol file and the log;
    ''' SettingsFile points here and goes back to it after the channel test.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "NGMScanGateway")
    Private socat As System.Diagnostics.Process
    Private sim As CommManager
    Private gate As PG5Gateway
    ''' <summary>
    ''' One grid shared by the simulator and the gateway, so telegrams and Err rows from both ends
    ''' land in it; the no-meter test reads it.
    ''' </summary>
    Private grid As New DataGridView
    Private ReadOnly startDir As String = CurDir()

    <OneTimeSetUp>
    Public Sub StartLineAndGateway()
        Directory.CreateDirectory(dir)
        LogFileModule.setLogFile(dir & "/MBusLog.txt", dir & "/MBusLog.bac")
        ' socat links two raw, echo-free ptys: PCD for the gateway's side and SIM for the
        ' simulator.
        socat = System.Diagnostics.Process.Start("socat", "pty,raw,echo=0,link=" & dir & "/PCD pty,raw,echo=0,link=" & dir & "/SIM")
        ' Waits up to 50 × 100 ms for both links; if they never appear, the loop just ends without
        ' failing the setup.
        For i As Integer = 1 To 50
            If File.Exists(dir & "/PCD") And File.Exists(dir & "/SIM") Then Exit For
            System.Threading.Thread.Sleep(100)
        Next
        ' PG5's part: the driver in AppsDir, the current folder; the project's channel symbol.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libScommDll52.so"), dir & "/ScommDll52.dll", True)
        ' One four-field symbol line gives channel 1 at DB 4000, hence "Channel 1" in the REQ_UD2
        ' test.
        File.WriteAllText(dir & "/_System.sy5", "s.mbus.chan1.gatewaydb DB - 4000" & vbCrLf)
        ' The variable name carries the same 4000, and its value holds channel 1 and the PCD end
        ' of the line; teardown clears it.
        Environment.SetEnvironmentVariable("PCD_MBUS_4000", "1:" & dir & "/PCD")
        ChDir(dir)
        PG5AddOn = True
        PG5AppsDir = dir
        SettingsFile = dir & "/NGMScan.ngms"
        Gateway = New MBus_Gateway

        Dim ctrl As New MBUSRACX4CTRLLib.MBusRacX4
        ' The simulator's only counter is built from this decoded telegram, so its answer at
        ' address 5 should equal Telegram byte for byte.
        ctrl.APPInterpretTelegramHex(Telegram)
        Dim meters As New Collection
        meters.Add(New MBusRecord(0, 0, 1, 1, 1, "", -1, ctrl))
        Dim bar As New ToolStrip
        bar.Items.Add(New ToolStripStatusLabel With {.Name = "tssStatus"})
        bar.Items.Add(New ToolStripStatusLabel With {.Name = "tssPG5Status"})
        grid.Columns.Add("Time", "Time")
        grid.Columns.Add("Dir", "Dir")
        grid.Columns.Add("Telegram", "Telegram")
        ' Reading Handle creates each control's native window before the simulator and the gateway
        ' write status text and rows into them.
        Assert.AreNotEqual(IntPtr.Zero, bar.Handle)
        Assert.AreNotEqual(IntPtr.Zero, grid.Handle)
        sim = New CommManager With {.PortName = dir & "/SIM", .CurrentTransmissionType = CommManager.TransmissionType.Hex, .DisplayWindow = bar, .DisplayTelegrams = grid, .Counters = meters}
        Assert.IsTrue(sim.OpenPort(), bar.Items("tssStatus").Text)
        gate = New PG5Gateway With {.DisplayWindow = bar, .DisplayTelegrams = grid, .DriverTimeout = 1500, .GatewayTimeoutMS = 3500}
    End Sub

    <OneTimeTearDown>
    Public Sub StopLineAndGateway()
        ' Null-conditional, so a setup that failed part-way still tears down; the gateway and the
        ' port close before socat, which owns the ptys, is killed.
        gate?.ClosePG5()
        sim?.ClosePort()
        If socat IsNot Nothing AndAlso Not socat.HasExited Then socat.Kill()
        Environment.SetEnvironmentVariable("PCD_MBUS_4000", Nothing)
        PG5AddOn = False
        ChDir(startDir)
    End Sub

    <Test>
    Public Sub ReqUd2ThroughTheGatewayIsAnswered()
        Assert.IsTrue(gate.sendREQUD2(5, True, True), gate.ErrorText)
        Assert.AreEqual(Telegram, gate.RxBufferStr)
        Assert.AreEqual("Channel 1", Gateway.Channel.Name)
        Assert.AreEqual(2400, Gateway.Baudrate, "driver block word 4")
    End Sub

    <Test>
    Public Sub AddressWithoutMeterIsTerminatedWithoutResponse()
        ' Collects the Telegram column of every row whose Dir column is "Err"; it is a lambda so
        ' each call reads the rows as they are at that moment.
        Dim errors As Func(Of String()) = Function() grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) CStr(r.Cells(1).Value) = "Err").Select(Function(r) CStr(r.Cells(2).Value)).ToArray()
        Assert.IsFalse(gate.sendREQUD2(7, True, False))
        Assert.IsEmpty(errors(), "a scan logs no error row")
        ' Address 7 has no meter, so the long frame fails and adds exactly one Err row; the array
        ' compare also proves the request above added none.
        Assert.IsFalse(gate.sendLongFrame(&H53, 7, &H50))
        Assert.That(gate.RxBufferStr, Does.EndWith("Terminated without response !"))
        Assert.AreEqual({"Terminated without response !"}, errors())
    End Sub

    ' Only "s.mbus.chanN.gatewaydb" lines with four fields are channels; N must be a driver's channel.
    <Test>
    Public Sub ChannelSymbolsAreReadFromTheProject()
        ' getChannelSymbol fills the global Gateway's channels, so a fresh one is used here and
        ' the setup's one is restored in Finally, along with SettingsFile.
        Dim saved As MBus_Gateway = Gateway
        Try
            Gateway = New MBus_Gateway
            ' Of the three lines only the third counts: channels.Count is 1, the channel is named
            ' from digit 3, and its DB address is the last field, 4003.
            Assert.IsTrue(New SAIA_PG5().getChannelSymbol(Project("A", "s.mbus.chan3.baudrate DB - 4010", "s.mbus.chan4.gatewaydb 4004", "s.mbus.chan3.gatewaydb DB - 4003")), PCD.ErrMsg)
            Assert.AreEqual(1, Gateway.channels.Count)
            Assert.AreEqual("Channel 3", Gateway.Channel.Name)
            Assert.AreEqual("4003", Gateway.Channel.DBAddress)
            Assert.IsFalse(New SAIA_PG5().getChannelSymbol(Project("B", "s.mbus.chan9.gatewaydb DB - 4009")))
            Assert.That(PCD.ErrMsg, Does.StartWith("Invalid Channel symbol num (9)"))
            ' A channel and an IP channel with the same digit are two channels.
            SettingsFile = Project("D", "s.mbus.chan3.gatewaydb DB - 4003", "s.mbus.chanip3.gatewaydb DB - 4103")
            Assert.IsTrue(getChannelsSymbol(), PCD.ErrMsg)
            Assert.AreEqual(2, Gateway.channels.Count)
        Finally
            Gateway = saved
            SettingsFile = dir & "/NGMScan.ngms"
        End Try
    End Sub

    ' A project folder with these _System.sy5 lines; its settings file's path.
    Private Function Project(name As String, ParamArray lines As String()) As String
        ' A folder per name keeps the projects apart; the settings file is not created, only its
        ' path is returned.
        Dim folder As String = Path.Combine(dir, name)
        Directory.CreateDirectory(folder)
        File.WriteAllLines(folder & "/_System.sy5", lines)
        Return folder & "/NGMScan.ngms"
    End Function

End Class
