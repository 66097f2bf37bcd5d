Imports System.Reflection

' The rules under the file jobs: the views digits of a data file, the recent list, and the PG5
' version read from the start's PG5= argument.
<TestFixture>
Public Class RuleTests
    Inherits FileWorkplace

    ' Views holds the Window menu: the hundreds digit the communication window, the tens the
    ' device comments. A viewer takes them from each file it opens and saves them back.
    <Test>
    Public Sub ViewsDigitsSetTheWindowMenuAndAreSaved()
        DataFile("v101.ngmd", "Views=101")
        DataFile("v11.ngmd", "Views=11")
        DataFile("v1.ngmd", "Views=1")
        Dim v As frmScanner = Open(main.OpenAsReaderToolStripMenuItem, "v101.ngmd")
        Assert.AreEqual({True, False, True}, {v.tsmCommunicationWindow.Checked, v.tsmDevicesComments.Checked, v.SplitCountainerDevices.Panel1Collapsed})
        Open(v.tsmScanMenuOpenFile, "v11.ngmd")
        Assert.AreEqual({False, True, False}, {v.tsmCommunicationWindow.Checked, v.tsmDevicesComments.Checked, v.SplitCountainerDevices.Panel1Collapsed})
        Open(v.tsmScanMenuOpenFile, "v1.ngmd")
        Assert.AreEqual({False, False, True}, {v.tsmCommunicationWindow.Checked, v.tsmDevicesComments.Checked, v.SplitCountainerDevices.Panel1Collapsed})
        v.tsmDevicesComments.PerformClick()
        v.tsmScanMenuSave.PerformClick()
        Assert.AreEqual("11", LogFileModule.ReadIniFile(dir & "/v1.ngmd", "Settings", "Views"))
    End Sub

    ' Ten files at most, the newest first: the eleventh drops the oldest, and a file already
    ' listed keeps its slot; the base settings file and both recent menus follow.
    <Test>
    Public Sub RecentListKeepsTheTenNewest()
        Dim names As String() = Enumerable.Range(1, 11).Select(Function(i) dir & "/f" & i & ".ngmd").ToArray()
        For Each name As String In names.Concat({names(5)})
            File.WriteAllText(name, "")
            main.WriteLastOpenFile(name, WindowType.Viewer)
        Next
        Assert.AreEqual(names.Skip(1).Reverse(), Enumerable.Range(1, 10).Select(Function(i) RecentFiles(i)))
        Assert.AreEqual({names(10), names(1)}, {LogFileModule.ReadIniFile(BaseSettingsFile, "RecentFiles", "File01"), LogFileModule.ReadIniFile(BaseSettingsFile, "RecentFiles", "File10")})
        Assert.AreEqual({"1: f11.ngmd", "10: f2.ngmd", "5: f7.ngmd"}, {main.RecentViewer01.Text, main.RecentViewer10.Text, main.RecentAsSimulator05.Text})
    End Sub

    ' setFiles reads PG5=nnnnn: the version text, and the folder of PG5Global.ini, whose AppsDir
    ' it takes: below 21266 Saia-Burgess\PG5_nn, below 22000 SBC\PG5_nn, below 23000
    ' SBC\PG5 Vx.y.zxx under Public, from 23000 on that folder under the user profile. Fewer than
    ' five digits are no version.
    <Test>
    Public Sub PG5ArgumentGivesVersionAndFolder()
        Dim args As PropertyInfo = GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim home As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
        Dim hadSBC As Boolean = Directory.Exists(home & "/SBC")
        Dim keep As MBus_Gateway = Gateway
        File.WriteAllText(SettingsFile, "[NG-MScan]" & vbCrLf & "SaveDir=" & dir & vbCrLf)
        Environment.SetEnvironmentVariable("Public", dir)
        Try
            For Each c As String() In {({"PG5=21265", dir & "/Saia-Burgess/PG5_21", "2.1.265"}), ({"PG5=21266", dir & "/SBC/PG5_21", "2.1.266"}),
                                      ({"PG5=22105", dir & "/SBC/PG5 V2.2.1xx", "2.2.105"}), ({"PG5=23012", home & "/SBC/PG5 V2.3.0xx", "2.3.012"}),
                                      ({"PG5=2210", dir & "/Saia-Burgess/PG5_21", ""})}
                Directory.CreateDirectory(c(1) & "/LocalDir")
                File.WriteAllText(c(1) & "/LocalDir/PG5Global.ini", "[Global]" & vbCrLf & "AppsDir=" & c(0) & vbCrLf)
                args.SetValue(Global.NG_MScan.My.MyProject.Application, New ObjectModel.ReadOnlyCollection(Of String)({c(0), SettingsFile}))
                Using start As New AppMain
                    start.Show()
                End Using
                Directory.Delete(c(1), True)
                Assert.AreEqual({c(0), c(2), c(0).Substring(4, 2), "True"}, {PG5AppsDir, sPG5Version, PG5MainVers, CStr(PG5AddOn)}, c(0))
            Next
        Finally
            args.SetValue(Global.NG_MScan.My.MyProject.Application, Nothing)
            Environment.SetEnvironmentVariable("Public", Nothing)
            If Not hadSBC AndAlso Directory.Exists(home & "/SBC") Then Directory.Delete(home & "/SBC", True)
            PG5AddOn = False
            Gateway = keep
        End Try
    End Sub

End Class
