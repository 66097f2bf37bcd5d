Option Strict On

Imports System
Imports System.Text
Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Builds M-Bus short and long frames in a fresh MBusTelegram, hands them to the PG5 driver through
''' setMBusTelegram and shows TX, RX and errors in the grid and the toolstrip. Busy is True only
''' while one of these routines runs.
''' </summary>
Public Class PG5Gateway

#Region "   Properties"

    Private _displayStatus As ToolStrip = Nothing 'Status output On
    Private _displayGrid As DataGridView        'Grid output On
    Private _msg As String = String.Empty       'Passes the status message
    Private _Telegram As String = String.Empty  'Passed telegram for display
    Private _TimeStamp As DateTime
    ''' <summary>
    ''' Indexed by CInt(MessageType): Incoming = Blue, Outgoing = Green, Normal = Black, Warning =
    ''' Orange, Error = Red. Only values 0 to 4 have a color, and the order must match the enum.
    ''' </summary>
    Private MessageColor() As System.Drawing.Color = _
            New Color() {Color.Blue, Color.Green, Color.Black, Color.Orange, Color.Red} 'Identical with enumeration order
    Private _Channel As String                  'Actual Channel string
    Private _ErrorText As String                'Gateway error text when connection fails
    Private _type As MessageType                'Type of message to be displayed
    Private _driverTimeout As Integer           'Transmission timeout
    Private _repetitions As Integer             'Repetitions with no response
    Private _gatewayTimeoutMS As Integer        'Gateway driver timeout for telegrams
    Private _RxBufferStr As String              'Received response as text (success) OR error code text
    Private _Busy As Boolean = False            'Gateway is busy sending/receiving messages
    Private _KeepCount As Integer               'Counts the time while no telegrams have been sent after Keep-Alive message


    Public Property Channel() As String
        Get
            Return _Channel
        End Get
        Set(ByVal value As String)
            _Channel = value
        End Set
    End Property
    Public ReadOnly Property ErrorText() As String
        Get
            Return _ErrorText
        End Get
    End Property
    Public ReadOnly Property IsConnected() As Integer
        Get
            ' CInt of a Boolean gives -1 for connected and 0 for not connected, not 1.
            Return CInt(PCD.Connected)
        End Get
    End Property
    Public Property DisplayWindow() As ToolStrip
        Get
            Return _displayStatus
        End Get
        Set(ByVal value As ToolStrip)
            _displayStatus = value
        End Set
    End Property
    Public Property DisplayTelegrams() As DataGridView
        Get
            Return _displayGrid
        End Get
        Set(ByVal value As DataGridView)
            _displayGrid = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return _msg
        End Get
        Set(ByVal value As String)
            _msg = value
        End Set
    End Property
    Public Property DriverTimeout() As Integer
        Get
            Return _driverTimeout
        End Get
        Set(ByVal value As Integer)
            _driverTimeout = value
        End Set
    End Property
    Public Property Repetitions() As Integer
        Get
            Return _repetitions
        End Get
        Set(ByVal value As Integer)
            _repetitions = value
        End Set
    End Property
    Public Property GatewayTimeoutMS() As Integer
        Get
            Return _gatewayTimeoutMS
        End Get
        Set(ByVal value As Integer)
            _gatewayTimeoutMS = value
        End Set
    End Property
    Public ReadOnly Property RxBufferStr() As String
        Get
            Return _RxBufferStr
        End Get
    End Property
    Public ReadOnly Property Busy() As Boolean
        Get
            Return _Busy
        End Get
    End Property
    Public Property KeepCount() As Integer
        Get
            Return _KeepCount
        End Get
        Set(ByVal value As Integer)
            _KeepCount = value
        End Set
    End Property
#End Region
#Region "   Variables"
    Private COMSemaphore As Semaphore           'Semaphore ensures one thread at a time to COM functions accessed
    Private PG5Connector As SAIA_PG5            'SBC driver class from SAIA-BURGESS AG
    Private Tel As MBusTelegram
#End Region
#Region "   Public functions"

    Friend Sub New()
        'DOCU Constructor
        PG5Connector = New SAIA_PG5()       'Create SBC connector
        If PG5Connector.InitSComm52(SettingsFile) Then  'Init driver with proper settings file with channel names
        Else
        End If
        ' One slot, initially free, so only one holder at a time.
        COMSemaphore = New Semaphore(1, 1)
    End Sub
    Friend Sub showPG5Setup()
        'DOCU Used to display (change) PG5 settings
        Try
            ' Form.ActiveForm is Nothing when no form of the application is active. The resulting
            ' exception is stored in _ErrorText.
            If PG5Connector.ShowConnectionSetup(Form.ActiveForm.Handle.ToInt64) Then
                'Change setting name
            End If
        Catch ex As Exception
            _ErrorText = "showPG5Setup Error : " & ex.Message
        End Try
    End Sub
    Friend Function SetKeepAlive(ByVal seconds As Integer) As Boolean
        'DOCU Routine to maintain a keep alive session between the scanner gateway
        '   and the M-bus devices. If no telegrams have been sent since x seconds a
        '   new handshake is initialized. The handle state is requested....
        Try
            ' _KeepCount counts calls, not time. With seconds = 30 and a count of 0, the check
            ' runs on the 31st call, assuming nothing resets the count in between.
            If _KeepCount >= seconds Then            'Time to check keep alive
                _Busy = True
                _KeepCount = 0
                Select Case PG5Connector.MBus_GetHandshake      'Check if terminated state
                    ' The link is dropped on these codes and also when handshake 8 is refused, so
                    ' the next OpenPG5 has to reconnect.
                    Case PCD_HandshakeDriver.Free, PCD_HandshakeDriver.FatalError 'PG5 not connected
                        PG5Connector.PCD_DISCONNECT_SCOM()
                    Case Else
                        If PG5Connector.MBus_SetHandshake(PCD_HandshakeClient.KeepAlive) Then   'Reinit handshake to test gateway state
                            Return True
                        Else
                            PG5Connector.PCD_DISCONNECT_SCOM()
                        End If
                End Select
            Else
                _KeepCount += 1
            End If
            ' False also means the check was not due yet. True means only that handshake 8 was
            ' accepted.
            Return False
        Catch ex As Exception
            _ErrorText = "KeepAlive Error : " & ex.Message
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    Friend Function SND_NKE(ByVal MBusAdd As Integer, Optional ByVal Response As Boolean = True) As Boolean
        'DOCU Function to set new Comm Fcb in M-bus device
        Try
            _Busy = True
            resetTelegram()                             'Reset telegram object
            Tel.Frame = MBusFrame.Short                 'Set short telegram frame
            Tel.Length = 5                              'Telegram with 5 bytes
            Tel.WaitResp = Response                     'And response is expected
            ReDim Tel.Data(Tel.Length - 1)              'Define byte array for telegram
            Tel.Data(0) = &H10
            Tel.Data(1) = &H40
            Tel.Data(2) = CByte(MBusAdd)
            Tel.Data(3) = CByte(calculBCC())                    'Check sum for short telegrams (sum of original data sign 8 bit)
            Tel.Data(4) = &H16
            Tel.Telegram = ByteToHex(Tel.Data)

            If setMBusTelegram() Then                  'There is a successful response
                _RxBufferStr = Tel.Response.Replace(" ", "")
                Return True
            Else
                ' The buffer is cleared on failure here. SendREQUD1 leaves the previous contents
                ' when it fails.
                _RxBufferStr = ""
                Return False
            End If
        Catch ex As Exception
            _ErrorText = "SND_NKE Error : " & ex.Message
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    Friend Function sendREQUD2(ByVal MBusAdd As Integer, ByVal FCB As Boolean, ByVal displayErr As Boolean) As Boolean
        'DOCU Function to request data from M-bus device by requesting class 2 data
        Try
            _Busy = True
            resetTelegram()                             'Reset telegram object
            Tel.Frame = MBusFrame.Short                 'Set short telegram frame
            Tel.Length = 5                              'Telegram with 5 bytes
            Tel.WaitResp = True                         'And response is expected
            ReDim Tel.Data(Tel.Length - 1)              'Define byte array for telegram
            Tel.Data(0) = &H10
            ' &H7B and &H5B differ only in bit &H20, which is the FCB value the caller passes in.
            If FCB Then
                Tel.Data(1) = &H7B
            Else
                Tel.Data(1) = &H5B
            End If
            Tel.Data(2) = CByte(MBusAdd)
            Tel.Data(3) = CByte(calculBCC())            'Check sum for short telegrams (sum of original data sign 8 bit)
            Tel.Data(4) = &H16
            Tel.Telegram = ByteToHex(Tel.Data)          'Convert byte array for telegram to string
            ' Tel is new after resetTelegram, so Response is already "" here.
            Tel.Response = ""                           'Clear old response if any

            If setMBusTelegram(displayErr) Then                  'There is a successful response
                'Successful response
                _RxBufferStr = Tel.Response.Replace(" ", "")
                Return True
            Else
                _RxBufferStr = ""
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    Friend Function SendREQUD1(ByVal MBusAdd As Integer) As Boolean
        'DOCU Function to create a M-bus UD-REQ (result contains useless data but it should confirm
        '   the availability of the M-bus/F-module and correct performance of the F7xx module)
        Try
            _Busy = True
            resetTelegram()                             'Reset telegram object
            Tel.Frame = MBusFrame.Short                 'Set short telegram frame
            Tel.Length = 5                              'Telegram with 5 bytes
            Tel.WaitResp = True                         'And response is expected
            ReDim Tel.Data(Tel.Length - 1)              'Define byte array for telegram
            Tel.Data(0) = &H10
            Tel.Data(1) = &H7A
            Tel.Data(2) = CByte(MBusAdd)
            Tel.Data(3) = CByte(calculBCC())           'Check sum for short telegrams (sum of original data sign 8 bit)
            Tel.Data(4) = &H16
            Tel.Telegram = ByteToHex(Tel.Data)

            If setMBusTelegram() Then                  'There is a successful response
                _RxBufferStr = Tel.Response.Replace(" ", "")
                Return True
            Else
                ' _RxBufferStr keeps whatever the last successful or failed call left there.
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    Friend Function sendLongFrame(ByVal CField As Integer, ByVal MBusAdd As Integer, ByVal CiField As Integer, _
                           Optional ByVal Data As String = "") As Boolean
        Dim L As Integer                                'Calc data array position (start after L2)
        Dim Lfld As Integer                             'Content of L-Fields
        Dim hexbuffer As String
        Dim hexcode As Integer                          'Keep the individual byte as number
        Try
            _Busy = True
            resetTelegram()                             'Reset telegram object

            If Data.Length <> 0 Then
                'That is the frame with data
                Tel.Frame = MBusFrame.Long                          'Set Long telegram frame
                ' Two hex characters make one byte, so a 16-character Data gives L = 3 + 8 = 11.
                ' With an odd length the trailing character is dropped by integer division.
                Lfld = 3 + Data.Length \ 2                          'Length bytes sent bytes C-A-CI and data
                ' 4 header bytes, plus C, A and CI, plus checksum and &H16 give 9 fixed bytes.
                ' Example: 8 data bytes make Length 17.
                Tel.Length = 9 + Data.Length \ 2                   'Telegram contains data bytes and control bytes
            Else
                Tel.Frame = MBusFrame.Control
                Lfld = 3
                Tel.Length = 9
            End If

            ' Telegrams to address &HFF are written without waiting for a reply, so
            ' setMBusTelegram returns True right after the write.
            If MBusAdd = &HFF Then
                Tel.WaitResp = False
            Else
                Tel.WaitResp = True
            End If

            ReDim Tel.Data(Tel.Length - 1)              'Define byte array for telegram

            'Start assigning values
            Tel.Data(0) = &H68
            Tel.Data(1) = CByte(Lfld)
            Tel.Data(2) = CByte(Lfld)
            Tel.Data(3) = &H68
            ' CByte throws on values outside 0..255, so an out-of-range C field or address makes
            ' the call return False instead of sending.
            Tel.Data(4) = CByte(CField)
            Tel.Data(5) = CByte(MBusAdd)
            Tel.Data(6) = CByte(CiField)

            If Tel.Frame = MBusFrame.Long Then
                'Start assigning data values
                Dim x As Integer
                L = 0
                ' Fills indices 7 to Length-3, which is exactly Data.Length \ 2 bytes. A non-hex
                ' pair makes Convert.ToByte throw, and the function then returns False.
                For x = 7 To Tel.Length - 3
                    hexbuffer = Data.Substring(L * 2, 2)        'Build byte array
                    hexcode = Convert.ToByte(hexbuffer, 16)
                    Tel.Data(x) = CByte(hexcode)
                    L += 1
                Next
            End If
            Tel.Data(Tel.Length - 2) = CByte(calculBCC())           '#Checksum long telegram
            Tel.Data(Tel.Length - 1) = &H16
            Tel.Telegram = ByteToHex(Tel.Data)                  'Returns modified telegram

            If setMBusTelegram() Then                           'Result to be displayed
                _RxBufferStr = Tel.Response.Replace(" ", "")   'Keep the response for further analysis
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    Friend Function sendSelect(ByVal sDeviceID As String, ByVal sManufacturer As String, _
                               ByVal sGeneration As String, ByVal sMedium As String) As Boolean
        Dim sPayload As String

        Try
            ' A Nothing argument throws here; the exception is logged and the function returns
            ' False.
            If sDeviceID.Length < 8 Then Return False
            If sManufacturer.Length < 4 Then Return False
            If sGeneration.Length < 2 Then Return False
            If sMedium.Length < 2 Then Return False

            ' Reverses the byte order of the first 8 ID characters. Example: "12345678" becomes
            ' "78563412", and manufacturer "ABCD" becomes "CDAB". Characters past the required
            ' lengths are ignored.
            sPayload = sDeviceID.Substring(6, 2) & sDeviceID.Substring(4, 2) & _
                        sDeviceID.Substring(2, 2) & sDeviceID.Substring(0, 2)
            sPayload = sPayload & sManufacturer.Substring(2, 2) & sManufacturer.Substring(0, 2)
            sPayload = sPayload & sGeneration.Substring(0, 2) & sMedium.Substring(0, 2)
            ' The 8-byte payload gives L = 11 and a 17-byte telegram.
            Return sendLongFrame(&H53, &HFD, &H52, sPayload)
        Catch ex As Exception
            LogFileModule.newLogEvent(LogFileModule.LogTypes.EROR, _
            "Gateway.sendSelect error: " & ex.Message, "")
            Return False
        End Try
    End Function
    Friend Function sendF27ReInit() As Boolean
        'DOCU Function to send a message to re-enbale F27x modules after having reached
        '   the max. Fie number allowed by the device.
        Try
            If PG5Connector.MBus_setReInitF27x() = True Then
                Return True
            Else
                ' The failure goes to the telegram grid. An exception goes only to the log file.
                DisplayData(MessageType.Error, "Faild re-initing F27x")
                Return False
            End If
        Catch ex As Exception
            LogFileModule.newLogEvent(LogFileModule.LogTypes.EROR, _
            "Gateway.sendF27ReInit error: " & ex.Message, "")
            Return False
        End Try
    End Function
#End Region
#Region "   Private functions"
    Private Function setMBusTelegram(Optional ByVal displayError As Boolean = True) As Boolean
        'DOCU Function to set the message in the send buffer of the M-bus gateway.
        '   If the message requires a response the response is retrieved into the Tel buffer
        '   given timeout and number of attempts. During the driver timeout period (250 ms) 
        '   the function blocks....
        Dim hResult As Boolean
        Dim RespCode As Integer
        Dim ctr As Integer
        Dim rep As Integer
        Dim F27LimitShown As Boolean
        Dim FinishedSession As Boolean
        Try
            _Busy = True

            F27LimitShown = False               'Limit message not shown yet
            ' The loop runs _repetitions + 1 times, so Repetitions = 2 allows up to 3 attempts. A
            ' negative value is corrected to 0 for later calls as well.
            If _repetitions < 0 Then _repetitions = 0
            For rep = 0 To _repetitions
                If OpenPG5() Then
                    If Tel.F27LimitActive Then
                        'There is a F27x address limitation (64) and the Tel buffer reached the limit
                        If Gateway.SupportF27xReInit Then
                            'Px engine supports F27x with extended range (no limit)
                            If PG5Connector.MBus_setReInitF27x = True Then
                                ' Gives the attempt back, so a successful F27x re-init does not
                                ' use up one of the repetitions.
                                rep -= 1                             'Cancel this count as set would be ok
                                Tel.F27LimitActive = False          'Be aware that setting worked
                            Else
                                Return False                        'Fatal error re-initing F27x without address limit
                            End If
                        Else
                            'Should be dispplayed
                            If Not F27LimitShown Then
                                DisplayData(MessageType.Normal, _
                                    "The F27x module address limitation has been reached...")
                                F27LimitShown = True                       'Display only once per sequence
                            End If
                        End If
                    End If
                    If PG5Connector.MBus_Write(Tel) Then
                        DisplayData(MessageType.Outgoing, Tel.Telegram)
                    Else
                        MsgBox(PCD.ErrMsg, MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Else
                    'Display no connection message
                    Tel.ErrorTxt = "No PCD Connection"
                    Return False
                End If
                ' Returns before the handshake wait, so a no-reply telegram leaves _KeepCount and
                ' the handshake untouched.
                If Not Tel.WaitResp Then
                    'No success very likely, but no response is expected either
                    Return True
                End If


                'Now must wait for the M-bus buffer state to be free
                ctr = 0                                                 'Start securing timeout drivers
                ' The UI keeps pumping messages while this thread polls every 100 ms.
                While PG5Connector.MBus_GetHandshake < 110             'While M-bus driver Tx buffer other than 0, 1, 8 or 9
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                    ctr += 1
                    ' The division is a Double division. GatewayTimeoutMS = 2000 gives up after 21
                    ' polls, about 2.1 s. A value of 250 gives up after 3 polls.
                    If ctr > _gatewayTimeoutMS / 100 Then
                        Tel.ErrorTxt = _
                            String.Format("Gateway timeout (driver busy longer than {0} ms) !", _gatewayTimeoutMS)
                        DisplayData(MessageType.Error, Tel.ErrorTxt)
                        'New forced timeout
                        Return False                            'If max. timeout is reached, the telegram has been sent and no more response is expected
                    End If
                End While

                ' The handshake is read a second time here, so the code handled is the one current
                ' after the wait, not the one that ended the loop.
                RespCode = CInt(PG5Connector.MBus_GetHandshake)                     'Wait until done
                Select Case RespCode
                    Case PCD_HandshakeDriver.EndNoResponse                 'M-bus driver timeout occurred
                        Tel.ErrorTxt = "Terminated without response !"
                        _RxBufferStr = Tel.ErrorTxt
                        hResult = False
                        FinishedSession = True
                    Case PCD_HandshakeDriver.EndHeader                     'Response frame not completed in requested time */
                        hResult = PG5Connector.MBus_GetResponse(Tel, False)      'Get e response
                        FinishedSession = True
                    Case PCD_HandshakeDriver.EndNoHeader                   'Success frame with ready updated telegram */
                        hResult = PG5Connector.MBus_GetResponse(Tel, True)       'Get e response
                        FinishedSession = True
                    Case PCD_HandshakeDriver.EndError                      'Any previous error during execution */
                        hResult = PG5Connector.MBus_GetErrorCode(Tel)    'Get message on error code
                        ' Code 110 is the only case that leaves FinishedSession False, so it is
                        ' the only result that triggers another attempt. After the last attempt,
                        ' hResult from MBus_GetErrorCode is returned.
                        FinishedSession = False
                    Case PCD_HandshakeDriver.FatalError                    'PCD internal error 0, re-initialize driver or PG5 */
                        hResult = PG5Connector.MBus_GetErrorCode(Tel)    'Get message on error code
                        FinishedSession = True
                    Case Else
                        _RxBufferStr = "Invalid Handshake code : " & CStr(RespCode)
                        hResult = False
                        FinishedSession = True
                End Select
                If hResult Then
                    'Return a good result
                    DisplayData(MessageType.Incoming, Tel.Response)
                Else
                    If displayError Then DisplayData(MessageType.Error, Tel.ErrorTxt)
                End If
                ' Any telegram that waited for a reply restarts the keep-alive count, so
                ' SetKeepAlive fires only after idle calls.
                _KeepCount = 0                              'A telegram has been sent and a response was required....
                If FinishedSession Then
                    ' The handshake is set to 1 only when a session ended. A loop that runs out
                    ' after repeated 110 codes leaves it as the driver set it.
                    PG5Connector.MBus_SetHandshake(PCD_HandshakeClient.Request)
                    Exit For                                'Successful completion of one session with or without response.
                End If
            Next
            Return hResult
        Catch
            Tel.ErrorTxt = "Error !"
            Return False
        Finally
            _Busy = False
        End Try
    End Function
    ''' <summary>
    ''' Must run after every byte it sums is written and before the checksum slot is filled. The
    ''' result stays in 0..255 because of the Mod after each addition. A Single frame, or any
    ''' exception, returns 0.
    ''' </summary>
    Private Function calculBCC() As Integer
        'DOCU Calculate the BCC of previously loaded telegram (short Data variable)
        Dim i As Integer
        Dim bcc As Integer
        Try
            If Tel.Frame = MBusFrame.Short Then
                bcc = 0
                ' For a 5-byte short frame this sums only Data(1) and Data(2), the C and A fields.
                ' Example: C = &H40 and address 5 give &H45.
                For i = 1 To Tel.Length - 3
                    bcc += CInt(Tel.Data(i))
                    bcc = bcc Mod 256
                Next
            ElseIf Tel.Frame = MBusFrame.Long Or Tel.Frame = MBusFrame.Control Then
                bcc = 0
                ' For long and control frames this sums from the C field at index 4 up to the last
                ' data byte, and skips the &H68 L L &H68 header.
                For i = 4 To Tel.Length - 3
                    bcc += CInt(Tel.Data(i))
                    bcc = bcc Mod 256
                Next
            End If
            Return bcc
        Catch
            Return 0
        End Try
    End Function
    Private Sub resetTelegram()
        'DOCU Function to clear an existing telegram from previous session
        Try
            ' A new object per call means no bytes, response or F27LimitActive flag carry over
            ' from the previous telegram.
            Tel = New MBusTelegram
        Catch
        End Try
    End Sub
    Private Function ByteToHex(ByVal comByte() As Byte) As String
        'DOCU create the string from a byte, separating each value by a space
        Dim builder As New StringBuilder(comByte.Length * 3)
        ' Create a string by using the ToString and padding methods
        For Each data As Byte In comByte
            ' Each byte becomes two uppercase hex digits and one space. Example: {&H10, &H40}
            ' gives "10 40 " with a trailing space, which callers strip from responses with
            ' Replace.
            builder.Append(Convert.ToString(data, 16).PadLeft(2, "0"c).PadRight(3, " "c))
        Next
        Return builder.ToString().ToUpper
    End Function
#End Region
#Region "   Screen output functions"
    Private Enum MessageType
        Incoming
        Outgoing
        Normal
        Warning
        [Error]
        NotAddressed
    End Enum
    <STAThread()> _
    Private Sub DisplayStatus(ByVal type As MessageType, ByVal msg As String)
        'DOCU I Sub used to display a status message on the Gateway toolstrip
        '   I invoke used to update the toolstrip
        _type = type            'Display color origination
        ' The EventHandler carries no arguments, so the message and color are passed through _msg
        ' and _type. Control.Invoke waits until DoStatus has run. DisplayWindow must be set, or
        ' this call throws.
        _displayStatus.Invoke(New System.EventHandler(AddressOf DoStatus))
    End Sub
    <STAThread()> _
    Private Sub DisplayData(ByVal type As MessageType, ByVal sTel As String)
        'DOCU used to toggle between proper assignments for gateway telegram display
        '   invoke is used to activate the event handler and update the gateway telegram list
        _Telegram = sTel
        _type = type            'Display color origination
        ' Passes the row text through _Telegram and _type for the same reason as DisplayStatus.
        ' DisplayTelegrams must be set, or this call throws.
        _displayGrid.Invoke(New System.EventHandler(AddressOf DoDisplay))
    End Sub
#End Region
#Region "   PG5 Gateway Status info"
    Friend Function OpenPG5() As Boolean
        'DOCU Creates the DB handshake for PG5 Gateway requesting occupancy of the M-bus
        '        channel. Displays warning if method fails or connection already exists
        'NOTE   An additional timeout for the first grant command might be necessary...
        Try
            If Not PCD.Connected Then                   'No port has been opened
                If Gateway.channels.Count <= 0 Then       'fatal error as no parameter available
                    PCD.ErrMsg = "No Gateway DB information : " & PCD.ErrMsg
                    Return False
                End If
                'Ask the Gateway if a channel is available (DB) and open the corresponding  channel
                'open PG5 channel and start sending...
                'Use SIO XX+4
                If PG5Connector.PCD_CONNECT_SCOM(-1, "") Then
                    _msg = "Test M-Bus DB Handshake"
                    DisplayStatus(MessageType.Warning, _msg)     'PG5 opened but driver not ready yet
                    If Not PG5Connector.MBus_TestDB Then
                        _msg = "M-Bus DB Handshake Error !"
                        DisplayStatus(MessageType.Error, _msg)     'PG5 open but driver not ready yet
                        ' Copied before ClosePG5 so that the message from the failed connect
                        ' attempt is the one left in PCD.ErrMsg.
                        Dim ErrMsg As String = PCD.ErrMsg
                        ClosePG5()
                        PCD.ErrMsg = ErrMsg                      'reinstate the error message from the connection attempt
                        Return False                            'Connectivity problem 
                    End If
                    'if we arrive here then the driver is ready for transmission
                    _msg = "PG5 opened at " & CStr(Date.Now)               'Real message on PG5 opening
                    ' _type was last set to Warning by the earlier DisplayStatus call, so the
                    ' "opened" text shows in orange.
                    DisplayStatus(_type, _msg)
                    _KeepCount = 0                              'Start keep alive timer
                    ' The timeout is set only on a fresh connection. If a connection already
                    ' exists, only MBus_SetReady below runs.
                    PG5Connector.MBus_SetTimeout(_driverTimeout)        'Repeat command in case PG5 was opened using another client
                Else
                    _msg = "M-Bus DB Handshake Error !"
                    DisplayStatus(MessageType.Error, _msg)
                    Dim ErrMsg As String = PCD.ErrMsg
                    ClosePG5()
                    PCD.ErrMsg = ErrMsg                      'reinstate the error message from the connection attempt
                    Return False                             'Fatal error with PG5
                End If
            End If
            ' This runs on every call, even when already connected, so each telegram attempt
            ' re-checks driver readiness.
            If Not PG5Connector.MBus_SetReady Then
                'reflect the PCD error message
                _msg = PCD.ErrMsg
                DisplayStatus(MessageType.Error, _msg)        'Maybe there are some problems with slave responsiveness?
                Return False
            End If
            Return True
        Catch ex As Exception
            _msg = ex.Message
            DisplayStatus(MessageType.Error, _msg)          'PG5 is busy by other process
            Return False
        End Try
    End Function
    Friend Function changePG5Channel() As Boolean
        'DOCU Function used to switch to a newly defined PG5 channel
        'NOTE do not forget to remove also the old App-M-Bus entry from the settings file to work
        '   only with one channel...
        Try
            If Not PCD.Connected Then               'Require a new connection
                If Not PG5Connector.PCD_CONNECT_SCOM(-1, "") Then             'PG5 connection not possible at PG5/campus level
                    _msg = "M-Bus DB Handshake Error !"
                    DisplayStatus(MessageType.Error, _msg)     'PG5 open but driver not ready yet
                    Return False
                End If
            End If

            'Check if driver DB handshake works at this time.
            _msg = "Test M-Bus DB Handshake"
            DisplayStatus(MessageType.Warning, _msg)     'PG5 opened but driver not ready yet
            If Not PG5Connector.MBus_TestDB Then
                _msg = "M-Bus DB Handshake Error !"
                DisplayStatus(MessageType.Error, _msg)     'PG5 open but driver not ready yet
                Return False                            'Connectivity problem
            End If
            'if we arrive here then the driver is ready for transmission
            _msg = "PG5 opened at " & CStr(Date.Now)               'Real message on PG5 opening
            ' _type still holds Warning from the call above, so this status also shows in orange.
            DisplayStatus(_type, _msg)
            _KeepCount = 0                              'Start keep alive timer
            PG5Connector.MBus_SetTimeout(_driverTimeout)        'Repeat command in case PG5 was opened using another client
            If Not PG5Connector.MBus_SetReady Then
                'reflect the PCD error message
                _msg = PCD.ErrMsg
                DisplayStatus(MessageType.Error, _msg)        'Maybe there are some problems with slave responsiveness?
                Return False
            End If
            Return True
        Catch ex As Exception
            _msg = ex.Message
            DisplayStatus(MessageType.Error, _msg)          'PG5 is busy by other process
            Return False
        End Try
    End Function
    Friend Sub ClosePG5()
        Try
            _Busy = True
            ' The port is disconnected whether or not handshake 0 is accepted; only the status
            ' text differs.
            If PCD.Connected Then               'If a port has been opened
                If PG5Connector.MBus_SetHandshake(PCD_HandshakeClient.Ended) Then       'Paging handshake exists when set to zero
                    _msg = "PG5 closed at " & CStr(Date.Now)            'Real message on PG5 closing
                    _type = MessageType.Normal
                Else
                    _msg = "PG5 closed (DB handshake Error) at " & CStr(Date.Now)   'At least close the port
                    _type = MessageType.Normal
                End If
                DisplayStatus(_type, _msg)
                PG5Connector.PCD_DISCONNECT_SCOM()
            End If
        Catch
        Finally
            _Busy = False
        End Try
    End Sub
#End Region
#Region "   Status message toolstrip item"
    Private Sub DoStatus(ByVal sender As Object, ByVal e As EventArgs)
        'DOCU Thread-safe and designed to update the main form from another running thread
        '   Done:   New colors for the message explaining the status
        _displayStatus.Items("tssPG5Status").ForeColor = MessageColor(CInt(_type))
        _displayStatus.Items("tssPG5Status").Text = _msg
    End Sub
#End Region
#Region "   Display Grid"
    Private Sub DoDisplay(ByVal sender As Object, ByVal e As EventArgs)
        'DOCU Used to display telegrams, responses and errors
        '   Thread-safe and designed to update the main form from another running thread
        '   Done: Color change to Green for valid messages, Blue for outgoing telegrams,
        '        Red for error messages
        Dim SerialMonitorText As String = ""
        Try
            ' One row is removed per call before one is added, so the grid stays at about 1001
            ' rows.
            If _displayGrid.Rows.Count > 1000 Then 'Limit the log list to min 1000 entries
                _displayGrid.Rows.RemoveAt(0)
            End If
            _TimeStamp = DateAndTime.Now
            Select Case _type
                Case MessageType.Incoming                       'Incoming telegrams in green
                    SerialMonitorText = "RX " & _Telegram
                    ' The grid shows a 24-hour time. The log line below adds the date and
                    ' milliseconds.
                    _displayGrid.Rows.Add(New Object() {_TimeStamp.ToString("HH:mm:ss"), "RX", _Telegram})
                    _displayGrid(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Green
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Green
                Case MessageType.Outgoing                       'Outgoing telegrams in blue
                    SerialMonitorText = "TX " & _Telegram
                    _displayGrid.Rows.Add(New Object() {_TimeStamp.ToString("HH:mm:ss"), "TX", _Telegram})
                    _displayGrid(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Blue
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Blue
                Case MessageType.NotAddressed                   'Incorrectly addressed response telegrams (foreign ID or no response)
                    SerialMonitorText = "RX " & _Telegram
                    _displayGrid.Rows.Add(New Object() {_TimeStamp.ToString("HH:mm:ss"), "RX", _Telegram})
                    _displayGrid(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray
                Case MessageType.Error                          'Error messages in red
                    SerialMonitorText = "Err " & _Telegram
                    _displayGrid.Rows.Add(New Object() {_TimeStamp.ToString("HH:mm:ss"), "Err", _Telegram})
                    _displayGrid(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Red
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Red
                Case MessageType.Warning                        'Warnings (not yet used) go in Orange
                    SerialMonitorText = "War " & _Telegram
                    _displayGrid.Rows.Add(New Object() {_TimeStamp.ToString("HH:mm:ss"), "War", _Telegram})
                    _displayGrid(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Orange
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Orange
                Case Else       'Empty red message
                    SerialMonitorText = "Empty " & _Telegram
                    _displayGrid.Rows.Add(New Object() {"", "", _Telegram})
                    _displayGrid(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray
            End Select
            ' Every grid entry, including errors, is also written to the log as a COMM event.
            LogFileModule.newLogEvent(LogFileModule.LogTypes.COMM, SerialMonitorText, Format(_TimeStamp, "dd.MM.yy HH:mm:ss.fff"))
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "   Local mbus Telegrams (IEC 870-5-2)"
    Friend Enum MBusFrame
        [Single] = 0
        [Short] = 1
        Control = 2
        [Long] = 3
    End Enum
    Friend Class MBusTelegram
        Friend Property Frame As MBusFrame               ' the frame type
        Friend Property WaitResp As Boolean             'Expecting a response
        Friend Property Length As Integer               'Expected length
        Friend Property Data As Byte()                  'Telegram in byte value
        Friend Property Telegram As String = ""               'Telegram prepared for display
        Friend Property Response As String = ""               'Response prepared for display
        Friend Property ErrorTxt As String              'error message
        Friend Property F27LimitActive As Boolean       'if true then the max F27 module address is reached and 
        ' the device no longer option further F27x connections
        Public Sub New()
            Length = 0
            ' Data starts with Length 0, so each builder must ReDim it to Tel.Length before
            ' writing bytes.
            ReDim Data(-1)                          'Empty array
        End Sub
    End Class
#End Region
End Class
