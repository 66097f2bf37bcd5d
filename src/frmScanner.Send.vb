Imports System.IO

Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

#Region "   Scanner File    ------------------------------------------------------"

    ''' <summary>
    ''' Builds the previous-users prefix from the PG5User key in the [Application] section of the
    ''' given ini file and returns it as "a; b; " or, when more names exist than iMaxUser, as "a; b;
    ''' ... ;". Entries are split on ';', trimmed, and any "..." entry from an earlier result is
    ''' skipped. A missing file, iMaxUser below 1 or any exception returns "". Example with iMaxUser
    ''' 2 and "u1; u2; ...; u3": u1 and u2 are kept, u3 is only counted (n = 3), so the result is
    ''' "u1; u2; ... ;".
    ''' </summary>
    Public Function GetPrevPG5Users(ByVal sFileName As String, ByVal iMaxUser As Integer) As String
        Dim sRetVal As String = ""
        Dim sLine As String = ""
        Dim aText() As String
        Dim n As Integer = 0

        Try
            ' Without the file nothing is read and the empty string is returned.
            If IO.File.Exists(sFileName) Then
                sLine = ReadIniFile(sFileName, "Application", "PG5User", "")

                ' An empty key still yields one empty entry. It is counted in n, but sRetVal stays
                ' empty, so the block below is skipped and "" is returned.
                aText = sLine.Split(";")
                ' Negative limits are treated as 0, so only a positive limit produces output.
                If iMaxUser < 1 Then iMaxUser = 0
                If iMaxUser > 0 Then
                    n = 0

                    For Each msg As String In aText
                        If String.Compare(msg.Trim, "...", True) = 0 Then
                            ' do nothing
                        Else
                            ' n counts every non-"..." entry, including those past the limit, so
                            ' after the loop n can exceed iMaxUser. That excess is what selects
                            ' the "... ;" suffix below.
                            If n < 1 Then
                                sRetVal = msg.Trim
                            ElseIf n < iMaxUser Then
                                sRetVal = sRetVal & "; " & msg.Trim
                            End If
                            ' The counter also advances for entries that are not appended, which
                            ' keeps the total for the overflow test.
                            n = n + 1
                        End If
                    Next

                    If sRetVal.Length > 0 Then
                        ' If the only kept name is the current PG5User (compared
                        ' case-insensitively), nothing is returned and n is reset so no separator
                        ' is added.
                        If String.Compare(sRetVal, PG5User, True) = 0 Then
                            sRetVal = ""
                            n = 0
                        ElseIf sRetVal.EndsWith("; " & PG5User) Then
                            sRetVal = sRetVal.Substring(0, sRetVal.Length - (PG5User.Length + 2))
                            n = n - 1
                        End If

                        ' A result that fits within the limit gets a trailing "; ", ready for
                        ' another name to be appended by the caller. An overflow gets the "... ;"
                        ' marker, which later calls skip when they re-read the list.
                        If n < 1 Then
                            ' do nothing
                        ElseIf n <= iMaxUser Then
                            sRetVal = sRetVal & "; "
                        Else
                            sRetVal = sRetVal & "; ... ;"
                        End If
                    End If

                End If
            End If

        Catch ex As System.Exception
        End Try

        ' All failures inside the Try are swallowed, so callers always get a string, possibly only
        ' partly built.
        Return sRetVal
    End Function

    ''' <summary>
    ''' Writes every entry of Records to a semicolon-separated text file and returns True on
    ''' success. On any write error it logs the message and returns False.
    ''' </summary>
    Private Function ExportToCSV(ByVal sFileName As String) As Boolean
        ' False overwrites an existing file. Encoding.Default is the system ANSI code page, not
        ' UTF-8.
        Dim sw As New StreamWriter(sFileName, False, System.Text.Encoding.Default)

        Try

            ' The header lists eleven columns, and the row below writes the same eleven fields in
            ' the same order.
            sw.WriteLine("ID;Address;Manufacturer;Medium;Tariff;Unit;Storage;Function;Value;Value Information;BIF")

            For Each xRec As MBusRecord In Records
                ' ID is written as uppercase hex without padding, e.g. 255 becomes "FF". The other
                ' fields are joined as they are.
                sw.WriteLine(xRec.ID.ToString("X") & ";" & xRec.Address & ";" & xRec.Manuf & ";" & xRec.Medium & ";" & xRec.Tarif & ";" & xRec.Unit & ";" & xRec.Storage & ";" & xRec.FunctTxt & ";" & xRec.Value & ";" & xRec.VIF & ";" & xRec.DataField)
            Next

            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExportToCSV error: " & ex.Message, "")
            Return False
        Finally
            ' The writer is closed in Finally, so the file handle is released on both the success
            ' and the error return.
            sw.Close()
        End Try
    End Function

    ''' <summary>
    ''' Lets the user pick a saved scan file, stores its path in Scanner.File, loads it into the
    ''' telegram view and renames the current main tab after it. Any exception is shown in a message
    ''' box.
    ''' </summary>
    Private Sub ScanMenuOpenFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmScanMenuOpenFile.Click
        Dim CDOpenScan As System.Windows.Forms.OpenFileDialog

        Try
            CDOpenScan = New System.Windows.Forms.OpenFileDialog
            CDOpenScan.Title = "Read M-Bus Belrarex File"
            CDOpenScan.FileName = ""
            CDOpenScan.ValidateNames = True
            CDOpenScan.DefaultExt = modDeclaration.DataFileExt
            CDOpenScan.Filter = "NG-MScan Data File (*." & modDeclaration.DataFileExt & ") |*." & modDeclaration.DataFileExt & "|All Files (*.*)|*.*"
            CDOpenScan.FilterIndex = 1
            CDOpenScan.CheckFileExists = True
            If CDOpenScan.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' Scanner.File is set before loading, and the same path is passed to loadScanFile
                ' and used for the tab caption.
                Scanner.File = CDOpenScan.FileName
                ' The telegram grid is set up first, and the chosen file is loaded after it.
                loadTelegramsGrid()
                loadScanFile(Scanner.File)
                ' Only the selected tab of the main tab control is renamed, using the file name
                ' without its folder.
                AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Viewer File: " & System.IO.Path.GetFileName(Scanner.File)
            End If

        Catch ex As Exception
            MsgBox("OpenDataFile Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region " Scanner Port Settings "

    ''' <summary>
    ''' Opens a fresh port settings form for the current Scanner. When the window is a scanner and
    ''' the form ends with OK, it persists the port and gateway settings to the settings file and
    ''' updates captions and the gateway channel.
    ''' </summary>
    Private Sub tsmScannerCOMPOrt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmScannerCOMPort.Click

        ' Any previous settings form is dropped, so each click works on a new instance, and its
        ' DialogResult below belongs to this click only.
        If Not IsNothing(comSettings) Then
            comSettings = Nothing
        End If

        comSettings = New frmCOMPort
        comSettings.newCOMSettings(Scanner)

        ' Settings are written only for scanner windows and only when the form returned OK;
        ' otherwise nothing is saved and captions stay unchanged.
        If Scanner.WinType = WindowType.Scanner Then
            ' newCOMSettings has already run at this point, so the form's DialogResult holds its
            ' outcome.
            If comSettings.DialogResult = DialogResult.OK Then

                WriteIniFile(SettingsFile, Scanner.Name, "COM", Scanner.Port.COM)
                WriteIniFile(SettingsFile, Scanner.Name, "Baudrate", Scanner.Port.Baudrate)

                ' The DLMS flag is stored as the text "1" or "0" rather than as a Boolean.
                If Scanner.Port.bDLMS Then
                    WriteIniFile(SettingsFile, Scanner.Name, "DLMS_ComPort", "1")
                Else
                    WriteIniFile(SettingsFile, Scanner.Name, "DLMS_ComPort", "0")
                End If

                WriteIniFile(SettingsFile, Scanner.Name, "Timeout", Scanner.Port.Timeout)

                WriteIniFile(SettingsFile, Scanner.Name, "Repetition", Scanner.Port.Repetition)
                WriteIniFile(SettingsFile, Scanner.Name, "RTS", Scanner.Port.RTS)
                WriteIniFile(SettingsFile, Scanner.Name, "DTR", Scanner.Port.DTR)
                WriteIniFile(SettingsFile, Scanner.Name, "ConnectionType", Scanner.ConnectionType)

                ' Gateway values go to a separate section named by Scanner.GatewayName, while the
                ' port values above go to the Scanner.Name section.
                WriteIniFile(SettingsFile, Scanner.GatewayName, "PG5", Scanner.PG5.Vers)
                WriteIniFile(SettingsFile, Scanner.GatewayName, "Timeout", Scanner.PG5.Timeout)
                WriteIniFile(SettingsFile, Scanner.GatewayName, "Repetition", Scanner.PG5.Repetition)
                WriteIniFile(SettingsFile, Scanner.GatewayName, "KeepAlive", Scanner.PG5.KeepAlive)

                ' The gateway view is refreshed after saving, before the captions are chosen from
                ' the connection type.
                setGatewayView()

                If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then
                    Me.Text = "M-Bus Scanner on " & Scanner.Port.Name
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Scanner on " & Scanner.Port.Name

                ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then
                    Me.Text = "M-Bus Scanner via PCD Gateway"
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Scanner via PCD Gateway"

                    ' The channel is switched only when a gateway object exists, its channel
                    ' number differs from the stored one, and it is connected.
                    If Not IsNothing(pg5Gate) Then
                        If Scanner.GateChanNum <> Gateway.Channel.Number Then
                            Scanner.GateChanNum = Gateway.Channel.Number

                            If pg5Gate.IsConnected Then
                                ' Timeout and repetition are applied to the gateway before the
                                ' channel change is requested.
                                setTimeoutAndRepet()

                                ' The gateway details are written to the settings file only when
                                ' changePG5Channel reports success. On failure the new channel
                                ' number remains only in Scanner.GateChanNum.
                                If pg5Gate.changePG5Channel Then
                                    lblGatewayStatus.ForeColor = Color.Red
                                    lblGatewayStatus.Tag = "PCD Gateway is Active"
                                    lblGatewayStatus.Text = lblGatewayStatus.Tag

                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "ChannelNum", Gateway.Channel.Number)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "ChannelType", Gateway.ChannelType)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "BufferVers", Gateway.BufferVers)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "DriverVers", Gateway.DriverVers)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "Baudrate", Gateway.Baudrate)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "Firmware", Gateway.Firmware)
                                    WriteIniFile(SettingsFile, Scanner.GatewayName, "Hardware", Gateway.Hardware)

                                End If
                            End If
                        End If
                    End If

                    ' Gateway info and status are refreshed on every PG5 confirmation, whether or
                    ' not the channel changed.
                    setGatewayInfos()
                    setGatewayStatus()

                Else
                    Me.Text = "M-Bus Scanner"
                End If
                ' Scanner is a copy: rewriteSettings writes the settings file from Scanners.
                Scanners(scanNum) = Scanner
            End If
        End If

    End Sub

#End Region

#Region " Scanner Send procedures "

    ''' <summary>
    ''' Sends one M-Bus request chosen by cmbSndFunction to a primary, broadcast or secondary
    ''' address. It validates the inputs, builds the C field, CI field and user data, and then sends
    ''' over COM through mBusCTRL or over the PCD gateway. Every exit, including each Exit Try,
    ''' passes through Finally, which logs the end and re-enables the button.
    ''' </summary>
    Private Sub btnSndData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSndData.Click
        Dim iAdd As Integer
        Dim iCiField As Integer
        Dim iCField As Integer
        Dim iAppData As Integer
        Dim sUserData As String = ""
        Dim bSecAdd As Boolean

        Dim bWaitResp As Boolean
        Dim oType As FrameTypes = FrameTypes.Unknown

        Dim sAdd As String
        Dim lSecAdd As Long

        Try

            ' DLMS scanning is refused before the button is disabled; Finally still runs and
            ' re-enables it.
            If Scanner.DLMSRequests Then
                MsgBox("Scanning the network using DLMS requests is not supported by NG-MScan." & vbNewLine & _
                       "Please use the tab 'Read Device' for reading a DLMS device.", _
                       MsgBoxStyle.Critical)
                Exit Try
            End If

            ' The button stays disabled during the blocking send, so the DoEvents calls in the
            ' wait loops cannot start a second send.
            btnSndData.Enabled = False
            lblResponse.Text = ""

            bSecAdd = False

            ' Address 254 is sent as a fixed primary address with a reply expected.
            If rbtSnd254.Checked Then
                iAdd = 254
                bWaitResp = True

            ElseIf rbtSnd255.Checked Then
                iAdd = 255
                ' 255 is the broadcast address. bWaitResp False means no reply is awaited, and the
                ' grid gets a note instead of a response.
                bWaitResp = False

            ElseIf rbtSndPriAdd.Checked Then
                bWaitResp = True
                ' -1 marks "no valid address yet", so empty or non-numeric text falls into the "No
                ' M-Bus Address" check.
                iAdd = -1

                If txbSndPriAdd.Text.Length Then
                    If IsNumeric(txbSndPriAdd.Text) Then
                        ' Val returns a Double that is rounded into the Integer, e.g. "12.7"
                        ' becomes 13. Valid primary addresses are 0 to 254.
                        iAdd = Val(txbSndPriAdd.Text)
                    End If
                End If

                If iAdd < 0 Then
                    Beep()
                    MsgBox("No M-Bus Address !", MsgBoxStyle.Exclamation)
                    Exit Try
                End If

                If iAdd > 254 Then
                    Beep()
                    MsgBox("Invalid M-Bus Address ! (max 254)", MsgBoxStyle.Exclamation)
                    Exit Try
                End If

            Else
                bWaitResp = True
                ' -1 again marks missing input for the range check below.
                lSecAdd = -1
                ' bSecAdd is set only on this secondary-address path. It makes the sends below go
                ' through a Select frame and then address 253, the M-Bus address of the currently
                ' selected slave.
                bSecAdd = True

                If txbSndSecAdd.Text.Length Then
                    ' Erase space because user inserted e.g. 80 40 39 10 
                    sAdd = txbSndSecAdd.Text.Trim.Replace(" ", "")

                    ' After spaces are removed, "80 40 39 10" becomes "80403910", which passes the
                    ' numeric test and gives 80403910.
                    If IsNumeric(sAdd) Then
                        lSecAdd = Val(sAdd)
                    End If
                End If

                ' The range 0 to 99999999 is eight decimal digits, matching the 8-character
                ' padding done when the Select frame is built. It also keeps the value within the
                ' Integer address parameter of the send functions.
                If lSecAdd < 0 Or lSecAdd > 99999999 Then
                    MsgBox("Invalid secondary M-Bus Address ! (0..99'999'999)", MsgBoxStyle.Exclamation)
                    Exit Try
                End If

            End If

            ' The log shows the secondary address or the primary address, together with the
            ' selected function index.
            If bSecAdd Then
                newLogEvent(LogTypes.INFO, "Send data to device started by user: Secundary Address " & lSecAdd & " (task " & cmbSndFunction.SelectedIndex & ")", "")
            Else
                newLogEvent(LogTypes.INFO, "Send data to device started by user: Primary Address " & iAdd & " (task " & cmbSndFunction.SelectedIndex & ")", "")
            End If

            ' Each function index fixes the frame type and, where needed, the C field, CI field
            ' and hex user data. Invalid input leaves through Exit Try before anything is sent.
            Select Case cmbSndFunction.SelectedIndex

                Case 0 ' NKE (SND_NKE)
                    oType = FrameTypes.NKE

                Case 1 ' Response User 1
                    iCField = 115
                    iCiField = 80
                    sUserData = txbSndUserData.Text

                    ' With no user data a control frame without data is sent; otherwise a long
                    ' frame is sent.
                    If sUserData.Length = 0 Then
                        oType = FrameTypes.Ctrl
                    Else
                        oType = FrameTypes.Long

                        ' Only one byte (two hex characters) of user data is sent: "5" becomes
                        ' "05", and "ABCD" is cut to "AB".
                        If sUserData.Length < 2 Then
                            ' Erweiterung des Bug #779
                            sUserData = "0" & sUserData
                        Else
                            sUserData = sUserData.Substring(0, 2)
                        End If
                    End If

                Case 2 ' Set Baudrate
                    Dim msgBoxA As MsgBoxResult

                    msgBoxA = MessageBox.Show("Warning! Changing the baudrate of the M-Bus device may put the device offline." & vbNewLine & vbNewLine & _
                            "Please note that not all devices support this telegram.", _
                            "NG-MScan2", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

                    ' MessageBox.Show returns a DialogResult, and its OK value equals
                    ' MsgBoxResult.Ok, so only OK continues and Cancel aborts without sending.
                    If Not msgBoxA = MsgBoxResult.Ok Then : Exit Try : End If

                    oType = FrameTypes.Long
                    iCField = 83
                    ' The CI field is offset by the selected baud-rate index, e.g. index 2 gives
                    ' 186.
                    iCiField = 184 + cmbSndBaudrate.SelectedIndex
                    sUserData = ""

                Case 3 ' Set Add
                    oType = FrameTypes.Long
                    iCField = 83
                    iCiField = 81
                    sUserData = "017A"
                    ' Val of non-numeric text is 0, which the 1..250 check rejects.
                    iAppData = Val(txbSndUserData.Text.Trim)

                    If iAppData < 1 Or iAppData > 250 Then
                        Beep()
                        MsgBox("Invalid M-Bus Address !", MsgBoxStyle.Exclamation)
                        Exit Try
                    End If

                    ' The new address is appended as two hex digits, e.g. 17 gives "017A11".
                    sUserData = sUserData & iAppData.ToString("X2")

                Case 4 ' Send User 2
                    oType = FrameTypes.Long
                    iCField = 115
                    iCiField = 81
                    ' The text is uppercased and stripped of spaces, so "0a 1b" becomes "0A1B". At
                    ' least two characters are required.
                    sUserData = txbSndUserData.Text.ToUpper.Replace(" ", "")

                    If sUserData.Length < 2 Then
                        Beep()
                        MsgBox("Invalid User Data !", MsgBoxStyle.Exclamation)
                        Exit Try
                    End If

                    ' An odd length gets a leading zero so the data forms whole bytes: "ABC"
                    ' becomes "0ABC".
                    If (sUserData.Length Mod 2) Then
                        sUserData = "0" & sUserData
                    End If

                Case 5
                    oType = FrameTypes.REQ_UD2
                Case Else
                    MsgBox("Invalid Function selection !", MsgBoxStyle.Critical)
                    Exit Try
            End Select

            ' The COM path sends through mBusCTRL and the PG5 path through the gateway. Both
            ' follow the same rule: for a secondary address, a Select frame is sent first with a
            ' reply awaited, and the real frame goes to 253 only if that Select returns True.
            If Scanner.ConnectionType = modDeclaration.ConnectionType.COM Then

                setCOMPort()
                newLogEvent(LogTypes.INFO, "COM port is set up", "")

                ' The get-all option is set on mBusCTRL only for REQ_UD2 and only on the COM path;
                ' the PG5 path does not read this checkbox.
                If oType = FrameTypes.REQ_UD2 Then
                    If ckbSndGetAll.Checked Then
                        mBusCTRL.OPTAutoREQUD2 = 1
                    Else
                        mBusCTRL.OPTAutoREQUD2 = 0
                    End If
                End If

                Select Case oType
                    Case FrameTypes.NKE

                        ' NKE to a secondary address goes straight to 253 without a preceding
                        ' Select.
                        If bSecAdd Then
                            sendFrameDLL(oType, 0, 253, 0, "", bWaitResp)
                        Else
                            sendFrameDLL(oType, 0, iAdd, 0, "", bWaitResp)
                        End If

                    Case FrameTypes.Ctrl

                        If bSecAdd Then
                            ' A failed or unanswered Select skips the follow-up frame, and nothing
                            ' further is reported here beyond what sendFrameDLL already logged.
                            If sendFrameDLL(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFrameDLL(oType, iCField, 253, iCiField, "", bWaitResp)
                            End If
                        Else
                            sendFrameDLL(oType, iCField, iAdd, iCiField, "", bWaitResp)
                        End If

                    Case FrameTypes.Long

                        If bSecAdd Then
                            If sendFrameDLL(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFrameDLL(oType, iCField, 253, iCiField, sUserData, bWaitResp)
                            End If
                        Else
                            sendFrameDLL(oType, iCField, iAdd, iCiField, sUserData, bWaitResp)
                        End If

                    Case FrameTypes.REQ_UD2

                        If bSecAdd Then
                            If sendFrameDLL(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFrameDLL(oType, 0, 253, 0, "", bWaitResp)
                            End If
                        Else
                            sendFrameDLL(oType, 0, iAdd, 0, "", bWaitResp)
                        End If

                    Case Else
                        newLogEvent(LogTypes.EROR, "btnSndData_Click error: unknown DLL FrameType", "")
                        Exit Try
                End Select

            ElseIf Scanner.ConnectionType = modDeclaration.ConnectionType.PG5 Then

                ' If the gateway cannot be set up, the error text from PCD is logged and shown,
                ' and nothing is sent.
                If Not setPG5Port() Then
                    Beep()
                    newLogEvent(LogTypes.EROR, "PCD Gateway Aborted !" & vbNewLine & PCD.ErrMsg, "")
                    MsgBox("PCD Gateway Aborted !" & vbNewLine & PCD.ErrMsg, MsgBoxStyle.OkOnly)
                    Exit Try
                End If
                newLogEvent(LogTypes.INFO, "PCD Gateway is set up", "")

                Select Case oType
                    Case FrameTypes.NKE

                        If bSecAdd Then
                            sendFramePG5(oType, 0, 253, 0, "", bWaitResp)
                        Else
                            sendFramePG5(oType, 0, iAdd, 0, "", bWaitResp)
                        End If

                    Case FrameTypes.Ctrl

                        If bSecAdd Then
                            If sendFramePG5(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFramePG5(oType, iCField, 253, iCiField, "", bWaitResp)
                            End If
                        Else
                            sendFramePG5(oType, iCField, iAdd, iCiField, "", bWaitResp)
                        End If

                    Case FrameTypes.Long

                        If bSecAdd Then
                            If sendFramePG5(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFramePG5(oType, iCField, 253, iCiField, sUserData, bWaitResp)
                            End If
                        Else
                            sendFramePG5(oType, iCField, iAdd, iCiField, sUserData, bWaitResp)
                        End If

                    Case FrameTypes.REQ_UD2

                        If bSecAdd Then
                            If sendFramePG5(FrameTypes.Select, 0, lSecAdd, 0, "", True) Then
                                sendFramePG5(oType, 0, 253, 0, "", bWaitResp)
                            End If
                        Else
                            sendFramePG5(oType, 0, iAdd, 0, "", bWaitResp)
                        End If

                    Case Else
                        newLogEvent(LogTypes.EROR, "btnSndData_Click error: unknown PG5 FrameType", "")
                        Exit Try
                End Select
            End If

            ' bWaitResp is False only for the broadcast address 255.
            If Not bWaitResp Then
                ' The broadcast note is added to the grid because no incoming telegram will
                ' follow.
                lblResponse.Text = "Brodcast telegram"
                lblResponse.ForeColor = Color.Gray
                addTelegram(Now, MessageType.Empty, "Send as brodcast (Add 255)")
            End If

            ' The clear button and its menu item are available only while the grid holds rows.
            If dgvTelegrams.Rows.Count Then
                btnSndClear.Enabled = True
                csmClearStripMenuItem.Visible = True
            Else
                btnSndClear.Enabled = False
                csmClearStripMenuItem.Visible = False
            End If


        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "btnSndData_Click Function Error : " & ex.Message, "")
            MsgBox("btnSndData_Click Function Error : " & ex.Message, MsgBoxStyle.Critical)

        Finally
            ' Runs on every path, including validation exits and exceptions, so the button is
            ' always re-enabled.
            newLogEvent(LogTypes.INFO, "Send data to device finished", "")
            btnSndData.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Sends one frame through mBusCTRL, records the outgoing bytes in the grid and, when bWaitResp
    ''' is set, blocks until the receive test settles. It returns True only when a reply was awaited
    ''' and the test result is 3 or less. Without waiting it always returns False, which the
    ''' secondary-address flow relies on to suppress the follow-up frame only when the Select itself
    ''' waits.
    ''' </summary>
    Private Function sendFrameDLL(ByVal Type As FrameTypes, ByVal CField As Integer, ByVal add As Integer, ByVal CiField As Integer, ByVal data As String, ByVal bWaitResp As Boolean) As Boolean
        Dim sErr As String = ""
        Dim sAdd As String
        Dim dTelegr As Date = Now

        Try

            Select Case Type
                Case FrameTypes.NKE
                    mBusCTRL.APPSNDNKE(add)
                Case FrameTypes.Ctrl
                    mBusCTRL.ML2SendControlFrame(CField, add, CiField)
                Case FrameTypes.Long
                    mBusCTRL.ML2SendLongFrame(CField, add, CiField, data)
                Case FrameTypes.Select
                    ' The address is converted to decimal text and left-padded to eight digits,
                    ' e.g. 1234 becomes "00001234".
                    sAdd = add
                    sAdd = sAdd.PadLeft(8, "0")
                    ' The remaining select fields are all-F values, which M-Bus secondary
                    ' addressing treats as wildcards, so only the eight-digit identification
                    ' number has to match.
                    mBusCTRL.APPSelect(0, sAdd, "FFFF", "FF", "FF")
                Case FrameTypes.REQ_UD2
                    mBusCTRL.APPREQUD2(add)
            End Select

            ' The timestamp was taken before the send, so the outgoing row carries the send time
            ' and the reply rows below carry the receive time.
            addTelegram(dTelegr, MessageType.Outgoing, mBusCTRL.ML1SendBufferStr)

            'Waiting for ACK
            If bWaitResp Then
                ' The loop polls every 20 ms while the test reports &HFF. DoEvents keeps the form
                ' repainting during the wait.
                Do While mBusCTRL.APPReceiveTest = &HFF
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(20)
                Loop

                ' Results above 3 are decoded as a bit mask; each set bit adds its text, e.g.
                ' error value 5 gives "Timeout, Wrong Checksum".
                If mBusCTRL.APPReceiveTest > 3 Then
                    If mBusCTRL.APPReceiveError And 1 Then sErr = sErr + "Timeout, "
                    If mBusCTRL.APPReceiveError And 2 Then sErr = sErr + "Wrong Parity, "
                    If mBusCTRL.APPReceiveError And 4 Then sErr = sErr + "Wrong Checksum, "
                    If mBusCTRL.APPReceiveError And 8 Then sErr = sErr + "Wrong Start Character, "
                    If mBusCTRL.APPReceiveError And 16 Then sErr = sErr + "Wrong Length, "
                    If mBusCTRL.APPReceiveError And 32 Then sErr = sErr + "Wrong Stop Character, "
                    If mBusCTRL.APPReceiveError And 64 Then sErr = sErr + "Collision, "
                    If mBusCTRL.APPReceiveError And 128 Then sErr = sErr + "Frame Error, "
                    If mBusCTRL.APPReceiveError And 256 Then sErr = sErr + "Other UART Error, "

                    ' The trailing ", " is removed. With no bit set the text stays empty, and an
                    ' empty error row is still added.
                    If sErr.Length Then sErr = sErr.Substring(0, sErr.Length - 2)

                    lblResponse.Text = sErr
                    lblResponse.ForeColor = Color.Red
                    addTelegram(Now, MessageType.Error, sErr)
                Else
                    lblResponse.Text = "ACK Received"
                    lblResponse.ForeColor = Color.Green
                    addTelegram(Now, MessageType.Incoming, mBusCTRL.ML2Data)

                    ' Only this branch reports success; it also shows the received data in the
                    ' grid.
                    Return True
                End If
            End If

            ' Reached after an error reply or when no reply was awaited.
            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "sendFrameDLL error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gateway counterpart of sendFrameDLL with the same parameters. For each known frame type it
    ''' returns the gateway call's own result directly, without adding grid rows or touching
    ''' lblResponse here.
    ''' </summary>
    Private Function sendFramePG5(ByVal Type As FrameTypes, ByVal CField As Integer, ByVal add As Integer, ByVal CiField As Integer, ByVal data As String, ByVal bWaitResp As Boolean) As Boolean
        Dim sErr As String = ""
        Dim sAdd As String
        Dim dTelegr As Date = Now

        Try

            ' Each Return inside Try leaves immediately. Only an unlisted type reaches the Case
            ' Else branch.
            Select Case Type
                Case FrameTypes.NKE
                    ' with ACK Response
                    Return pg5Gate.SND_NKE(add, bWaitResp)

                Case FrameTypes.Ctrl
                    ' The gateway has no separate control-frame call here, so a control frame is
                    ' sent as a long frame with empty data.
                    Return pg5Gate.sendLongFrame(CField, add, CiField, "")

                Case FrameTypes.Long
                    Return pg5Gate.sendLongFrame(CField, add, CiField, data)

                Case FrameTypes.Select
                    sAdd = add
                    sAdd = sAdd.PadLeft(8, "0")
                    ' Same eight-digit padding and wildcard fields as the Select in sendFrameDLL.
                    Return pg5Gate.sendSelect(sAdd, "FFFF", "FF", "FF")

                Case FrameTypes.REQ_UD2
                    ' REQ_UD2 is always sent with both flags True, regardless of bWaitResp or the
                    ' get-all checkbox.
                    Return pg5Gate.sendREQUD2(add, True, True)

                Case Else
                    ' This branch logs the DLL send buffer and polls mBusCTRL with the same
                    ' decoding as sendFrameDLL.
                    addTelegram(dTelegr, MessageType.Outgoing, mBusCTRL.ML1SendBufferStr)

                    'Waiting for ACK
                    If bWaitResp Then
                        Do While mBusCTRL.APPReceiveTest = &HFF
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(20)
                        Loop

                        If mBusCTRL.APPReceiveTest > 3 Then
                            If mBusCTRL.APPReceiveError And 1 Then sErr = sErr + "Timeout, "
                            If mBusCTRL.APPReceiveError And 2 Then sErr = sErr + "Wrong Parity, "
                            If mBusCTRL.APPReceiveError And 4 Then sErr = sErr + "Wrong Checksum, "
                            If mBusCTRL.APPReceiveError And 8 Then sErr = sErr + "Wrong Start Character, "
                            If mBusCTRL.APPReceiveError And 16 Then sErr = sErr + "Wrong Length, "
                            If mBusCTRL.APPReceiveError And 32 Then sErr = sErr + "Wrong Stop Character, "
                            If mBusCTRL.APPReceiveError And 64 Then sErr = sErr + "Collision, "
                            If mBusCTRL.APPReceiveError And 128 Then sErr = sErr + "Frame Error, "
                            If mBusCTRL.APPReceiveError And 256 Then sErr = sErr + "Other UART Error, "

                            If sErr.Length Then sErr = sErr.Substring(0, sErr.Length - 2)

                            lblResponse.Text = sErr
                            lblResponse.ForeColor = Color.Red
                            addTelegram(Now, MessageType.Error, sErr)
                        Else
                            lblResponse.Text = "ACK Received"
                            lblResponse.ForeColor = Color.Green
                            addTelegram(Now, MessageType.Incoming, mBusCTRL.ML2Data)

                            Return True
                        End If
                    End If

                    Return False
            End Select

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "sendFrameDLL error: " & ex.Message, "")
            Return False
        End Try
    End Function

#End Region

End Class
