Imports System.IO

''' <summary>
''' Simulator window: the meters of a data file answer as M-Bus slaves on a COM port through
''' CommManager, which shows each request and answer in the telegram log.
''' </summary>
Public Class frmSimulator

    Private Simulator As MBus_Scanner
    Private simuNum As Integer
    Private myTab As TabPage
    Private mBusCTRL As New MBUSRACX4CTRLLib.MBusRacX4
    ''' <summary>
    ''' One MBusRecord per value, as frmScanner keeps them; the first value of each telegram holds
    ''' its bytes, which CommManager sends.
    ''' </summary>
    Private Records As New Collection
    Private Comm As New CommManager

    Friend Sub New(ByVal Simu As MBus_Scanner, ByVal sTabIndex As Integer)
        Try
            Me.Location = Simu.Window.Location
            Me.Size = Simu.Window.Size

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            Simulator = Simu
            ' The slot in Simulators() is the number of the name, "Simulator_1" is slot 1.
            simuNum = Val(Simu.Name.Replace("Simulator_", ""))
            myTab = AppMain.tbcMain.TabPages(sTabIndex)
            Me.Name = Simu.Name

            mBusCTRL.OPTAutoREQUD1 = 0
            mBusCTRL.LNGLanguage = 0
            mBusCTRL.OPTMessagesOn = 1
            mBusCTRL.OPTOnlyVIFUnitsWithoutMultiplier = 0

            If Simulator.Port.COM > 0 Then nudCOM.Value = Simulator.Port.COM
            cmbBaudrate.SelectedItem = CStr(Simulator.Port.Baudrate)
            If cmbBaudrate.SelectedIndex < 0 Then cmbBaudrate.SelectedItem = "2400"

            Comm.Counters = Records
            Comm.DisplayWindow = ssSimulator
            Comm.DisplayTelegrams = dgvTelegrams
            Comm.CurrentTransmissionType = CommManager.TransmissionType.Hex

            loadSimulatorFile(Simulator.File)
            setPortView()
        Catch ex As Exception
            MsgBox("Open new Simulator Window Failed : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the meters of a data file the way frmScanner.loadScanFile does: each telegram's bytes
    ''' are decoded by the M-Bus control and give one MBusRecord per value.
    ''' </summary>
    Private Sub loadSimulatorFile(ByVal sFile As String)
        Dim iScans, iTel, iMaxTel, iv As Integer
        Dim devInd As Integer = 0
        Dim sSection, sItem, DevName, CommentLines As String
        Dim Rec As MBusRecord
        Try
            Records.Clear()
            dgvMeters.Rows.Clear()
            If Not File.Exists(sFile) Then Return

            For iScans = 1 To Val(ReadIniFile(sFile, "Devices", "Scan", ""))
                iMaxTel = Convert.ToInt32(ReadIniFile(sFile, "Scan_" & iScans, "Telegrams", ""))
                CommentLines = ReadIniFile(sFile, "Scan_" & iScans, "Comments", "").Replace("~", Environment.NewLine)
                DevName = ReadIniFile(sFile, "Scan_" & iScans, "Name", "")
                For iTel = 1 To iMaxTel
                    sSection = "Scan_" & iScans & "Tel_" & iTel
                    mBusCTRL.APPInterpretTelegramHex(ReadIniFile(sFile, sSection, "Bytes", "").Replace(" ", "").Trim)
                    If mBusCTRL.APPReceiveTest = 3 Then
                        For iv = 1 To mBusCTRL.APPDataRecordNumber
                            sItem = ReadIniFile(sFile, sSection, "V" & iv & "_Selection", "")
                            If sItem.Length = 0 Then sItem = "-1"
                            Rec = New MBusRecord(devInd, Records.Count, iv, iTel, iMaxTel, CommentLines, sItem, mBusCTRL)
                            sItem = ReadIniFile(sFile, sSection, "V" & iv & "_Name", "")
                            If sItem.Length > 0 Then Rec.Name = sItem
                            If DevName.Length > 0 Then Rec.DeviceName = DevName
                            Records.Add(Rec, Rec.DataKey)
                        Next
                        devInd += 1
                        dgvMeters.Rows.Add(mBusCTRL.APPAField, mBusCTRL.APPDeviceID.ToString("X"), mBusCTRL.APPManufacturerIDAsc, mBusCTRL.APPMediumAsc, iTel & " / " & iMaxTel, mBusCTRL.APPDataRecordNumber)
                        tssStatus.Text = "Loaded " & devInd & " telegrams"
                    Else
                        tssStatus.Text = "M-Bus Load Scan Error : telegram " & sSection & ", error " & mBusCTRL.APPReceiveError
                    End If
                Next iTel
            Next iScans
        Catch ex As Exception
            MsgBox("loadSimulatorFile Error : " & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub btnStartStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStartStop.Click
        Try
            If Comm.IsOpen Then
                Comm.ClosePort()
            Else
                Simulator.Port.COM = nudCOM.Value
                Simulator.Port.Name = "COM" & Simulator.Port.COM
                Simulator.Port.Baudrate = Val(cmbBaudrate.Text)
                Simulators(simuNum) = Simulator
                Comm.PortName = Simulator.Port.Name
                Comm.BaudRate = Simulator.Port.Baudrate
                Comm.OpenPort()
            End If
            setPortView()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "btnStartStop_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub setPortView()
        btnStartStop.Text = If(Comm.IsOpen, "Stop", "Start")
        nudCOM.Enabled = Not Comm.IsOpen
        cmbBaudrate.Enabled = Not Comm.IsOpen
        Me.Text = "M-Bus Simulator"
        If Simulator.File <> "" Then Me.Text &= " File : " & Path.GetFileName(Simulator.File)
        If Comm.IsOpen Then Me.Text &= " on " & Simulator.Port.Name
        myTab.Text = Me.Text
    End Sub

    Friend Function SaveSimulatorFile(ByVal PromptForFileName As Boolean) As Boolean
        Try
            Dim sNewFile As String = Simulator.File
            If sNewFile = "" Or PromptForFileName Then
                Dim SaveFileDialog1 As New SaveFileDialog
                SaveFileDialog1.Title = "Save NG-MScan2 File As..."
                SaveFileDialog1.InitialDirectory = SaveDir
                SaveFileDialog1.FileName = "New Simulation"
                SaveFileDialog1.DefaultExt = DataFileExt
                SaveFileDialog1.AddExtension = True
                SaveFileDialog1.Filter = "NG-MScan2 data file (*." & DataFileExt & ") |*." & DataFileExt & ""
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Return False
                sNewFile = SaveFileDialog1.FileName
            End If

            If Not SaveDataFile(sNewFile) Then Return False
            Simulator.File = sNewFile
            Simulators(simuNum) = Simulator
            setPortView()
            tssStatus.Text = "Simulator file saved"
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SaveSimulatorFile error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the data file in the format of frmScanner.SaveDataFile (read back by loadScanFile).
    ''' A simulator has no device list, gateway or scan options; loadScanFile's defaults stand in for
    ''' the keys left out.
    ''' </summary>
    Private Function SaveDataFile(ByVal sFileName As String) As Boolean
        Dim Writer As New StreamWriter(sFileName, False, System.Text.Encoding.Default)
        Dim nbTel As Integer = 0
        Try
            SaveDir = Path.GetDirectoryName(sFileName)
            Writer.WriteLine(";;**********************************************************************")
            Writer.WriteLine(";;* NG-MSCan2 data file                                                *")
            Writer.WriteLine(";;**********************************************************************")
            Writer.WriteLine(";;Do not edit this file manually !")
            Writer.WriteLine("")
            Writer.WriteLine("[Application]")
            Writer.WriteLine("Name=" & Application.ProductName)
            Writer.WriteLine("Version=" & String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build))
            Writer.WriteLine("FileVersion=" & FileVersion)
            Writer.WriteLine("FileType=Scanner/Viewer")
            Writer.WriteLine("TimeStamp=" & Format(Now, "dd.MM.yyyy HH:mm:ss"))
            Writer.WriteLine("PG5User=" & PG5User)
            Writer.WriteLine("PG5Version=" & sPG5Version)
            Writer.WriteLine("")
            Writer.WriteLine("[Settings]")
            Writer.WriteLine("COM=" & Simulator.Port.COM)
            Writer.WriteLine("Baudrate=" & Simulator.Port.Baudrate)
            Writer.WriteLine("Timeout=" & Simulator.Port.Timeout)
            Writer.WriteLine("ConnectionType=" & Simulator.ConnectionType)
            Writer.WriteLine("")
            Writer.WriteLine("[Devices]")
            Writer.WriteLine("List=0")
            Writer.WriteLine("Scan=0")
            Writer.WriteLine("")

            nbTel = frmScanner.WriteRecords(Writer, Records)
            AppMain.WriteLastOpenFile(sFileName, WindowType.Simulator)
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SaveDataFile error: " & ex.Message, "")
            Return False
        Finally
            Writer.Close()
            WriteIniFile(sFileName, "Devices", "Scan", nbTel)
        End Try
    End Function

    Private Sub tsmSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmSave.Click
        SaveSimulatorFile(False)
    End Sub

    Private Sub tsmSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmSaveAs.Click
        SaveSimulatorFile(True)
    End Sub

    Private Sub tsmClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmClose.Click
        Try
            Me.Close()
            AppMain.tbcMain.TabPages.Remove(myTab)
            AppMain.iTabPages -= 1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmSimulator_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Comm.ClosePort()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmSimulator_FormClosing error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub frmSimulator_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        AppMain.closeChildren(WindowType.Simulator)
    End Sub

End Class
