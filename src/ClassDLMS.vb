Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' The DLMS (IEC 62056-21) channel of a scanner window. GetDLMSData sends the readout request on
''' port "COM" &amp; COM and returns at once; a reading thread then takes the meter's
''' identification line and its data block (STX, lines, ETX, BCC) and raises ReceivedVals for the
''' request, each line received and each error, with the numbers of frmScanner.MessageType.
''' ReceivedVals is raised on the reading thread, except for the request and for port errors.
''' </summary>
Public Class ClassDLMS

    Public Class ReceiveEventArgs
        Inherits EventArgs
        Public EventTime As Date
        Public Type As Integer
        Public Data As String
    End Class

    Public Event ReceivedVals(ByVal sender As Object, ByVal e As ReceiveEventArgs)

    ' frmScanner.MessageType: Error, DLMS_Incoming, DLMS_Outgoing
    Private Const MsgError As Integer = 1
    Private Const MsgIncoming As Integer = 4
    Private Const MsgOutgoing As Integer = 5
    Private Const STX As Integer = 2
    Private Const ETX As Integer = 3

    Public ReadOnly COM As Integer
    Public ReadOnly Force7E1 As Boolean
    Public ReadOnly BaudRate As Integer
    ''' <summary>
    ''' Milliseconds the caller waits for the whole answer after the request.
    ''' </summary>
    Public Timeout As Integer = 3000

    Private Port As SerialPort
    Private Reader As Thread
    Private startTime As Date
    Private bInUse As Boolean

    Public Sub New(ByVal iCOM As Integer, ByVal bForce7E1 As Boolean, ByVal iBaudRate As Integer)
        COM = iCOM
        Force7E1 = bForce7E1
        BaudRate = iBaudRate
    End Sub

    Public ReadOnly Property PortIsOpen As Boolean
        Get
            Return Port IsNot Nothing AndAlso Port.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' True from the request until the data block's BCC, an error or endTransmission.
    ''' </summary>
    Public ReadOnly Property InUse As Boolean
        Get
            Return bInUse
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds of Timeout left since the request; negative once it has passed.
    ''' </summary>
    Public ReadOnly Property RemainingTime As Integer
        Get
            Return Timeout - CInt((Now - startTime).TotalMilliseconds)
        End Get
    End Property

    ''' <summary>
    ''' Opens the port with even parity, 7 data bits when Force7E1 is set, else 8, one stop bit.
    ''' A failure is reported through ReceivedVals.
    ''' </summary>
    Public Sub OpenPort()
        Try
            Port = New SerialPort("COM" & COM, BaudRate, Parity.Even, If(Force7E1, 7, 8), StopBits.One)
            Port.ReadTimeout = 100
            Port.Open()
        Catch ex As Exception
            Report(MsgError, "COM" & COM & " open error: " & ex.Message)
        End Try
    End Sub

    Public Sub ClosePort()
        endTransmission()
        Try
            If PortIsOpen Then Port.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops waiting for the answer; the reading thread ends within the port's read timeout.
    ''' </summary>
    Public Sub endTransmission()
        bInUse = False
    End Sub

    ''' <summary>
    ''' Sends the request (e.g. "/?12345678!" CR LF) and starts reading the answer.
    ''' </summary>
    Public Sub GetDLMSData(ByVal request As String)
        If Not PortIsOpen Then
            Report(MsgError, "COM" & COM & " is not open")
            Return
        End If
        endTransmission()
        If Reader IsNot Nothing Then Reader.Join(1000)
        Port.DiscardInBuffer()
        Port.Write(request)
        startTime = Now
        bInUse = True
        Report(MsgOutgoing, request.TrimEnd(vbCr, vbLf))
        Reader = New Thread(AddressOf ReadAnswer)
        Reader.IsBackground = True
        Reader.Start()
    End Sub

    ''' <summary>
    ''' Reports each line up to LF (the identification, then the lines of the data block) and checks
    ''' the BCC that follows ETX: the XOR of all characters after STX up to and including ETX.
    ''' </summary>
    Private Sub ReadAnswer()
        Dim sLine As New System.Text.StringBuilder
        Dim inBlock, blockEnded As Boolean
        Dim bcc, c As Integer
        Try
            While bInUse
                Try
                    c = Port.ReadByte()
                Catch ex As TimeoutException
                    Continue While
                End Try
                If blockEnded Then
                    If c <> bcc Then Report(MsgError, "DLMS BCC error")
                    Exit While
                ElseIf c = STX And Not inBlock Then
                    inBlock = True
                Else
                    If inBlock Then bcc = bcc Xor c
                    If c = 10 Or (c = ETX And inBlock) Then
                        If sLine.ToString.Trim.Length Then Report(MsgIncoming, sLine.ToString.Trim)
                        sLine.Clear()
                        blockEnded = (c = ETX)
                    Else
                        sLine.Append(Chr(c))
                    End If
                End If
            End While
        Catch ex As Exception
            If bInUse Then Report(MsgError, "DLMS read error: " & ex.Message)
        End Try
        bInUse = False
    End Sub

    Private Sub Report(ByVal iType As Integer, ByVal sData As String)
        RaiseEvent ReceivedVals(Me, New ReceiveEventArgs With {.EventTime = Now, .Type = iType, .Data = sData})
    End Sub

End Class
