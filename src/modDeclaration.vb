' Holds the application-wide state the other modules share: file names and extensions, limits,
' window slot arrays, the controller status record PCD, and the Gateway object with its channel
' list. Enums give fixed numeric codes for connection types, handshake steps and controller
' states. MBus_Scanner groups the settings for each window and nests the port, window and
' connection records. MBus_Gateway and MBus_Channel are classes, so Gateway.channels and
' Gateway.Channel hold shared references, while the structures are copied on assignment.
Imports System.IO
Module modDeclaration

    Friend AppName As String = "NG-MScan"
    Friend DisplayName As String
    Friend DisplayVersion As String
    Friend Const RECENT_FILE_NBR As Integer = 10
    Friend DataFileExt As String = "ngmd"
    Friend SettingExt As String = "ngms"
    Friend BaseSettingExt As String = "ngmb"
    Friend OldExt As String = "ngmc"
    Friend DefSettingsFile As String
    Friend SettingsFile As String
    ''' <summary>
    ''' These are separate from the private LogFileName and LogFileBack inside LogFileModule, which
    ''' only setLogFile fills.
    ''' </summary>
    Friend LogFileName As String
    Friend LogFileBack As String
    Friend DataFile As String
    Friend BaseSettingsFile As String
    Friend RecentFiles As Dictionary(Of Integer, String)
    Friend Const maxTel As Integer = 60
    Friend Const FileVersion As String = "008"
    Friend Const minDBVers As Integer = 2
    Friend Const MaxViewer As Integer = 10
    Friend Const MaxScanner As Integer = 1
    Friend Const MaxSimulator As Integer = 1

    Friend ActiveChild As Form
    Friend CloseApp As Boolean
    Friend ScannerNb As Integer
    ''' <summary>
    ''' VB array bounds are inclusive, so each array holds one more slot than its Max constant: 2
    ''' scanner, 11 viewer and 2 simulator slots.
    ''' </summary>
    Friend Scanners(MaxScanner) As MBus_Scanner
    Friend ViewerNb As Integer
    Friend Viewers(MaxViewer) As MBus_Scanner
    Friend SimulatorNb As Integer
    Friend Simulators(MaxSimulator) As MBus_Scanner
    Friend SaveDir As String
    Friend ImportsDir As String
    Friend ImportsExt As Integer
    Friend ImpCounters As Dictionary(Of Integer, String())
    Friend ImpTelegram As String
    Friend PG5MainVers As String
    Friend PG5AppsDir As String
    Friend PG5ProjectDir As String
    Friend GoOnlineFile As String
    Friend PG5User As String
    Friend sPG5Version As String
    Friend PG5AddOn As Boolean
    Friend PG5EventsQueue As New Queue
    Friend PG5ErrorsQueue As New Queue
    ''' <summary>
    ''' PCD is a field of a structure type, so assignments such as PCD.ErrMsg in getChannelsSymbol
    ''' change this shared record directly.
    ''' </summary>
    Friend PCD As PcdStat
    Friend Gateway As MBus_Gateway
    Friend About_Box As frmAboutBox

#Region "Constants"

    Friend Enum ConnectionType
        COM = 0
        PG5 = 5
    End Enum

    ''' <summary>
    ''' Client codes stay below 100 and driver codes start at 100, so the two handshake sets never
    ''' share a value.
    ''' </summary>
    Friend Enum PCD_HandshakeClient
        Ended = 0
        Request = 1
        TxNoResponse = 2
        TxResponse = 3
        KeepAlive = 8
        ReInitF27x = 9
    End Enum

    Friend Enum PCD_HandshakeDriver
        Free = 100
        Ready = 101
        Busy = 103
        EndNoResponse = 112
        EndHeader = 114
        EndNoHeader = 115
        EndError = 110
        FatalError = 199
    End Enum

    ''' <summary>
    ''' Members take implicit values from 0 in order, so PCD_OFFLINE is 0 and PCD_FWBOOT is 9.
    ''' </summary>
    Public Enum PCD_Status
        PCD_OFFLINE
        PCD_DISCONN
        PCD_RUN
        PCD_STOP
        PCD_HALT
        PCD_CRUN
        PCD_BADSTAT
        PCD_CSTOP
        PCD_TRACE
        PCD_FWBOOT
    End Enum

    Public Enum WindowType
        Scanner
        Viewer
        Simulator
        Configurator
    End Enum


#End Region

#Region "Structures"

    Public Structure MBus_Scanner
        Public ScanID As Integer
        Public WinType As WindowType
        Public File As String
        Public Name As String
        Public GatewayName As String
        Public DebugFile As String
        Public SNDNKE As Integer
        Public TelInterval As Integer
        Public ReadAdd As Integer
        Public GetAll As Integer
        Public ScanAdd As String
        Public ShowAll As Integer
        Public OPTVIFC7Interpretation As Integer
        Public Views As String
        Public ImportTelegram As String
        Public ConnectionType As ConnectionType
        Public Port As MBus_COMPort
        Public PG5 As MBus_PG5
        Public GateChanNum As Integer
        Public Window As MBus_Window
        Public DLMSRequests As Integer
        Public SendCFieldStartValue53 As Integer
    End Structure

    Public Structure MBus_COMPort
        Public Name As String
        Public isOpen As Boolean
        Public COM As Integer
        Public Baudrate As Integer
        Public RTS As Integer
        Public DTR As Integer
        Public Timeout As Integer
        Public Repetition As Integer
        Public bDLMS As Boolean
    End Structure

    Public Structure MBus_PG5
        Public AppsDir As String
        Public Vers As Integer
        Public Timeout As Integer
        Public Repetition As Integer
        Public KeepAlive As Integer
    End Structure

    Public Structure MBus_Device
        Public [Slave] As String
        Public [Primary] As String
        Public [ID] As String
        Public [ManufactCode] As Integer
        Public [Manufacturer] As String
        Public [Generation] As String
        Public [MediumCode] As Integer
        Public [Medium] As String
        Public [fabrication] As String
    End Structure

    Public Structure MBus_Window
        Public Size As System.Drawing.Size
        Public Location As System.Drawing.Point
        Public Visible As Integer
        Public Activated As Integer
        Public State As Integer
    End Structure

    Public Structure PcdStat
        Public Status As PCD_Status
        Public DLL As Integer
        Public DriverOK As Boolean
        Public ErrMsg As String
        Public ReadErr As Boolean
        Public Station As Integer
        Public SBus As Integer
        Public Auto As Integer
        Public IP As String
        Public LastIP As String
        Public CPU As Integer
        Public AutoConn As Integer
        Public Connect As Boolean
        Public Connected As Boolean
        Public Failed As Boolean
        Public Baudrate As Integer
        Public TraceEvent As Boolean
        Public TraceRW As Boolean
    End Structure

    Friend Class MBus_Gateway
        Friend Property Enabled As Boolean

        Friend Property channels As Collection
        Friend Property ChannelReady As Boolean
        Friend Property Channel As MBus_Channel
        Friend Property ChannelType As String
        Friend Property Baudrate As Integer
        Friend Property DriverVers As Integer
        Friend Property BufferVers As Integer
        Friend Property Timeout As Integer
        Friend Property Hardware As String
        Friend Property Firmware As String

        Friend ReadOnly Property SupportF27xReInit() As Boolean
            Get
                ' Both conditions must hold. For example, DriverVers 2007614 with a ChannelType
                ' starting "F27x" returns True, while a lower version or another type returns
                ' False.
                If Me.DriverVers >= 2007614 Then
                    If Me.ChannelType.StartsWith("F27x") Then Return True
                End If
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Every property gets a value, so ChannelType is an empty string rather than Nothing when
        ''' SupportF27xReInit calls StartsWith on it. Channel starts as a default channel numbered
        ''' 0.
        ''' </summary>
        Public Sub New()
            Me.Enabled = False
            Me.channels = New Collection
            Me.ChannelReady = False
            Me.Channel = New MBus_Channel
            Me.ChannelType = ""
            Me.Baudrate = 0
            Me.DriverVers = 0
            Me.BufferVers = 0
            Me.Timeout = 0
            Me.Hardware = ""
            Me.Firmware = ""
        End Sub
    End Class

    Friend Class MBus_Channel
        ''' <summary>
        ''' Number and DBAddress are Object, so the comparisons and arithmetic in Name rely on late
        ''' binding. getChannelsSymbol stores a string, an Integer or a Double here.
        ''' </summary>
        Public Property Number As Object
        Public Property DBAddress As Object
        Public ReadOnly Property Name As Object
            Get
                ' The range picks the label: below 100 a plain channel, below 2000 a slot and
                ' channel, otherwise an IP channel. For example, 1023 gives (1023 Mod 100) \ 10 =
                ' 2 and 1023 Mod 10 = 3, so Slot 2-Ch 3, and 2003 gives IP Channel 3.
                If Me.Number < 100 Then
                    Return "Channel " & Me.Number
                ElseIf Me.Number < 2000 Then
                    Return "Slot " & (Me.Number Mod 100) \ 10 & "-Ch " & Me.Number Mod 10
                Else
                    Return "IP Channel " & (Me.Number - 2000)
                End If
            End Get
        End Property

        Public Sub New()
            Me.Number = 0
            ' The default -1 stays until getChannelsSymbol sets the address from the fourth field
            ' of the symbol line.
            Me.DBAddress = -1
        End Sub
    End Class

#End Region

End Module
