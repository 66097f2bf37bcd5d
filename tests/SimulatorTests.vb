Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Needs the socat tool on the test host, because the simulator is driven through a real pair of
''' linked serial ptys rather than a mocked port.
''' </summary>
<TestFixture>
Public Class SimulatorTests

    ' Meter 1 (address 1, ID 12345678) has one telegram, meter 2 (address 2, ID 87654321) two:
    ' the first ends with the 1F record.
    Const T1 As String = "68 19 19 68 08 01 72 78 56 34 12 43 04 01 07 10 00 00 00 04 13 39 30 00 00 02 5A D2 00 9C 16"
    Const T2a As String = "68 16 16 68 08 02 72 21 43 65 87 43 04 01 04 20 00 00 00 04 06 10 27 00 00 1F 98 16"
    Const T2b As String = "68 15 15 68 08 02 72 21 43 65 87 43 04 01 04 21 00 00 00 04 13 A0 86 01 00 77 16"

    ' The simulator job: frmSimulator answers on COM9 of a pty pair, the test is the master on COM8.
    <Test>
    Public Sub SimulatorAnswersAsTheMetersOfItsFile()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "NGMScanSimu")
        Directory.CreateDirectory(dir)
        Dim oldDir As String = Environment.CurrentDirectory
        ' The working directory is switched so that simu.ngmd and the COM8/COM9 links can be used
        ' by relative path; the Finally block restores it.
        Environment.CurrentDirectory = dir
        LogFileModule.setLogFile(Path.Combine(dir, "MBusLog.txt"), Path.Combine(dir, "MBusLog.bac"))
        File.WriteAllText("simu.ngmd", String.Join(vbCrLf, "[Devices]", "Scan=2", "[Scan_1]", "Telegrams=1", "[Scan_1Tel_1]", "Bytes=" & T1,
            "[Scan_2]", "Telegrams=2", "[Scan_2Tel_1]", "Bytes=" & T2a, "[Scan_2Tel_2]", "Bytes=" & T2b, ""))
        Dim socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM8 pty,raw,echo=0,link=COM9") With {.WorkingDirectory = dir, .UseShellExecute = False})
        Try
            ' Waits until socat has created the COM9 link, since the simulator cannot open its
            ' port before the link exists.
            While Not File.Exists("COM9") : Thread.Sleep(50) : End While
            Dim simu As New MBus_Scanner With {.Name = "Simulator_1", .File = Path.Combine(dir, "simu.ngmd")}
            simu.Port.COM = 9
            simu.Port.Baudrate = 2400
            Dim main As AppMain = Global.NG_MScan.My.MyProject.Forms.AppMain
            main.tbcMain.TabPages.Add("Simulator_1")
            ' Passes the index of the tab just added to the main tab control.
            Dim form As New frmSimulator(simu, main.tbcMain.TabPages.Count - 1)
            form.Show()
            ' The simulator is started through its button, as a user would start it, before the
            ' master sends anything.
            form.btnStartStop.PerformClick()
            Using master As New SerialPort("COM8", 2400, Parity.Even, 8, StopBits.One)
                master.Open()
                ' The simulator keeps state between requests, so these asserts depend on their
                ' order: resets, chained telegrams and selections each change what the next
                ' request gets.
                Assert.AreEqual(T2a, Ask(master, "10 7B 02 7D 16"), "REQ_UD2 with no SND_NKE before")
                Assert.AreEqual("E5", Ask(master, "10 40 02 42 16"), "SND_NKE")
                Assert.AreEqual(T2a, Ask(master, "10 5B 02 5D 16"), "first telegram after SND_NKE")
                ' Meter 2's first telegram ends with the 1F record, so the next request returns
                ' its second telegram.
                Assert.AreEqual(T2b, Ask(master, "10 7B 02 7D 16"), "chained telegram")
                ' An empty string means no byte arrived within the half second.
                Assert.AreEqual("", Ask(master, "10 5B 05 60 16"), "no meter at 5")
                Assert.AreEqual(T1, Ask(master, "10 5B FE 59 16"), "254 answers as the first meter")
                Assert.AreEqual("E5", Ask(master, "68 0B 0B 68 53 FD 52 21 43 65 87 FF FF FF FF EE 16"), "Select 87654321")
                Assert.AreEqual(T2a, Ask(master, "10 7B FD 78 16"), "REQ_UD2 to the selected meter")
                Assert.AreEqual("E5", Ask(master, "68 0B 0B 68 53 FD 52 78 56 34 12 43 04 FF FF FB 16"), "Select 12345678 of manufacturer ABC")
                Assert.AreEqual(T1, Ask(master, "10 5B FD 58 16"), "REQ_UD2 to the meter selected with its manufacturer")
            End Using
            form.Close()
        Finally
            ' socat is killed even when an assert fails, so its ptys do not stay open for the next
            ' run.
            socat.Kill()
            Environment.CurrentDirectory = oldDir
        End Try
    End Sub

    ' Sends a frame and returns, in hex, all that comes back within half a second; the UI thread
    ' is kept pumping, since the simulator shows each telegram through the form before answering.
    Private Function Ask(ByVal port As SerialPort, ByVal frame As String) As String
        ' The frame text is space-separated hex, and each pair is parsed in base 16.
        Dim data As Byte() = frame.Split(" "c).Select(Function(h) Convert.ToByte(h, 16)).ToArray()
        Dim answer As String = ""
        port.Write(data, 0, data.Length)
        ' Reading lasts a fixed 500 ms rather than stopping at a frame's end, so any extra bytes
        ' are caught as well.
        Dim until As Date = Now.AddMilliseconds(500)
        While Now < until
            Application.DoEvents()
            While port.BytesToRead > 0
                ' Each byte is prefixed with a space, and Trim removes the leading one. For
                ' example, a lone E5 becomes " E5" and then "E5", and no bytes gives "".
                answer &= " " & port.ReadByte().ToString("X2")
            End While
            Thread.Sleep(5)
        End While
        Return answer.Trim()
    End Function

End Class
