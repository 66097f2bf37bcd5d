Imports VIBlend.WinForms.DataGridView

' The data file jobs as a user runs them: AppMain's File menu and a viewer's own menus, their file
' dialogs filled in and each new window's licence message clicked away.
<TestFixture>
Public Class FileJobTests
    Inherits FileWorkplace

    ' A meter named and commented in a viewer, saved with AppMain's File > Save As,
    ' the file opened again from the recent list as a viewer.
    <Test>
    Public Sub SavedFileReopensAsViewerWithNameAndComments()
        Dim v As frmScanner = Open(main.OpenAsReaderToolStripMenuItem, "a.ngmd")
        Dim rows As Hierarchy = GridOf(v).RowsHierarchy
        rows.SelectItem(rows.Items(0))
        v.txbDeviceName.Text = "Boiler"
        v.txbDeviceComments.Text = "line 1" & Environment.NewLine & "line 2"
        Raise(v.txbDeviceComments, "OnLeave")
        Using UiSupport.Answer("Save NG-MScan2 File As", "Save", Sub(f) FileBox(f).Text = dir & "/b.ngmd")
            main.mnuSaveAs.PerformClick()
        End Using
        Assert.AreEqual({"1: b.ngmd", "2: a.ngmd"}, {main.RecentViewer01.Text, main.RecentViewer02.Text})
        main.RecentViewer01.PerformClick()
        v = Last()
        Assert.AreEqual("M-Bus Viewer File : b.ngmd", v.Parent.Text)
        rows = GridOf(v).RowsHierarchy
        Assert.AreEqual(2, rows.Items.Count)
        rows.SelectItem(rows.Items(0))
        Raise(GridOf(v), "OnClick")
        Assert.AreEqual({"Boiler", "line 1" & Environment.NewLine & "line 2"}, {v.txbDeviceName.Text, v.txbDeviceComments.Text})
        ' A file that can no longer be written: the viewer's File > Save says so.
        File.Delete(dir & "/b.ngmd")
        Directory.CreateDirectory(dir & "/b.ngmd")
        v.tsmScanMenuSave.PerformClick()
        Assert.AreEqual("Failed to save Scanner file !", v.tssScannerStatus.Text)
    End Sub

    ' Into a new viewer, Import > From File of an NG-MScan 2 data file (its meters ticked in
    ' frmImports, comments kept) and of an M-Bus Scanner export (meter 3), and Import > Telegram of
    ' a pasted body with the header added.
    <Test>
    Public Sub ImportsFromFileAndTelegram()
        main.mnuNewViewer.PerformClick()
        Dim v As frmScanner = Last()
        File.WriteAllText(dir & "/export.txt", String.Join(vbCrLf, "[Application]", "Name=M-Bus Scanner", "[Counter]", "Address=3", "Telegram=1", "[DataHeader]", "Identification=12345678",
            "[Telegram1]", "Bytes=682D2D6808037278563412430401042A0000000406393000000C137856341212598F19026C0F334406102700001F0102031616", ""))
        For Each name As String In {"a.ngmd", "export.txt"}
            Using pick = UiSupport.Answer("Imports M-Bus Counter", "Open", Sub(f) FileBox(f).Text = dir & "/" & name), tick = UiSupport.Answer("Imports Counter from", "OK")
                v.FromFileToolStripMenuItem.PerformClick()
            End Using
        Next
        Using UiSupport.Answer("Imports Counter Telegram", "OK", Sub(f)
                                                                     CType(f, frmImports).txbImportTelegram.Text = T5.Substring(8, T5.Length - 12)
                                                                     CType(f, frmImports).ckbAddHeader.Checked = True
                                                                 End Sub)
            v.TelegramToolStripMenuItem.PerformClick()
        End Using
        Dim rows As Hierarchy = GridOf(v).RowsHierarchy
        Assert.AreEqual({"1", "2", "3", "5"}, rows.Items.Select(Function(g) g.Caption.Split(" "c)(2)))
        Assert.AreEqual({2, 3, 6, 6}, rows.Items.Select(Function(g) g.Items.Count))
        Assert.AreEqual("12345", rows.Items(3).Items(0).Cells(10).Value)
        rows.SelectItem(rows.Items(0))
        Raise(GridOf(v), "OnClick")
        Assert.AreEqual("cellar", v.txbDeviceComments.Text)
    End Sub

    ' Export > To CSV File, a line per value.
    <Test>
    Public Sub ExportsValuesToCsv()
        Dim v As frmScanner = Open(main.OpenAsReaderToolStripMenuItem, "a.ngmd")
        Using UiSupport.Answer("Export M-Bus data", "Save", Sub(f) FileBox(f).Text = dir & "/v.csv")
            v.ToCSVFileToolStripMenuItem.PerformClick()
        End Using
        Dim lines As String() = File.ReadAllLines(dir & "/v.csv")
        Assert.AreEqual(6, lines.Length)
        Assert.AreEqual("ID;Address;Manufacturer;Medium;Tariff;Unit;Storage;Function;Value;Value Information;BIF", lines(0))
        Assert.AreEqual("12345678;1;ABC;Water;0;0;0;OK (0);12345;Volume [10^-3 m³];04 13 39 30 00 00", lines(1))
        Assert.That(lines(5), Does.StartWith("87654321;2;ABC;Heat (outlet);0;0;0;OK (0);100000;"))
    End Sub

    ' The value grid's Show Details on a meter's row, then on a value's row.
    <Test>
    Public Sub ShowsMeterAndValueDetails()
        Dim v As frmScanner = Open(main.OpenAsReaderToolStripMenuItem, "a.ngmd")
        Dim rows As Hierarchy = GridOf(v).RowsHierarchy
        rows.SelectItem(rows.Items(1))
        v.cmsShowGridDetails.PerformClick()
        rows.ClearSelection()
        rows.SelectItem(rows.Items(0).Items(0))
        v.cmsShowGridDetails.PerformClick()
        Dim texts As String() = Application.OpenForms.OfType(Of frmShowValueDetails).Select(Function(f) f.txbValueDetails.Text).ToArray()
        Assert.That(texts(0), Does.Contain("Address= 2" & vbNewLine & "ID=87654321" & vbNewLine).And.Contain("Telegrams=2"))
        Assert.That(texts(1), Does.StartWith("DataHex= 04 13 39 30 00 00").And.Contain("Value= 12345" & vbNewLine))
        Assert.That(Application.OpenForms.OfType(Of frmShowValueDetails).Last().lblDetails.Text, Does.Contain(" from ID 12345678 "))
    End Sub

    ' AppMain's File > Save on a simulator tab writes its file again through
    ' frmSimulator.SaveSimulatorFile.
    <Test>
    Public Sub SimulatorSavesItsFile()
        Open(main.OpenAsSimulatorToolStripMenuItem, "a.ngmd")
        main.mnuSave.PerformClick()
        Assert.That(File.ReadAllText(dir & "/a.ngmd"), Does.Contain("Comments=cellar").And.Contain("Bytes=" & T2b).And.Contain("V1_Value=100000"))
    End Sub

End Class

' A folder of its own for the settings, the recent list and the data files (a.ngmd holds two
' meters), AppMain as the program joins it, and what a test opened closed again.
Public MustInherit Class FileWorkplace

    ' Meter 1 (address 1, ID 12345678, water) has one telegram, meter 2 (address 2, ID 87654321,
    ' heat) two, the first ending with the 1F record; meter 5 is the one of MBusRecordTests.
    Const T1 As String = "68 19 19 68 08 01 72 78 56 34 12 43 04 01 07 10 00 00 00 04 13 39 30 00 00 02 5A D2 00 9C 16"
    Const T2a As String = "68 16 16 68 08 02 72 21 43 65 87 43 04 01 04 20 00 00 00 04 06 10 27 00 00 1F 98 16"
    Protected Const T2b As String = "68 15 15 68 08 02 72 21 43 65 87 43 04 01 04 21 00 00 00 04 13 A0 86 01 00 77 16"
    Protected Const T5 As String = "682D2D6808057278563412430401042A0000000406393000000C137856341212598F19026C0F334406102700001F0102031816"

    Protected ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "NGMScanFiles")
    Protected main As AppMain
    Private tabs As Integer
    Private licence As Timer
    Private saved As Object()

    <SetUp>
    Public Sub OpenWorkplace()
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        saved = {SettingsFile, BaseSettingsFile, RecentFiles, SaveDir, ImportsDir}
        LogFileModule.setLogFile(dir & "/MBusLog.txt", dir & "/MBusLog.bac")
        SettingsFile = dir & "/NGMScan.ngms"
        BaseSettingsFile = dir & "/Settings.ngmb"
        File.WriteAllText(BaseSettingsFile, "[RecentFiles]" & vbCrLf)
        RecentFiles = Enumerable.Range(1, 10).ToDictionary(Function(i) i, Function(i) "")
        SaveDir = dir
        ImportsDir = dir
        If Gateway Is Nothing Then Gateway = New MBus_Gateway   ' made by the start
        DataFile("a.ngmd", "Views=111")
        main = Global.NG_MScan.My.MyProject.Forms.AppMain
        tabs = main.tbcMain.TabPages.Count
        licence = UiSupport.Answer("NGMScan")
    End Sub

    <TearDown>
    Public Sub CloseWorkplace()
        licence.Dispose()
        For Each f As Form In Application.OpenForms.OfType(Of frmShowValueDetails).ToArray()
            f.Close()
        Next
        While main.tbcMain.TabPages.Count > tabs
            CType(main.tbcMain.TabPages(tabs).Controls(0), Form).Close()
            main.tbcMain.TabPages.RemoveAt(tabs)
            main.iTabPages -= 1
        End While
        SettingsFile = saved(0) : BaseSettingsFile = saved(1) : RecentFiles = saved(2) : SaveDir = saved(3) : ImportsDir = saved(4)
    End Sub

    ' Writes the data file of meters 1 and 2; the lines given go to its [Settings].
    Protected Sub DataFile(ByVal name As String, ParamArray settings As String())
        File.WriteAllText(dir & "/" & name, String.Join(vbCrLf, {"[Application]", "Name=NG-MScan 2", "[Settings]"}.Concat(settings).Concat({
            "[Devices]", "Scan=2", "[Scan_1]", "Address=1", "ID=12345678", "Telegrams=1", "Comments=cellar", "[Scan_1Tel_1]", "Bytes=" & T1,
            "[Scan_2]", "Address=2", "ID=87654321", "Telegrams=2", "[Scan_2Tel_1]", "Bytes=" & T2a, "[Scan_2Tel_2]", "Bytes=" & T2b, ""})))
    End Sub

    ' Clicks a menu item whose open dialog is answered with a file of the folder; returns the form
    ' of the newest tab.
    Protected Function Open(ByVal item As ToolStripItem, ByVal name As String) As Form
        Using UiSupport.Answer("Read M-Bus", "Open", Sub(f) FileBox(f).Text = dir & "/" & name)
            item.PerformClick()
        End Using
        Return Last()
    End Function

    Protected Function Last() As Form
        Return main.tbcMain.TabPages(main.tbcMain.TabPages.Count - 1).Controls(0)
    End Function

    ' The file name box of Mono's file dialog, its one editable combo box.
    Protected Shared Function FileBox(ByVal dialog As Control) As ComboBox
        Return dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
    End Function

    Protected Shared Function GridOf(ByVal parent As Control) As vDataGridView
        For Each c As Control In parent.Controls
            Dim g As vDataGridView = If(TryCast(c, vDataGridView), GridOf(c))
            If g IsNot Nothing Then Return g
        Next
        Return Nothing
    End Function

    ' Raises what a user's click on a control, or leaving it, raises.
    Protected Shared Sub Raise(ByVal c As Control, ByVal handler As String)
        GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

End Class
