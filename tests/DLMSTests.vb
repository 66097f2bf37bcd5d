Imports System.Diagnostics
Imports System.Threading

' The DLMS read through ClassDLMS, against the meter stand-in (bin/DLMSMeter.exe, address
' 12345678) on a pty pair: COM1 is the scanner's end, COM2 the meter's. Needs socat, and the
' serial-line stand-in preloaded (LD_PRELOAD=bin/libserialline.so) for SerialPort to open a pty.
<TestFixture>
Public Class DLMSTests

    Private oldDir As String
    Private procs As List(Of Process)
    Private events As List(Of String)
    Private dlms As ClassDLMS

    <SetUp>
    Public Sub StartMeter()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "DLMSTests")
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, "meter.txt"), {"/ABC5NGM-Meter", "0.0.0(12345678)", "1.8.0(001234.5*kWh)"})
        oldDir = Environment.CurrentDirectory
        procs = New List(Of Process)
        events = New List(Of String)
        Environment.CurrentDirectory = dir
        Start("socat", "pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=COM2")
        For i As Integer = 1 To 50
            If File.Exists("COM2") Then Exit For
            Thread.Sleep(100)
        Next
        ' The meter says "Ready" once it has its end of the pair open.
        Start("mono", """" & Path.Combine(TestContext.CurrentContext.TestDirectory, "DLMSMeter.exe") & """ COM2 meter.txt 12345678").StandardOutput.ReadLine()
        dlms = New ClassDLMS(1, True, 300)
        AddHandler dlms.ReceivedVals, Sub(s, e) events.Add(e.Type & " " & e.Data)
        dlms.OpenPort()
    End Sub

    <TearDown>
    Public Sub StopMeter()
        dlms.ClosePort()
        For i As Integer = procs.Count - 1 To 0 Step -1
            If Not procs(i).HasExited Then procs(i).Kill()
            procs(i).WaitForExit()
        Next
        Environment.CurrentDirectory = oldDir
    End Sub

    Private Function Start(ByVal exe As String, ByVal args As String) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        procs.Add(p)
        Return p
    End Function

    <Test>
    Public Sub ReadoutGivesIdentificationAndDataLines()
        dlms.GetDLMSData("/?12345678!" & vbCrLf)
        While dlms.InUse AndAlso dlms.RemainingTime > 0
            Thread.Sleep(50)
        End While
        Assert.IsFalse(dlms.InUse)
        ' Request 5 (DLMS TX), then each line 4 (DLMS RX); a BCC error would add a 1.
        Assert.AreEqual({"5 /?12345678!", "4 /ABC5NGM-Meter", "4 0.0.0(12345678)", "4 1.8.0(001234.5*kWh)", "4 !"}, events.ToArray())
    End Sub

    <Test>
    Public Sub SilentMeterRunsIntoTheTimeout()
        dlms.Timeout = 1000
        dlms.GetDLMSData("/?99!" & vbCrLf)
        Thread.Sleep(1300)
        Assert.IsTrue(dlms.InUse)
        Assert.Less(dlms.RemainingTime, 0)
        dlms.endTransmission()
        Assert.IsFalse(dlms.InUse)
        Assert.AreEqual({"5 /?99!"}, events.ToArray())
    End Sub

End Class
