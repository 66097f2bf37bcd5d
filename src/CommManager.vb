' Simulates M-Bus slave devices on a serial port: incoming bytes are gathered into frames,
' checked, matched against a collection of meter records, and answered with an E5 acknowledgement
' or with a record's stored telegram. Received chunks arrive through DataReceived, or through a
' polling thread under Mono, and pass to testMBusTelegram, which keeps one frame's progress in the
' Tel structure between chunks. A timer started on a frame's first chunk throws away an unfinished
' frame when it elapses, and a single-count semaphore keeps the receive path and the timeout
' handler from working on Tel at the same time. Received, sent and error lines reach a
' DataGridView and the log through Invoke, and port status reaches a ToolStrip. OpenPort must
' succeed before anything arrives, and Counters supplies the records that replies are built from.
Imports System.IO.Ports
Imports System.Threading
Imports System.Timers

Public Class CommManager
    ''' <summary>
    ''' Port settings are kept as strings and parsed only in OpenPort, so an invalid value shows up
    ''' there as an open error rather than in the setter.
    ''' </summary>
    Private _baudRate As String = "2400"
    Private _parity As String = IO.Ports.Parity.Even.ToString()
    Private _stopBits As String = "1"
    Private _dataBits As String = "8"
    ''' <summary>
    ''' RTS and DTR hold the numbers set through the string properties, and OpenPort turns any
    ''' nonzero value into an enabled line.
    ''' </summary>
    Private _RTS As Integer = 0
    Private _DTR As Integer = 0
    Private _portName As String = "COM1"
    Private _timeout As Integer = 1000
    ''' <summary>
    ''' Hex sends received bytes into the M-Bus frame parser, and Text shows them raw. SendResponse
    ''' switches this to Hex.
    ''' </summary>
    Private _transType As TransmissionType
    Private _displayStatus As ToolStrip
    Private _displayGrid As DataGridView
    ''' <summary>
    ''' _msg, _type and _Telegram are shared scratch fields: the Display methods fill them, and
    ''' DoStatus and DoDisplay read them on the UI thread.
    ''' </summary>
    Private _msg As String = String.Empty
    Private _type As MessageType
    ''' <summary>
    ''' Frame timeout. It is armed with Interval = _timeout milliseconds when a frame's first chunk
    ''' arrives, and stopped when the frame completes or the parser is reset.
    ''' </summary>
    Private _timer As System.Timers.Timer
    Private _Telegram As String = String.Empty
    Private _TimeStamp As DateTime
    ''' <summary>
    ''' VB Collection of MBusRecord items, so its first item is Item(1). The broadcast address
    ''' &amp;HFE is answered as that first record.
    ''' </summary>
    Private _Counters As Collection
    ''' <summary>
    ''' Next telegram number, starting at 1, for each primary address; it is used to cycle through a
    ''' meter's telegrams. The &amp;HFD entry holds the pointer for the currently selected secondary
    ''' address.
    ''' </summary>
    Private _TelePnt As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' DoStatus indexes this by the MessageType value, so Incoming is Blue, Outgoing Green, Normal
    ''' Black, Warning Orange and Error Red.
    ''' </summary>
    Private MessageColor As Color() = New Color(4) {Color.Blue, Color.Green, Color.Black, Color.Orange, Color.Red}

    Private comPort As New SerialPort()
    ''' <summary>
    ''' Created only under Mono, on the first OpenPort there, and never replaced.
    ''' </summary>
    Private pollThread As Thread
    Private write As Boolean = True
    ''' <summary>
    ''' With a count of one it acts as a lock between the receive handler and the timer handler,
    ''' which run on different threads.
    ''' </summary>
    Private COMSemaphore As Semaphore
    ''' <summary>
    ''' The secondary-address selection received last. UsedAddress and getDataToSend compare records
    ''' against it.
    ''' </summary>
    Private Selection As MBusSelection

    Public Enum MessageType
        Incoming
        Outgoing
        Normal
        Warning
        [Error]
        NotAddressed
    End Enum
    Public Enum TransmissionType
        Text
        Hex
    End Enum
    Public Enum MBusFrame
        [Single]
        [Short]
        Control
        [Long]
    End Enum
    ''' <summary>
    ''' Tel.Status moves from Ready to Listening to Terminated. checkTelegram then replaces it with
    ''' the kind of reply to make, or with Error.
    ''' </summary>
    Public Enum MBusStatus
        Ready
        Listening
        Terminated
        [Error]
        NoAddress
        SendACK
        SendData
        NoReply
        Selection
    End Enum
    Public Enum MBusWait
        None
        Start
        CFiel
        AFiel
        CiFiel
        Data
        CRC
        [Stop]
    End Enum
    ''' <summary>
    ''' Parser state for the frame being assembled. It stays in Tel across DataReceived calls until
    ''' the frame completes, fails or times out.
    ''' </summary>
    Private Structure MBusTelegram
        Public Status As MBusStatus
        Public Frame As MBusFrame
        Public Waiting As MBusWait
        Public Address As Integer
        Public CField As Integer
        Public Length As Integer
        Public Data As Byte()
        Public Telegram As String
        Public ErrorTxt As String
    End Structure
    ''' <summary>
    ''' rxBuffer holds only the chunk from the latest read. txBuffer holds the reply to send, or
    ''' Nothing when getDataToSend found none.
    ''' </summary>
    Private rxBuffer As Byte()
    Private txBuffer As Byte()
    Private Tel As MBusTelegram

#Region "public properties"
    Public Property BaudRate() As String
        Get
            Return _baudRate
        End Get
        Set(value As String)
            _baudRate = value
        End Set
    End Property
    Public Property Parity() As String
        Get
            Return _parity
        End Get
        Set(value As String)
            _parity = value
        End Set
    End Property
    Public Property StopBits() As String
        Get
            Return _stopBits
        End Get
        Set(value As String)
            _stopBits = value
        End Set
    End Property
    Public Property DataBits() As String
        Get
            Return _dataBits
        End Get
        Set(value As String)
            _dataBits = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as strings for the UI. The setter's CInt accepts numeric text such as "1" and throws
    ''' on anything else, and the getter returns the stored number as text.
    ''' </summary>
    Public Property DTR() As String
        Get
            Return _DTR
        End Get
        Set(value As String)
            _DTR = CInt(value)
        End Set
    End Property
    Public Property RTS() As String
        Get
            Return _RTS
        End Get
        Set(value As String)
            _RTS = CInt(value)
        End Set
    End Property
    Public Property PortName() As String
        Get
            Return _portName
        End Get
        Set(value As String)
            _portName = value
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            Return _timeout
        End Get
        Set(value As Integer)
            _timeout = value
        End Set
    End Property
    Public Property CurrentTransmissionType() As TransmissionType
        Get
            Return _transType
        End Get
        Set(value As TransmissionType)
            _transType = value
        End Set
    End Property
    Public Property DisplayWindow() As ToolStrip
        Get
            Return _displayStatus
        End Get
        Set(value As ToolStrip)
            _displayStatus = value
        End Set
    End Property
    Public Property DisplayTelegrams() As DataGridView
        Get
            Return _displayGrid
        End Get
        Set(value As DataGridView)
            _displayGrid = value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return _msg
        End Get
        Set(value As String)
            _msg = value
        End Set
    End Property
    Public Property Type() As MessageType
        Get
            Return _type
        End Get
        Set(value As MessageType)
            _type = value
        End Set
    End Property
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return comPort.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Write-only. Without records, every primary address is treated as unknown and &amp;HFD
    ''' selections never match.
    ''' </summary>
    Public WriteOnly Property Counters() As Collection
        Set(value As Collection)
            _Counters = value
        End Set
    End Property
    Public Property TelePnt() As Dictionary(Of Integer, Integer)
        Get
            Return _TelePnt
        End Get
        Set(value As Dictionary(Of Integer, Integer))
            _TelePnt = value
        End Set
    End Property
#End Region

#Region "constructor"
    ''' <summary>
    ''' Stores the port settings as given, to be parsed later in OpenPort. It wires DataReceived and
    ''' the timer's Elapsed event to their handlers and starts with a selection made by
    ''' MBusSelection's parameterless constructor.
    ''' </summary>
    Friend Sub New(ByVal baud As String, ByVal par As String, ByVal sBits As String, ByVal dBits As String, ByVal name As String, ByVal tstr As ToolStrip)
        _baudRate = baud
        _parity = par
        _stopBits = sBits
        _dataBits = dBits
        _portName = name
        _displayStatus = tstr
        _timer = New System.Timers.Timer()
        AddHandler comPort.DataReceived, AddressOf comPort_DataReceived
        AddHandler _timer.Elapsed, AddressOf comPort_Timeout
        COMSemaphore = New Semaphore(1, 1)
        Selection = New MBusSelection()
    End Sub
    Public Sub New()
        _baudRate = "2400"
        _parity = IO.Ports.Parity.Even.ToString()
        _stopBits = "1"
        _dataBits = "8"
        _portName = "COM1"
        _RTS = 0
        _DTR = 0
        _displayStatus = Nothing
        _timer = New System.Timers.Timer()
        AddHandler comPort.DataReceived, AddressOf comPort_DataReceived
        AddHandler _timer.Elapsed, AddressOf comPort_Timeout
        COMSemaphore = New Semaphore(1, 1)
        ' Reads such as _TelePnt(&HFD) in getDataToSend throw when the key is missing, so the &HFD
        ' entry exists from the start; IsSelection also sets it to 1.
        _TelePnt = New Dictionary(Of Integer, Integer)
        _TelePnt.Add(&HFD, 1)
        _TelePnt.Add(&HFE, 1)
    End Sub
#End Region

#Region "Read Telegram"
    ''' <summary>
    ''' Tel = Nothing returns every field of the structure to its default before the state is set,
    ''' so no address, frame type or error text from the last frame survives. Stopping the timer
    ''' keeps a timeout from firing for a frame that no longer exists.
    ''' </summary>
    Private Sub resetTelegram()
        Try
            Tel = Nothing
            Tel.Status = MBusStatus.Ready
            Tel.Waiting = MBusWait.Start
            Tel.Telegram = ""
            Tel.Length = 0
            ' An empty array, so that Length and Data agree at zero.
            Tel.Data = New Byte(-1) {}
            _timer.Stop()
        Catch d As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sends txBuffer as it stands and shows it as an outgoing hex row. Only a FormatException is
    ''' handled here; other failures, such as writing to a closed port, reach the handler in
    ''' testMBusTelegram.
    ''' </summary>
    Public Sub SendResponse()
        _transType = TransmissionType.Hex
        Try
            _Telegram = ByteToHex(txBuffer)
            comPort.Write(txBuffer, 0, txBuffer.Length)
            _type = MessageType.Outgoing
            DisplayData(_type, _Telegram)
        Catch frmtEx As FormatException
            _type = MessageType.Error
            DisplayData(_type, frmtEx.Message)
        End Try
    End Sub
#End Region

#Region "Transmission Conversion"
    ''' <summary>
    ''' Turns a hex string such as "105B" into {&amp;H10, &amp;H5B}. The even-length test runs
    ''' before spaces are removed, so "10 5B" (five characters) is rejected and sets _msg, _type and
    ''' write instead.
    ''' </summary>
    Private Function HexToByte(ByVal msg As String) As Byte()
        ' remove any spaces from the string
        If msg.Length Mod 2 = 0 Then
            _msg = msg
            _msg = msg.Replace(" ", "")
            'create a byte array the length of the divided by 2 (Hex is 2 characters in length)
            Dim comBuffer As Byte() = New Byte(CInt(_msg.Length / 2 - 1)) {}
            ' loop through the length of the provided string convert each set of 2 digits to a byte and add to the array
            For i As Integer = 0 To _msg.Length - 1 Step 2
                ' Each pass reads characters i and i+1. With "105B", i = 0 gives &H10 and i = 2
                ' gives &H5B.
                comBuffer(CInt(i / 2)) = Convert.ToByte(_msg.Substring(i, 2), 16)
            Next

            write = True
            ' return the array
            Return comBuffer
        Else
            _msg = "Invalid format"
            _type = MessageType.Error
            write = False
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Each byte becomes two uppercase hex digits plus a space, so {&amp;H10, &amp;H5B} gives "10
    ''' 5B " with a trailing space. This is the form shown in the grid and written to the log.
    ''' </summary>
    Private Function ByteToHex(ByVal comByte As Byte()) As String
        ' create a new StringBuilder object
        Dim builder As New System.Text.StringBuilder(comByte.Length * 3)
        ' loop through each byte in the array
        For Each data As Byte In comByte
            ' convert the byte to a string and add to the stringbuilder

            builder.Append(Convert.ToString(data, 16).PadLeft(2, "0"c).PadRight(3, " "c))

        Next
        ' return the converted value
        Return builder.ToString().ToUpper()
    End Function
#End Region

#Region "DISPLAY DATA"
    <STAThread()> _
    Private Sub DisplayStatus(ByVal type As MessageType, ByVal msg As String)
        ' DoStatus reads _msg and _type, so both take the values to show before this call.
        _type = type
        _msg = msg
        ' Invoke blocks the calling thread until DoStatus has run on the strip's UI thread.
        _displayStatus.Invoke(New EventHandler(AddressOf DoStatus))
    End Sub
    <STAThread()> _
    Private Sub DisplayData(ByVal type As MessageType, ByVal sTel As String)
        _Telegram = sTel
        _type = type
        ' _Telegram and _type are written first, then Invoke waits until DoDisplay has added the
        ' row. A receive thread therefore stays here while the UI thread is busy.
        _displayGrid.Invoke(New EventHandler(AddressOf DoDisplay))
    End Sub
#End Region

#Region "OPEN / CLOSE PORT"
    Public Function OpenPort() As Boolean
        Try
            ' Closing first lets the new settings take effect when OpenPort is called on a port
            ' that is already open.
            If comPort.IsOpen = True Then
                comPort.Close()
            End If
            comPort.BaudRate = Integer.Parse(_baudRate)
            comPort.DataBits = Integer.Parse(_dataBits)
            ' Enum.Parse accepts the member names that SetStopBitValues and SetParityValues put in
            ' the combo boxes, such as "One" or "Even", and numeric text such as "1". Anything
            ' else throws and lands in the Catch.
            comPort.StopBits = DirectCast([Enum].Parse(GetType(IO.Ports.StopBits), _stopBits), IO.Ports.StopBits)
            comPort.Parity = DirectCast([Enum].Parse(GetType(IO.Ports.Parity), _parity), IO.Ports.Parity)
            comPort.DtrEnable = Convert.ToBoolean(_DTR)
            comPort.RtsEnable = Convert.ToBoolean(_RTS)
            comPort.PortName = _portName
            comPort.Open()
            ' Mono's SerialPort never raises DataReceived; there one background thread polls the
            ' port and calls the handler while bytes wait.
            If IsNothing(pollThread) And Not IsNothing(System.Type.GetType("Mono.Runtime")) Then
                pollThread = New Thread(AddressOf pollPort)
                pollThread.IsBackground = True
                pollThread.Start()
            End If
            _type = MessageType.Normal
            _msg = comPort.PortName + " is open at " & DateTime.Now
            DisplayStatus(_type, _msg)
            ' The timer stays off until a frame's first chunk arrives, and resetTelegram leaves
            ' the parser waiting for a start byte.
            _timer.Enabled = False
            _timer.Interval = _timeout
            resetTelegram()
            Return True
        Catch ex As Exception
            ' A failure while parsing the settings or opening the port is shown on the status
            ' strip and returned as False.
            _msg = "Open " + comPort.PortName & " Port Error : " & ex.Message
            DisplayStatus(MessageType.Error, _msg)
            Return False
        End Try
    End Function
    Public Sub ClosePort()
        If comPort.IsOpen Then
            _msg = comPort.PortName + " closed at " & DateTime.Now
            _type = MessageType.Normal
            DisplayStatus(_type, _msg)
            ' A receive thread may be waiting in DisplayData for this UI thread while Close waits
            ' for that thread, so the port closes on another thread while this one handles messages.
            Dim closer As New Thread(AddressOf comPort.Close)
            closer.Start()
            ' Join(10) waits at most 10 ms per pass. DoEvents in between lets a pending Invoke
            ' from the receive thread run, so that thread can leave and Close can finish.
            While Not closer.Join(10)
                Application.DoEvents()
            End While
        End If
    End Sub

#End Region

#Region "SET PORT PROPERTIES METHOD"
    ''' <summary>
    ''' Fills the combo with the enum's member names, the same strings OpenPort parses back. The
    ''' argument must be a ComboBox, or DirectCast throws.
    ''' </summary>
    Public Sub SetParityValues(ByVal combo As Object)
        For Each str As String In [Enum].GetNames(GetType(IO.Ports.Parity))
            DirectCast(combo, ComboBox).Items.Add(str)
        Next
    End Sub
    Public Sub SetStopBitValues(ByVal combo As Object)
        For Each str As String In [Enum].GetNames(GetType(IO.Ports.StopBits))
            DirectCast(combo, ComboBox).Items.Add(str)
        Next
    End Sub
    ''' <summary>
    ''' Lists the port names present at the time of the call; a port added later appears only after
    ''' another call.
    ''' </summary>
    Public Sub SetPortNameValues(ByVal combo As Object)
        For Each str As String In SerialPort.GetPortNames()
            DirectCast(combo, ComboBox).Items.Add(str)
        Next
    End Sub
#End Region

#Region "COMM PORT Eventhandler"
    ''' <summary>
    ''' SerialPort calls this on a pool thread, and pollPort calls it under Mono. In Hex mode
    ''' everything buffered is read as one chunk, which may hold part of a frame, a whole frame or
    ''' more than one frame.
    ''' </summary>
    Private Sub comPort_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
        Dim inBufStr As String
        Dim inBufCount As Integer
        Select Case _transType
            Case TransmissionType.Text
                ' handle text based data
                inBufStr = comPort.ReadExisting()
                _type = MessageType.Incoming
                DisplayData(_type, inBufStr) ' write to the terminal window
            Case TransmissionType.Hex
                inBufCount = comPort.BytesToRead
                ' ReDim to BytesToRead - 1 gives an array of exactly the buffered count. With 0
                ' bytes it is empty, and testMBusTelegram returns at once.
                ReDim rxBuffer(inBufCount - 1)
                comPort.Read(rxBuffer, 0, inBufCount)
                _type = MessageType.Incoming
                testMBusTelegram()
            Case Else
                ' handle text based data
                comPort.ReadExisting()
                _type = MessageType.Incoming
                DisplayData(_type, "Unknow Transmission Type !") ' write to the terminal window
        End Select
    End Sub
    Private Sub pollPort()
        Do
            Try
                ' Passes Nothing for the event args, which the handler never reads. Errors are
                ' swallowed so the loop keeps running across a close or a failed read.
                If comPort.IsOpen AndAlso comPort.BytesToRead > 0 Then comPort_DataReceived(comPort, Nothing)
            Catch ex As Exception
            End Try
            ' The 10 ms pause between checks limits the extra delay a chunk sees under Mono.
            Thread.Sleep(10)
        Loop
    End Sub
    ''' <summary>
    ''' Elapsed fires when a frame has not completed within Interval after its first chunk. The
    ''' half-built frame is discarded and a "Timeout" error row is shown.
    ''' </summary>
    Private Sub comPort_Timeout()
        Try
            ' Elapsed runs on a pool thread, so it waits for the frame being assembled.
            COMSemaphore.WaitOne()
            resetTelegram()
            DisplayData(MessageType.Error, "Timeout")
        Catch f As Exception
        Finally
            COMSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Frame state machine. In Ready the first byte picks the frame type and arms the timer, and in
    ''' Listening each chunk is appended. Once the frame is complete it is checked and answered, and
    ''' the parser returns to Ready.
    ''' </summary>
    Private Sub testMBusTelegram()
        Dim tot As Integer
        Dim x As Integer
        Try
            COMSemaphore.WaitOne()
            ' An empty read leaves the state untouched, and the Finally block still releases the
            ' semaphore.
            If rxBuffer.Length = 0 Then
                Return
            End If
            If Tel.Status = MBusStatus.Ready Then
                Tel.Status = MBusStatus.Listening
                _timer.Interval = _timeout
                _timer.Start()
                ' &H10 starts a short frame and &H68 a long frame. &HE5 is a single-byte frame,
                ' like the acknowledgement this class sends, and is shown and then discarded. Any
                ' other first byte causes the chunk to be dropped as unexpected data.
                Select Case rxBuffer(0)
                    Case &H10
                        Tel.Frame = MBusFrame.Short
                        '(1) Start
                        '(1) Control
                        '(1) Address
                        '(1) Checksum
                        '(1) Stop -->5 Bytes
                        Tel.Data = rxBuffer
                        Tel.Length = Tel.Data.Length
                        ' A short frame split across reads waits here in Listening for the rest.
                        ' For example, a first chunk of 10 5B leaves Length = 2 until three more
                        ' bytes arrive.
                        If (Tel.Length < 5) Then
                            Tel.Status = MBusStatus.Listening
                            GoTo EndReceive
                        Else
                            GoTo Terminated
                        End If
                    Case &H68
                        Tel.Frame = MBusFrame.Long
                        Tel.Data = rxBuffer
                        Tel.Length = Tel.Data.Length
                        GoTo Terminated
                    Case &HE5
                        Tel.Frame = MBusFrame.Single
                        Tel.Status = MBusStatus.Terminated
                        DisplayData(MessageType.Incoming, "E5")
                        resetTelegram()
                        Return
                    Case Else
                        Tel.Status = MBusStatus.Error
                        Tel.Telegram = ByteToHex(rxBuffer)
                        DisplayData(MessageType.Error, "Unexptected data: " + Tel.Telegram)
                        resetTelegram()
                        Return
                End Select
            ElseIf Tel.Status = MBusStatus.Listening Then
                ' tot keeps the old length as the offset where the new chunk is copied. With 2
                ' bytes held and a 3-byte chunk, Length becomes 5 and the copy fills Data(2) to
                ' Data(4).
                tot = Tel.Length
                Tel.Length += rxBuffer.Length
                ReDim Preserve Tel.Data(Tel.Length - 1)
' A long frame's first chunk, or a short frame complete in its first chunk, jumps here with tot = 0.
' Tel.Data is rxBuffer itself, so the copy rewrites the same bytes and only the length test below
' matters.
Terminated:
                For x = 0 To (rxBuffer.Length - 1)
                    Tel.Data(tot + x) = rxBuffer(x)
                Next
                If (Tel.Frame = MBusFrame.Short) Then
                    'expect length Tel.Length = 5
                    If (Tel.Length >= 5) Then
                        ' Bytes past the fifth stay in Data, but Length = 5 keeps checkTelegram's
                        ' length and checksum tests on the first five.
                        Tel.Length = 5

                        Tel.Status = MBusStatus.Terminated
                    End If
                Else
                    ' Once three bytes are in, Data(1) is the length field. The frame is complete
                    ' at that value plus 6 bytes, so a frame starting 68 0B 0B 68 needs 11 + 6 =
                    ' 17 bytes.
                    If (Tel.Length > 2) Then
                        tot = (Tel.Data(1))
                        If Tel.Length >= tot + 6 Then

                            Tel.Status = MBusStatus.Terminated
                        End If
                    End If
                End If
EndReceive:
            End If
            ' While the frame is still Listening nothing is answered, and the timer keeps running.
            If (Tel.Status = MBusStatus.Terminated) Then
                _timer.Stop()
                Tel.Telegram = ByteToHex(Tel.Data)
                ' checkTelegram sets Tel.Status to the reply to make and may change Tel.Address to
                ' the record that answers.
                If (checkTelegram() = True) Then
                    Select Case Tel.Status
                        Case MBusStatus.SendACK
                            DisplayData(MessageType.Incoming, Tel.Telegram)
                            ' The single byte E5 acknowledges the frame.
                            txBuffer = New Byte(0) {}
                            txBuffer(0) = &HE5
                            SendResponse()
                        Case MBusStatus.SendData
                            DisplayData(MessageType.Incoming, Tel.Telegram)
                            ' Fills txBuffer from the record chosen for Tel.Address, or for the
                            ' current Selection, and advances that meter's telegram pointer.
                            getDataToSend()
                            ' No reply is sent when no telegram was prepared for the request.
                            If Not IsNothing(txBuffer) Then SendResponse()
                        Case MBusStatus.NoReply
                            DisplayData(MessageType.Incoming, Tel.Telegram)
                        Case MBusStatus.NoAddress
                            DisplayData(MessageType.NotAddressed, Tel.Telegram)
                        Case MBusStatus.Selection
                            DisplayData(MessageType.Incoming, Tel.Telegram)
                            resetTelegram()
                        Case MBusStatus.Error
                            DisplayData(MessageType.Error, Tel.ErrorTxt)
                    End Select
                Else
                    DisplayData(MessageType.Error, Tel.ErrorTxt)
                End If
                ' Reached after every completed frame, whatever the outcome, so the next chunk
                ' starts a fresh frame.
                resetTelegram()
            End If
        Catch exx As Exception
            MsgBox(exx.Message)
            DisplayData(MessageType.Error, exx.Message)
        Finally
            COMSemaphore.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Validates the assembled frame and, on success, records the reply to make in Tel.Status.
    ''' False means Tel.ErrorTxt says why, and the caller shows the frame as an error.
    ''' </summary>
    Private Function checkTelegram() As Boolean
        Try
            Dim cs As Integer
            Dim i As Integer
            If (Tel.Frame = MBusFrame.Short) Then
                If (Tel.Data(0) <> &H10) Then
                    Tel.Status = MBusStatus.Error
                    Tel.ErrorTxt = "Invalid Start Byte"
                    LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                    Return False
                End If
                If (Tel.Length <> 5) Then
                    Tel.Status = MBusStatus.Error
                    Tel.ErrorTxt = "Invalid Telegram Length"
                    LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                    Return False
                End If
                If (Tel.Data(4) <> &H16) Then
                    Tel.Status = MBusStatus.Error
                    Tel.ErrorTxt = "Invalid Stop Byte"
                    LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                    Return False
                End If
                ' In a short frame, byte 1 is the control field and byte 2 the address; the
                ' address and control tests below use them.
                Tel.Address = Tel.Data(2)
                Tel.CField = Tel.Data(1)
                cs = 0
                ' The checksum is the sum of the control and address bytes modulo 256. For 10 5B
                ' 01 5C 16 that is 5B + 01 = 5C, which matches byte 3.
                For i = 1 To Tel.Length - 3
                    cs = cs + Tel.Data(i)
                    cs = cs Mod 256
                Next
                If (Tel.Data(Tel.Length - 2) <> cs) Then
                    Tel.ErrorTxt = "Invalid CheckSum"
                    LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                    Return False
                End If
            ElseIf (Tel.Frame = MBusFrame.Long) Then
                If (Tel.Length >= 9) Then
                    If (Tel.Data(0) <> &H68) Then
                        Tel.Status = MBusStatus.Error
                        Tel.ErrorTxt = "Invalid Start Byte"
                        LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, Tel.ErrorTxt, "")
                        Return False
                    End If
                    If (Tel.Data(1) = Tel.Data(2)) Then
                        ' The length field must equal the total length minus the four header bytes
                        ' and the checksum and stop bytes. A frame with L = &H0B must therefore be
                        ' 17 bytes long.
                        If (Tel.Data(1) <> Tel.Length - 6) Then
                            Tel.Status = MBusStatus.Error
                            Tel.ErrorTxt = String.Format("Invalid Length (indicated in byte 1 and 2: {0}, received {1} bytes --> expect {2})", Tel.Data(1), Tel.Length, Tel.Data(1) + 6)
                            LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")

                            Return False
                        End If
                    Else
                        Tel.Status = MBusStatus.Error
                        Tel.ErrorTxt = "Invalid L Field"
                        LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                        Return False
                    End If
                    i = Tel.Length - 1
                    If (Tel.Data(i) <> &H16) Then
                        Tel.Status = MBusStatus.Error
                        Tel.ErrorTxt = "Invalid Stop Byte"
                        LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                        Return False
                    End If
                    ' A valid selection frame replaces Selection here, before UsedAddress compares
                    ' records against it.
                    If (IsSelection(Tel) = True) Then
                        LogFileModule.newLogEvent(LogFileModule.LogTypes.INFO, "checkTelegram: Selection frame for ID " & Selection.ID, "")
                    End If
                End If
                Tel.Address = Tel.Data(5)
                Tel.CField = Tel.Data(4)
                cs = 0
                ' The long-frame checksum runs from the control field at index 4 to the byte
                ' before the checksum, modulo 256.
                For i = 4 To Tel.Length - 3
                    cs = cs + Tel.Data(i)
                    cs = cs Mod 256
                Next
                If (Tel.Data(Tel.Length - 2) <> cs) Then
                    Tel.ErrorTxt = "Invalid CheckSum"
                    LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                    Return False
                End If
            Else
                Tel.Status = MBusStatus.Error
                Tel.ErrorTxt = "Invalid Telegram Length"
                LogFileModule.newLogEvent(LogFileModule.LogTypes.WARN, "checkTelegram: " & Tel.ErrorTxt, "")
                Return False
            End If
            ' Only an address that UsedAddress accepts gets a reply; every other address ends as
            ' NoReply and is shown without an answer.
            If (UsedAddress(Tel.Address) = True) Then
                Select Case Tel.CField
                    ' Control &H40 is acknowledged and restarts the answering meter's telegram
                    ' cycle at 1. A pointer entry is added for an address not yet present.
                    Case &H40
                        Tel.Status = MBusStatus.SendACK
                        Dim rec As MBusRecord
                        If (Tel.Address = &HFE) Then
                            ' With the broadcast address &HFE, the first record in Counters stands
                            ' in as the addressed meter.
                            rec = CType(_Counters.Item(1), MBusRecord)
                            Tel.Address = rec.Address
                        End If
                        If _TelePnt.ContainsKey(Tel.Address) Then
                            _TelePnt(Tel.Address) = 1
                        Else
                            _TelePnt.Add(Tel.Address, 1)
                        End If
                    ' &H5B, &H7B and &H4B are answered with a record's telegram, and every other
                    ' control value gets the E5 acknowledgement.
                    Case &H5B, &H7B
                        Tel.Status = MBusStatus.SendData
                    Case &H4B ' SND_UD2
                        Tel.Status = MBusStatus.SendData
                    Case Else
                        Tel.Status = MBusStatus.SendACK
                End Select
            Else
                Tel.Status = MBusStatus.NoReply
            End If
            Return True
        Catch ex As Exception
            Tel.ErrorTxt = "checkTelegram Error : " + ex.Message
            Tel.Status = MBusStatus.Error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recognises a secondary-address selection: length field 11, address &amp;HFD, and byte 6
    ''' equal to &amp;H52 or &amp;H38, laid out as in the sample above. The eight bytes from index 7
    ''' become the new Selection, and the &amp;HFD pointer restarts at 1. The ByRef parameter
    ''' shadows the Tel field, and an index error just returns False.
    ''' </summary>
    Private Function IsSelection(ByRef Tel As MBusTelegram) As Boolean
        Try
            ' Test 53 FD 52 ser_no man gen medium control CS 16
            ' 68 0B 0B 68 53 FD 52 44796502 4904 40 81 16
            ' 1     2     3     4     5     6 7        11     12    13 14
            If Tel.Data(1) = 11 Then
                If CInt(Tel.Data(5)) = &HFD Then
                    If Tel.Data(6) = &H52 Or Tel.Data(6) = &H38 Then
                        Dim dataArr(7) As Byte
                        ' In the sample 68 0B 0B 68 53 FD 52 …, index 7 is the first byte after
                        ' 52, so the copy takes indices 7 to 14.
                        Array.Copy(Tel.Data, 7, dataArr, 0, 8)
                        Selection = New MBusSelection(dataArr)

                        TelePnt(&HFD) = 1

                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the simulator answers Add. &amp;HFE is always answered and &amp;HFF never.
    ''' &amp;HFD is answered when a non-empty record matches Selection, and any other value when a
    ''' non-empty record has that primary address. Records whose Bytes string is empty are skipped
    ''' in every search.
    ''' </summary>
    Private Function UsedAddress(ByVal Add As Integer) As Boolean
        Dim rec As MBusRecord
        Try
            If (Add = &HFE) Then
                Return True
            ElseIf (Add = &HFF) Then
                Tel.Status = MBusStatus.NoReply
                Return False
            ElseIf (Add = &HFD) Then
                If Not (IsNothing(_Counters)) Then
                    For Each rec In _Counters
                        If (rec.Bytes.Length <> 0) Then
                            If (Selection.matches(rec) = True) Then
                                LogFileModule.newLogEvent(LogFileModule.LogTypes.INFO, "checkTelegram: Selected ID " & Selection.ID & " is in simulator file.", "")
                                Return True
                            End If
                        End If
                    Next
                End If
                LogFileModule.newLogEvent(LogFileModule.LogTypes.INFO, "checkTelegram: Selected ID " & Selection.ID & " NOT found in simulator file.", "")
                Return False
            Else
                If Not (IsNothing(_Counters)) Then
                    For Each rec In _Counters
                        If (rec.Bytes.Length <> 0) Then
                            If (rec.Address = Add) Then
                                LogFileModule.newLogEvent(LogFileModule.LogTypes.INFO, "checkTelegram: Primary address " & Add & " found in simulator file.", "")
                                Return True
                            End If
                        End If
                    Next
                End If
                LogFileModule.newLogEvent(LogFileModule.LogTypes.INFO, "checkTelegram: Primary address " & Add & " NOT found in simulator file.", "")
                Tel.Status = MBusStatus.NoAddress
                Return False
            End If
        Catch ex As Exception
            Tel.ErrorTxt = "checkTelegram Error : " + ex.Message
            Tel.Status = MBusStatus.Error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds txBuffer for the addressed meter and leaves it Nothing when no record applies. A
    ''' meter may have several records with the same address, numbered by TeleNum up to TeleMax;
    ''' _TelePnt decides which one answers and advances on each request.
    ''' </summary>
    Private Sub getDataToSend()
        Dim rec As MBusRecord
        Dim lastTel As Boolean = False
        txBuffer = Nothing
        Try
            If Not (IsNothing(_Counters)) Then
                If (Tel.Address = &HFE) Then
                    rec = CType(_Counters.Item(1), MBusRecord)
                    Tel.Address = rec.Address
                End If
                If Tel.Address = &HFD Then
                    For Each rec In _Counters
                        If (rec.Bytes.Length <> 0) Then
                            If (Selection.matches(rec) = True) Then
                                Tel.Address = rec.Address
                                ' The selected meter's pointer is taken from the shared &HFD entry
                                ' and written back below. Repeated requests through &HFD therefore
                                ' continue one cycle, even though the address is looked up again
                                ' each time.
                                _TelePnt(Tel.Address) = _TelePnt(&HFD)
                                If (rec.TeleMax > 1) Then
                                    ' A pointer outside 1 to TeleMax restarts at 1; for example, 5
                                    ' with TeleMax 3 becomes 1.
                                    If ((_TelePnt(Tel.Address) > rec.TeleMax) Or _TelePnt(Tel.Address) < 1) Then _TelePnt(Tel.Address) = 1
                                    If (rec.TeleNum >= _TelePnt(Tel.Address)) Then
                                        If (_TelePnt(Tel.Address) < rec.TeleMax) Then
                                            _TelePnt(Tel.Address) += 1
                                        Else
                                            _TelePnt(Tel.Address) = 1
                                            lastTel = True
                                        End If
                                    Else
                                        Continue For
                                    End If
                                Else
                                    ' With TeleMax of 1 or less, the meter's one telegram is
                                    ' always sent as the last one.
                                    _TelePnt(Tel.Address) = 1
                                    lastTel = True
                                End If
                                _TelePnt(&HFD) = _TelePnt(Tel.Address)
                                prepareTxBuffer(rec, lastTel)
                                Exit For
                            End If
                        End If
                    Next
                Else
                    For Each rec In _Counters
                        If (rec.Bytes.Length <> 0) Then
                            If (rec.Address = Tel.Address) Then
                                ' Same cycling as the secondary-address branch, keyed by the
                                ' primary address.
                                If Not _TelePnt.ContainsKey(Tel.Address) Then _TelePnt.Add(Tel.Address, 1)
                                If (rec.TeleMax > 1) Then
                                    If ((_TelePnt(Tel.Address) > rec.TeleMax) Or _TelePnt(Tel.Address) < 1) Then _TelePnt(Tel.Address) = 1
                                    ' The first record in collection order whose TeleNum is at
                                    ' least the pointer answers, so records must appear in TeleNum
                                    ' order. With TeleMax 3 and records 1, 2 and 3: pointer 1
                                    ' sends record 1 and moves to 2. The next request skips record
                                    ' 1, sends record 2 and moves to 3. The one after sends record
                                    ' 3, wraps to 1 and marks it the last telegram.
                                    If (rec.TeleNum >= _TelePnt(Tel.Address)) Then
                                        If (_TelePnt(Tel.Address) < rec.TeleMax) Then
                                            _TelePnt(Tel.Address) += 1
                                        Else
                                            _TelePnt(Tel.Address) = 1
                                            lastTel = True
                                        End If
                                    Else
                                        Continue For
                                    End If
                                Else
                                    _TelePnt(Tel.Address) = 1
                                    lastTel = True
                                End If
                                prepareTxBuffer(rec, lastTel)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            LogFileModule.newLogEvent(LogFileModule.LogTypes.EROR, "getDataToSend error: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Converts rec.Bytes, a hex string without spaces, into txBuffer and then recomputes the last
    ''' two bytes as the checksum and the &amp;H16 stop byte.
    ''' </summary>
    Private Sub prepareTxBuffer(ByRef rec As MBusRecord, ByVal bIsLastTel As Boolean)
        Dim byteBuf As Byte

        Try
            ' A 40-character string gives lenTel = 20. Indices 0 to 17 come from the string, index
            ' 18 is the checksum over indices 4 to 17, and index 19 is &H16, so the string's last
            ' two byte pairs are replaced.
            Dim lenTel As Integer = rec.Bytes.Length \ 2
            ReDim txBuffer(0 To lenTel - 1)
            Dim i As Integer
            Dim cs As Integer = 0
            For i = 0 To lenTel - 3

                byteBuf = Convert.ToByte(rec.Bytes.Substring(i * 2, 2), 16)
                If bIsLastTel Then
                    ' On the last telegram of a cycle, the byte just before the checksum is sent
                    ' as 0 when it is 31 in the record.
                    If (i = lenTel - 3) Then
                        If (byteBuf = 31) Then byteBuf = 0
                    End If
                End If
                If (i >= 4) Then
                    cs = cs + byteBuf
                    cs = cs Mod 256
                End If
                txBuffer(i) = byteBuf
            Next
            ' cs stays below 256 because of the Mod above, so it fits in a byte.
            txBuffer(lenTel - 2) = cs
            txBuffer(lenTel - 1) = &H16

        Catch ex As Exception
            ' For a malformed record no reply is sent, because testMBusTelegram skips SendResponse
            ' when txBuffer is Nothing.
            txBuffer = Nothing
            LogFileModule.newLogEvent(LogFileModule.LogTypes.EROR, "prepareTxBuffer error: " & ex.Message, "")
        End Try
    End Sub
#End Region


#Region "DISPLAY WINDOW"
    ''' <summary>
    ''' Runs on the strip's UI thread through Invoke. The strip must contain an item named
    ''' "tssStatus".
    ''' </summary>
    Private Sub DoStatus(ByVal sender As Object, ByVal e As EventArgs)
        _displayStatus.Items("tssStatus").ForeColor = MessageColor(_type)
        _displayStatus.Items("tssStatus").Text = _msg
    End Sub
    Private Sub DoDisplay(ByVal sender As Object, ByVal e As EventArgs)
        Dim msgStr As String = String.Empty
        Try
            ' build a message string
            If _displayGrid.Rows.Count > 1000 Then _displayGrid.Rows.RemoveAt(0)
            ' The grid shows 24-hour time; the log entry below adds the date and milliseconds.
            _TimeStamp = Now
            ' Each type adds a row with a short tag and its own colour. Normal falls through to
            ' Case Else and gets a row with no time or tag.
            Select Case _type
                Case MessageType.Incoming
                    msgStr = "RX " & _Telegram
                    _displayGrid.Rows.Add(_TimeStamp.ToString("HH:mm:ss"), "RX", _Telegram)
                    _displayGrid.Item(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Green
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Green

                Case MessageType.Outgoing
                    msgStr = "TX " & _Telegram
                    _displayGrid.Rows.Add(_TimeStamp.ToString("HH:mm:ss"), "TX", _Telegram)
                    _displayGrid.Item(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Blue
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Blue

                Case MessageType.NotAddressed
                    msgStr = "RX " & _Telegram
                    _displayGrid.Rows.Add(_TimeStamp.ToString("HH:mm:ss"), "RX", _Telegram)
                    _displayGrid.Item(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray

                Case MessageType.[Error]
                    msgStr = "Err " & _Telegram
                    _displayGrid.Rows.Add(_TimeStamp.ToString("HH:mm:ss"), "Err", _Telegram)
                    _displayGrid.Item(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Red
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Red
                Case MessageType.Warning
                    msgStr = "War " & _Telegram
                    _displayGrid.Rows.Add(_TimeStamp.ToString("HH:mm:ss"), "War", _Telegram)
                    _displayGrid.Item(1, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Orange
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Orange

                Case Else
                    msgStr = "Empty " & _Telegram
                    _displayGrid.Rows.Add("", "", _Telegram)
                    _displayGrid.Item(2, _displayGrid.Rows.Count - 1).Style.ForeColor = Color.Gray

            End Select
            ' Each grid row is also written to the log as msgStr. Failures here are swallowed, so
            ' a display error never reaches the receive thread.
            LogFileModule.newLogEvent(LogFileModule.LogTypes.COMM, msgStr, Format(_TimeStamp, "dd.MM.yy HH:mm:ss.fff"))

        Catch d As Exception
        End Try
    End Sub
#End Region

End Class
