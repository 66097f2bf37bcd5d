<TestFixture>
Public Class SettingsTests

    ' The start job keeps its settings in an INI file through LogFileModule and the kernel32 stand-in.
    <Test>
    Public Sub SettingsAreWrittenAndReadBack()
        Dim ini As String = Path.Combine(Path.GetTempPath(), "NGMScanSettings.ngms")
        File.Delete(ini)
        LogFileModule.WriteIniFile(ini, "Scanner_1", "COMPort", "3")
        LogFileModule.WriteIniFile(ini, "Main", "Scanners", "1")
        LogFileModule.WriteIniFile(ini, "scanner_1", "comport", "4")
        Assert.AreEqual("4", LogFileModule.ReadIniFile(ini, "SCANNER_1", "COMPort"))
        Assert.AreEqual("1", LogFileModule.ReadIniFile(ini, "Main", "Scanners"))
        ' A missing key gives its default, which is written back.
        Assert.AreEqual("9600", LogFileModule.ReadIniFile(ini, "Scanner_1", "Baudrate", "9600"))
        Assert.That(File.ReadAllText(ini), Does.Contain("Baudrate=9600"))
        Assert.AreEqual("", LogFileModule.ReadIniFile(ini, "Scanner_1", "Missing"))
    End Sub

End Class
