' Wraps a native controller communication library for one connection: it loads channel settings
' into tagPCDOPENDATA from an INI file or a project file, opens the channel, changes station,
' reads status and firmware, and drives an M-Bus gateway held in a data block on the controller.
' The connection handle NewConnection, the settings block, the scratch Ret_Long and the
' PCDRegister buffer are fields shared by every method. Results and errors go out through the PCD
' and Gateway objects and two message queues. The expected order is InitSComm52, then
' PCD_CONNECT_SCOM or changePCDConnection, then station, status, firmware and MBus_* calls, then
' PCD_DISCONNECT_SCOM. The connection, station, status and firmware methods serialize on a
' one-slot semaphore, while the MBus_* methods run without it. An M-Bus exchange writes a request
' into the data block, sets a handshake item, waits for the driver and then reads the response or
' error items back.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' One instance holds one library connection. The constructor resets the shared PCD object and
''' creates the semaphore, so an instance must exist before any other call is made.
''' </summary>
Public Class SAIA_PG5

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure PCD_FW
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw0 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw1 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw2 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw3 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw4 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw5 As Byte()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Friend fw6 As Byte()
        'fw = 0h56.30.30.30 normal, fw = 0h56.30.31.30 Testport
        'fw[0] = 'V'=0h56 Inbers lead 'Character'
        'fw[1] = FW-Version 0..9 = 0..9 / 10..15 = A..F
        'fw[2] = '.'=2Eh Inbers
        'fw[3] = Modification Release A..Z = A0h..A26h
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure PCD_INFO
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=64)> Friend SerialNumber() As Byte
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure PCD_ONBOARDINFO
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Friend SerialNumber() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Friend MACAddress() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Friend szFWVersion() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Friend szSystemName() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Friend szFabDate() As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=144)> Friend spare() As Byte
    End Structure

    'Error codes : Most frequent driver error codes.
    Const PCD_OK As Integer = 0 'Request successfully executed
    ''' <summary>
    ''' Return codes of the library calls. COM_ERROR_HANDLER maps most of them to a message and a
    ''' connected flag. Several of these names are also used further down only for their numbers: DB
    ''' item offsets 13 to 16, a read address of 67 and a lower bound of 48.
    ''' </summary>
    Const PCD_NAK As Integer = 1
    Const PCD_COMERR As Integer = 2
    Const PCD_BCCERR As Integer = 3
    Const PCD_INVALID As Integer = 4
    Const PCD_P8CONN As Integer = 5
    Const PCD_NORESP As Integer = 6
    Const PCD_NODCD As Integer = 8
    Const PCD_INUSE As Integer = 9
    Const PCD_BADPARM As Integer = 10
    Const PCD_VERIFERR As Integer = 11
    Const PCD_OUTOFMEM As Integer = 12
    Const PCD_WRONGCPU As Integer = 13
    Const PCD_NOCPU As Integer = 14
    Const PCD_UNKNOWN As Integer = 15
    Const PCD_DIFF As Integer = 16
    Const PCD_CANTOPEN As Integer = 17
    Const PCD_WRERROR As Integer = 18
    Const PCD_RDERROR As Integer = 19
    Const PCD_BADFILE As Integer = 20
    Const PCD_CSERROR As Integer = 21
    Const PCD_BADHDR As Integer = 22
    Const PCD_CODESIZE As Integer = 23
    Const PCD_TEXTSIZE As Integer = 24
    Const PCD_EXTSIZE As Integer = 25
    Const PCD_NOTINIT As Integer = 26
    Const PCD_EPROM As Integer = 27
    Const PCD_CANCEL As Integer = 28
    Const PCD_NOTDEF As Integer = 29
    Const PCD_RUNNING As Integer = 30
    Const PCD_NOTPROG As Integer = 31
    Const PCD_NOCHGEXT As Integer = 34
    Const PCD_NOTOPEN As Integer = 35
    Const PCD_COMBUSY As Integer = 37
    Const PCD_LOCKED As Integer = 40
    Const PCD_BUG As Integer = 44
    Const PCD_NOTSUP As Integer = 45
    Const PCD_ALRDYDEF As Integer = 46
    Const PCD_EXTHDR As Integer = 47
    Const PCD_BADPWRD As Integer = 48
    Const PCD_EXTHDRCS As Integer = 49
    Const PCD_WRONGSTN As Integer = 50
    Const PCD_WRONGFW As Integer = 51
    Const PCD_NOPARITY As Integer = 52
    Const PCD_NORTSCTS As Integer = 54
    Const PCD_SQLERR As Integer = 56
    Const PCD_WAITERROR As Integer = 62
    Const PCD_INTDATA As Integer = 63
    Const PCD_EXCEPTION As Integer = 64
    Const PCD_ASKPWRD As Integer = 65  'SASI password is missing
    Const PCD_DLLSASM As Integer = 66   'Illegal Library
    Const PCD_NOTIMEOUT As Integer = 67 'No time-out
    Const PCD_NODRIVER As Integer = 68 'No driver exists.

    'Connection types and port ranges
    Const PCD_COM As Integer = 0
    ''' <summary>
    ''' Connection kinds are numbered 0 to 4, the same span as PCD_FIRST_PORT..PCD_LAST_PORT. COM
    ''' ports run from 1 to 32.
    ''' </summary>
    Const PCD_TAPI As Integer = 1
    Const PCD_RAS As Integer = 2
    Const PCD_PC104 As Integer = 3
    Const PCD_TCPIP As Integer = 4
    Const PCD_FIRST_PORT As Integer = 0
    Const PCD_LAST_PORT As Integer = 4
    Const PCD_FIRST_COM As Integer = 1
    Const PCD_LAST_COM As Integer = 32

    ' M-Bus Driver Error :
    Private PCDDriverErrors As New Dictionary(Of Integer, String) From
        {
        {0, "Not specified"},
        {1, "SASI Error"},
        {2, "Diagnostic"},
        {3, "Overflow"},
        {4, "FP Init"},
        {5, "PGU Mode"},
        {6, "Sasi Redo"},
        {7, "FP Read"},
        {8, "FP Send"},
        {9, "FW too old"},
        {10, "TX locked"},
        {11, "CRC Slv"},
        {12, "Bad ACK"},
        {15, "Start (2 bytes)"},
        {16, "Length (2 bytes)"},
        {17, "TCP Send"},
        {18, "Incompatible serial type"},
        {20, "Slave access denied (F27x)"},
        {22, "Unexptected reception"},
        {23, "Timeout / No response"},
        {24, "Not executed from FW, often = no response"},
        {25, "TCP timeout, no response"},
        {30, "No 68H at start"},
        {31, "Not a long frame"},
        {32, "Error mode 1/2"},
        {33, "Wrong address in response"},
        {34, "DIFE?"},
        {35, "VIFE?"},
        {36, "Too many data"},
        {37, "Fixed data"},
        {40, "Format 32 real"},
        {41, "DIF not supported"},
        {42, "Data format not supported"},
        {43, "No data available (E5h or 10h returned to REQ_UD2)"},
        {50, "Token Error"},
        {51, "Resp not used"},
        {52, "Too many busy"},
        {60, "No Manuf data"},
        {61, "Decrypt error"},
        {62, "No PRIOS100 code"},
        {81, "FW of CPU too old"},
        {82, "FW of F27x too old"},
        {90, "Internal sequence error"},
        {91, "Internal function number error"},
        {92, "Internal DIF length error"},
        {93, "Internal DIFE length error"},
        {94, "Unexpected ACK"},
        {95, "Invalid CI"}
        }

    'Station number when setting up connection
    Public Structure tagREQSTATION
        ''' <summary>
        ''' PCD_CONNECT_SCOM and changePCDConnection overwrite SbusStation only when given a station
        ''' of 0 or more. The conversion of a larger Long to UShort overflows above 65535, and the
        ''' caller's Catch turns that into a failed connect.
        ''' </summary>
        Public SbusStation As UShort    'WORD !!!
        Public FdlStation As UShort     'WORD !!!
        Public TcpPort As UShort        'WORD !!!
        Public IpAddress As UInteger    'DWORD !!!
    End Structure


    ''' <summary>
    ''' Passed ByRef to every setup and connect call. Sequential marshaling lays the fields out in
    ''' declaration order, so reordering, resizing or inserting a field moves every field after it
    ''' in the block the library sees.
    ''' </summary>
    Public Structure tagPCDOPENDATA
        '-- SIO ----------------------------------------------------------------------
        Dim Port As Short              '[0..4] or [1..32] COM 1..32, 0 is TAPI
        Dim Device As Short            'Slot or PC104 Index 0..4 in terms of virt_ser
        ''' <summary>
        ''' The Bool fields marshal as 4-byte Win32 BOOL values, matching the Integer fields used as
        ''' BOOL further down.
        ''' </summary>
        <MarshalAs(UnmanagedType.Bool)> Dim bPguMode As Boolean        'True: PGU mode, read RS232 status (OE, BI, FE, PE)
        Dim SbusMode As UInteger       'DWORD
        Dim Protocol As UInteger       'DWORD
        Dim BaudRate As UInteger       'DWORD
        Dim TsDelay As UInteger        'DWORD
        Dim TnDelay As UInteger        'DWORD
        Dim Timeout As UInteger        'DWORD
        Dim BreakLen As UInteger       'DWORD
        Dim UartFifoLen As UInteger    'DWORD
        <MarshalAs(UnmanagedType.Bool)> Dim bDontClose As Boolean      'True: don't close port
        <MarshalAs(UnmanagedType.Bool)> Dim bPortOpen As Boolean       'True: Port open (reentrant calls)
        <MarshalAs(UnmanagedType.Bool)> Dim bConnected As Boolean      'True: PCD connected

        Dim dwType As UInteger          'DWORD Connection Type 
        ''' <summary>
        ''' ByValTStr with SizeConst 64 reserves 64 characters including the terminator. Longer text
        ''' is cut to 63 characters when marshaled.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Dim Channel As String           'CHANNEL_LEN+1
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Dim Section As String           'CHANNEL_LEN+1
        Dim ModeToTry As UInteger       'DWORD
        Dim Cpu As UInteger             'DWORD Parameter from Telegram.Let.lPara

        '-- CALL --------------------------------------------------------------
        Dim bAutoStn As Integer           'BOOL - Auto station adjustment
        Dim Retry As UInteger             'DWORD
        ''' <summary>
        ''' The connect methods replace this with the IP address text whenever a non-empty address
        ''' is given.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Dim DeviceName As String          'Device name for PG5 if line (e.g. TCP Dev 'MX-Dial')
        Dim bUseModem As Integer          'BOOL
        Dim bAutoAnswer As Integer        'BOOL Modem auto answer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Dim PhoneNumber As String
        Dim CountryCode As UInteger       'DWORD
        Dim AreaCode As UInteger          'DWORD
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Dim Location As String   'Modem init or location string
        Dim bUseDialing As Integer        'BOOL Use local phone number and dialing properties
        Dim DialRetry As UInteger         'DWORD Dial retry interval (sec)
        Dim bBues As Integer              'BOOL
        ''' <summary>
        ''' IntPtr follows the process pointer size, so the offsets of every later field depend on a
        ''' 32-bit or 64-bit process.
        ''' </summary>
        Dim hPWDlgParentWnd As IntPtr 'HWND
        '-- STATION ------------------------------------------------------------
        Public ReqStation As tagREQSTATION

        '-- TCP ---------------------------------------------------------------
        Public SrcSap As Short  'Source SAP on the host.
        Public DstSap As Short
        Public BDstSap As Short 'Primary SAP to try, retry with 0h
        '-- RESERVED ----------------------------------------------------------
        'BYTE
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=70, ArraySubType:=UnmanagedType.I1)> Dim Reserved As Byte() '[FBPCD_MAXRESERVED];
    End Structure

    ''' <summary>
    ''' Four bytes of one 32-bit register, with Char0 the most significant. PCD_READFWVERSION_SCOM
    ''' fills it by division, and PcdRdByte writes it directly.
    ''' </summary>
    Public Structure RegisterToBytes
        Public Char0 As Byte
        Public Char1 As Byte
        Public Char2 As Byte
        Public Char3 As Byte
    End Structure

    ''' <summary>
    ''' Created with initial and maximum count 1, so it acts as a lock. A Semaphore has no owner and
    ''' is not reentrant, so a method that holds it must not call another method that waits on it,
    ''' or the thread blocks for good. getChannelSymbol and MoveCurDirToPG5 run under it and never
    ''' wait on it.
    ''' </summary>
    Private PCDSemaphore As Semaphore
    ''' <summary>
    ''' Filled by the INI readers in InitSComm52, edited by ShowConnectionSetup and the connect
    ''' methods, and written back to INI files by PcdWrChanSetupToIni.
    ''' </summary>
    Private PCDOPENDATA As tagPCDOPENDATA
    Private channelWindow As frmMBusChannel
    ''' <summary>
    ''' Connection handle written by PcdConnectChannel through its ByRef argument. It is reset to 0
    ''' before each connect and passed to every later library call.
    ''' </summary>
    Dim NewConnection As Integer
    Dim FW(,) As Char
    Dim iniFile As String
    Dim iniSect As String
    ''' <summary>
    ''' Set when a channel setup read succeeds. While it is False, the disconnect, status and
    ''' restart methods call MoveCurDirToPG5 before their library call.
    ''' </summary>
    Dim DLLLoaded As Boolean

    ''' <summary>
    ''' Holds the last library return code and is shared by all methods, so each method tests it
    ''' right after the call that set it.
    ''' </summary>
    Dim Ret_Long As Long    'Return Value for Long
    Dim Ret_Int As Integer  'Return Value for Integer
    Dim Ret_BOOL As Boolean 'Return Value for Boolean
    Dim sResp As String     'Return Value for S-BUS Response
    Dim N As Long           'Temp Variable to save responce  
    ''' <summary>
    ''' Reusable register buffer. Each method ReDims it to the item count it needs and passes
    ''' element 0 ByRef, and the library reads or writes the consecutive items from there. PCDFlag
    ''' is declared the same way.
    ''' </summary>
    Friend PCDRegister() As Integer 'Temp Variable to save responce   
    Friend PCDFlag() As Integer ' Temp Variable to save responce

    ' SetupFromIniEx(ChannelINIFile, ChannelName, AppName)
    ' Talk to SAIA
    Private Declare Function PcdRdChanSetupFromIniEx Lib "ScommDll52.dll" (ByVal ChannelINIFile As String, ByVal INIFile As String, ByVal AppName As String, ByRef PCDOPENDATA As tagPCDOPENDATA) As Integer
    ''' <summary>
    ''' The setup readers fill PCDOPENDATA in place. Callers treat a return of 0 as success and pass
    ''' any other value to COM_ERROR_HANDLER.
    ''' </summary>
    Private Declare Function PcdGetChannel Lib "ScommDll52.dll" (ByVal INIFile As String, ByVal ChannelName As String, ByRef PCDOPENDATA As tagPCDOPENDATA) As Integer
    Private Declare Function PcdRdChanSetupFromIni Lib "ScommDll52.dll" (ByVal INIFile As String, ByVal AppName As String, ByRef PCDOPENDATA As tagPCDOPENDATA) As Integer
    ''' <summary>
    ''' ConnNum is ByRef, so the library can return the opened connection handle in it. The last two
    ''' arguments are always passed as 0.
    ''' </summary>
    Private Declare Function PcdConnectChannel Lib "ScommDll52.dll" (ByRef ConnNum As Integer, ByRef PCDOPENDATA As tagPCDOPENDATA, ByVal WORD As Integer, ByVal Wind As Integer) As Integer
    Private Declare Function PcdDisconnectChannel Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal WORD As Integer, ByVal Wind As Integer) As Integer
    Private Declare Function PcdComClose Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal WORD As Integer, ByVal Wind As Integer) As Integer
    Private Declare Function PcdWrChanSetupToIni Lib "ScommDll52.dll" (ByVal INI_Name As String, ByVal INI_Sek As String, ByRef PCDOPENDATA As tagPCDOPENDATA) As Integer

    ''' <summary>
    ''' strFlag is the first byte of a caller buffer that must hold anzahl entries.
    ''' </summary>
    Private Declare Function PcdRdIOF Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Typ As Integer, ByVal Address As Integer, ByVal anzahl As Integer, ByRef strFlag As Byte) As Integer
    Private Declare Function PcdRdRTC Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Typ As Integer, ByVal Address As Integer, ByVal anzahl As Integer, ByRef wert As Integer) As Integer 'LPDWORD
    ''' <summary>
    ''' Reads NbrItem 32-bit items of data block Number, starting at item Offset, into consecutive
    ''' Integers starting at wert. Every gateway read goes through this call, and every gateway
    ''' write goes through PcdWrDBItem.
    ''' </summary>
    Private Declare Function PcdRdDBItem Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Number As Integer, ByVal Offset As Integer, ByRef NbrItem As Integer, ByRef wert As Integer) As Integer
    ''' <summary>
    ''' Used with CPU 0 throughout. lptStatus receives the status code that the callers store in
    ''' PCD.Status.
    ''' </summary>
    Private Declare Function PcdRdStatus Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal CPU As Integer, ByRef lptStatus As Integer) As Integer 'LPDWORD
    Private Declare Function PcdSetStation Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Station As Integer) As Integer
    ''' <summary>
    ''' ExtraStation carries the IP address text in PCD_SETIPSTATION_SCOM, which changes both the
    ''' station and the address.
    ''' </summary>
    Private Declare Function PcdSetStationEx Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Station As Integer, ByVal ExtraStation As String) As Integer
    Private Declare Function PcdRdStation Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByRef Station As Integer) As Integer
    Private Declare Function PcdWrOF Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Typ As Integer, ByVal Address As Integer, ByVal NbrItem As Integer, ByRef strFlag As Integer) As Integer
    Private Declare Function PcdWrRTC Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Typ As Integer, ByVal Address As Integer, ByVal NbrItem As Integer, ByRef wert As Integer) As Integer
    Private Declare Function PcdWrDBItem Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Address As Integer, ByVal Offset As Integer, ByVal NbrItem As Integer, ByRef wert As Integer) As Integer
    ''' <summary>
    ''' PCD_RESTART_SCOM always passes ColdWarmType 0.
    ''' </summary>
    Private Declare Function PcdRestart Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal CPU As Integer, ByVal ColdWarmType As Integer) As Integer

    Private Declare Function PcdStop Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal CPU As Integer) As Integer
    Private Declare Function PcdRun Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal CPU As Integer) As Integer

    Private Declare Function PcdRdFWVersions Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByRef fw As PCD_FW) As Integer
    ''' <summary>
    ''' Fills the 9-character string of PCD_sFW, of which PCD_READFWVERSION_SCOM keeps three
    ''' characters.
    ''' </summary>
    Private Declare Function PcdRdVersion Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByRef fw As PCD_sFW) As Integer
    Private Declare Function PcdRdSystemInfo Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Type As Integer, ByRef lpDataSrc As PCD_INFO, ByVal cDataSrc As Integer, ByRef lpDataDst As PCD_INFO, ByRef lpcDataDst As Integer) As Integer
    Private Declare Function PcdGetOnboardInfo Lib "Sload52.dll" Alias "_PcdGetOnboardInfo@8" (ByVal ConnNum As Integer, ByRef PCD_INFO As PCD_ONBOARDINFO) As Integer

    ''' <summary>
    ''' ShowConnectionSetup reads the return as 0 = error, 1 = changed and to be saved, 2 = accepted
    ''' without saving.
    ''' </summary>
    Private Declare Function PcdConnectionDialog Lib "ScommUsr52.dll" (ByVal hParentWnd As Integer, ByRef PCDOPENDATA As tagPCDOPENDATA) As Integer
    Private Declare Function PcdRdByte Lib "ScommDll52.dll" (ByVal ConnNum As Integer, ByVal Addresss As Integer, ByVal Number As Integer, ByRef lpcDataDst As RegisterToBytes) As Integer


    ''' <summary>
    ''' ByValTStr of 9 characters leaves room for 8 characters plus the terminator.
    ''' PCD_READFWVERSION_SCOM reads the 3 characters starting at index 5.
    ''' </summary>
    Public Structure PCD_sFW
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=9)> Friend fw As String
        'fw = 0h56.30.30.30 normal, fw = 0h56.30.31.30 Testport
        'fw[0] = 'V'=0h56 Inbers lead 'Character'
        'fw[1] = FW-Version 0..9 = 0..9 / 10..15 = A..F
        'fw[2] = '.'=2Eh Inbers
        'fw[3] = Modification Release A..Z = A0h..A26h
    End Structure

    ''' <summary>
    ''' Resets the shared PCD object and the settings block before the first connection. Event
    ''' tracing starts on and read/write tracing starts off. The semaphore is created last, so if an
    ''' earlier step throws, only the error message is set and every later WaitOne would fail on a
    ''' Nothing semaphore.
    ''' </summary>
    Friend Sub New()
        Try
            PCD = Nothing
            PCDOPENDATA = Nothing
            PCD.DriverOK = False
            PCD.Connected = False
            PCD.TraceEvent = True
            PCD.TraceRW = False
            PCD.ErrMsg = ""
            PCDSemaphore = New Semaphore(1, 1)
        Catch ex As Exception
            PCD.ErrMsg = "New SAIA_PG5 Class Error : " & ex.Message
        End Try

    End Sub


    ''' <summary>
    ''' Loads the channel settings into PCDOPENDATA, and on success marks the library as loaded and
    ''' the driver as usable. With PG5AddOn it first reads section GoOnline of the project's .5hw
    ''' file. If that is not in use or the read fails, it falls back to PcdRdChanSetupFromIniEx with
    ''' the INI file and the section name read from that file. Outside add-on mode the result is
    ''' then copied into SettingsFile. Every failure leaves a message in PCD.ErrMsg, which the
    ''' Finally block queues.
    ''' </summary>
    Friend Function InitSComm52(ByVal sIniFile As String) As Boolean
        InitSComm52 = False
        Dim iniSection As String = ""
        Dim PG5Projectdir As String
        Dim PG5ProjectName As String
        Dim PG5ProjectFile As String
        Try
            ' Held until the Finally block. getChannelSymbol and MoveCurDirToPG5, both called
            ' below, must not wait on it.
            Call PCDSemaphore.WaitOne()
            iniFile = ""
            iniSection = ""

            If PG5AddOn Then
                ' Only a settings file with the SettingExt extension makes the method scan the
                ' project symbols for an M-Bus channel. Other files go straight to the .5hw read.
                If sIniFile.EndsWith("." & SettingExt, StringComparison.OrdinalIgnoreCase) Then
                    ' getChannelSymbol has chosen the channel, with the dialog when there are several.
                    If Not getChannelSymbol(sIniFile) Then
                        PCD.ErrMsg = "Get symbol Error : " & PCD.ErrMsg
                        Exit Function
                    End If
                End If


                ' The current folder is moved to the library folder before the first library call,
                ' so the DLL can be found by its bare name.
                If Not MoveCurDirToPG5() Then Exit Function

                ' The project file is named after its folder. For example,
                ' C:\Projects\Boiler\x.set gives C:\Projects\Boiler\Boiler.5hw.
                PG5Projectdir = System.IO.Path.GetDirectoryName(sIniFile)
                Dim PG5Name() As String = PG5Projectdir.Split("\")
                PG5ProjectName = PG5Name(PG5Name.Length - 1)
                PG5ProjectFile = PG5Projectdir & "\" & PG5ProjectName & ".5hw"
                newLogEvent(LogTypes.INFO, $"InitSComm52: Opening based on '{PG5ProjectFile}' ({PG5AppsDir & "\ScommDll52.dll"})", "")
                ' iniFile stays empty on this path, so the fallback below passes empty file names
                ' if this read fails.
                Ret_Long = PcdRdChanSetupFromIni(PG5ProjectFile, "GoOnline", PCDOPENDATA)

            Else
                If sIniFile.EndsWith(".ini", StringComparison.OrdinalIgnoreCase) Then
                    iniFile = sIniFile
                    ' The section name comes from key Channel of section GoOnline. A missing key
                    ' gives an empty section name.
                    iniSection = ReadIniFile(iniFile, "GoOnline", "Channel", "")
                End If
            End If
            ' This second call covers the INI path, which has not moved the folder yet. On the
            ' add-on path it only repeats a check that already passed.
            If Not MoveCurDirToPG5() Then Exit Function

            ' OrElse keeps the Ret_Long test from counting outside add-on mode, where Ret_Long may
            ' still hold a code from an earlier call.
            If Not PG5AddOn OrElse Ret_Long <> 0 Then Ret_Long = PcdRdChanSetupFromIniEx(iniFile, iniFile, iniSection, PCDOPENDATA)
            If Ret_Long = 0 Then
                DLLLoaded = True
            Else
                Call COM_ERROR_HANDLER(Ret_Long)
                PCD.ErrMsg = "Read Channel Settings Error : " & Err.Description
                Exit Function
            End If
            If Not PG5AddOn Then
                ' Copies the settings just read into SettingsFile under GoOnline, so later
                ' sessions start from the same channel.
                If PcdWrChanSetupToIni(SettingsFile, "GoOnline", PCDOPENDATA) <> 0 Then
                    Call COM_ERROR_HANDLER(Ret_Long)
                    PCD.ErrMsg = "Wrinting Ini file Error : " & Err.Description
                    Exit Function
                End If
            End If

            PCD.DriverOK = True
            If PCD.TraceEvent Then Call AddNewEvent("SAIA-Burgess SComm52 DLL Initialisation OK.")
            InitSComm52 = True
        Catch ex As Exception
            MsgBox(ex.Message)
            PCD.ErrMsg = "InitSComm52 Function Error : " & ex.Message
            InitSComm52 = False
        Finally
            ' Any message left in PCD.ErrMsg, whether set here or by a helper, is queued as an
            ' error before the lock is released.
            If Not PCD.ErrMsg.Length = 0 Then Call AddNewError(PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    '''  Get channels defined in a PG5 _System.sy5 file, if any
    ''' </summary>
    ''' <param name="sFile"> channel PG5 project path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getChannelSymbol(ByVal sFile As String) As Boolean
        ' Reads _System.sy5 from the folder of sFile and rebuilds Gateway.channels from every line
        ' of the form "s.mbus.chan<n>.gatewaydb ... <DB address>". One channel found is selected
        ' directly, several open the selection window, and none or an invalid number fails. It
        ' runs while InitSComm52 holds the semaphore and does not take it itself.
        getChannelSymbol = False
        Try
            Gateway.channels = New Collection
            Dim PG5Projectdir As String = System.IO.Path.GetDirectoryName(sFile)
            PG5Projectdir = System.IO.Path.Combine(PG5Projectdir, "_System.sy5")
            Dim ligne As String
            Dim lineDef() As String
            Dim AddrNum As String
            Dim DBchannel As MBus_Channel
            If IO.File.Exists(PG5Projectdir) Then
                Using PG5SystemFile As New IO.StreamReader(PG5Projectdir, Encoding.Default)
                ' Peek returns -1 at the end of the stream, which ends the loop.
                While PG5SystemFile.Peek() > 0
                    ligne = PG5SystemFile.ReadLine()
                    If ligne.StartsWith("s.mbus.chan") Then
                        ' Splitting on single spaces means repeated spaces produce empty tokens,
                        ' which shift the position of the DB address token.
                        lineDef = ligne.Split(" ")
                        If lineDef.Length < 4 Then Continue While
                        If lineDef(0).EndsWith(".gatewaydb") Then
                            ' "s.mbus.chan" is 11 characters long, so the channel number is the
                            ' text from index 11 up to the last dot. For example,
                            ' s.mbus.chan3.gatewaydb gives "3" and s.mbus.chan2005.gatewaydb gives
                            ' "2005".
                            AddrNum = lineDef(0).Substring(11, lineDef(0).LastIndexOf(".") - 11)
                            DBchannel = New MBus_Channel
                            ' AddrNum is text compared with numbers, so it is converted for each
                            ' test. A non-numeric value raises a conversion error that ends in the
                            ' Catch with "Get symbol Error".
                            Select Case AddrNum
                                Case 0, 1001, 1002
                                    DBchannel.Number = 0
                                Case 1 To 6, 102 To 131, 2000 To 2010
                                    DBchannel.Number = AddrNum
                                Case Else
                                    PCD.ErrMsg = "Invalid Channel symbol num (" & AddrNum & ")  in the current PG5 project !"
                                    Exit Function
                            End Select
                            ' This overrides the Select above. Every number of 1000 or more,
                            ' including 2000 to 2010, is stored as channel 0, while the Select
                            ' still rejects numbers outside the accepted ranges.
                            If AddrNum >= 1000 Then DBchannel.Number = 0 Else DBchannel.Number = AddrNum
                            DBchannel.DBAddress = lineDef(3)
                            ' The channel number text is the collection key. A repeated channel
                            ' number makes Add throw, and the Catch reports it as a symbol error.
                            Gateway.channels.Add(DBchannel, AddrNum)
                        End If
                    End If
                End While
                End Using
                If Gateway.channels.Count = 0 Then
                    PCD.ErrMsg = "No M-Bus Channel in the current PG5 project !"
                    Exit Function
                ElseIf Gateway.channels.Count = 1 Then
                    ' Collection indexes start at 1, so Item(1) is the only channel.
                    Gateway.Channel = Gateway.channels.Item(1)
                Else
                    channelWindow = New frmMBusChannel()
                    channelWindow.SelectChannel()
                End If
            Else
                PCD.ErrMsg = "The file _System.sy5 for PCD device could not be found : " & PG5Projectdir
                Exit Function
            End If
            getChannelSymbol = True
        Catch ex As Exception
            PCD.ErrMsg = "Get symbol Error : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Opens the library's connection dialog on PCDOPENDATA, owned by window WinhWnd. A confirmed
    ''' change is written back to section GoOnline of GoOnlineFile. Returns True when the dialog
    ''' reports a change (1) or acceptance without a change (2), and False for an error (0), any
    ''' other result, or an empty file name.
    ''' </summary>
    Friend Function ShowConnectionSetup(ByVal WinhWnd As Long) As Boolean
        ShowConnectionSetup = False
        Try
            Call PCDSemaphore.WaitOne()
            If IsNothing(PCDOPENDATA) Then
                MsgBox("Invalid PCDOPENDATA structure !" & vbCr & "Please contact Belrarex Sàrl.", vbExclamation)
                Exit Function
            End If

            iniSect = "GoOnline"
            ' Len returns the name length, so any non-empty GoOnlineFile counts as True here.
            If Len(GoOnlineFile) Then
                Ret_Long = PcdConnectionDialog(WinhWnd, PCDOPENDATA)
                If Ret_Long = 0 Then
                    MsgBox("Display PG5 Setup Window Error : " & Err.Description, vbExclamation)
                    Exit Function
                ElseIf Ret_Long = 1 Then
                    ' The file name is passed with an explicit null terminator. A failed save is
                    ' only reported and still returns True, because the settings in memory have
                    ' changed.
                    If PcdWrChanSetupToIni(GoOnlineFile & vbNullChar, iniSect, PCDOPENDATA) <> 0 Then
                        MsgBox("Write Connection File Settings Error : " & Err.Description, vbExclamation)
                    End If
                    ShowConnectionSetup = True
                ElseIf Ret_Long = 2 Then
                    ShowConnectionSetup = True
                Else
                    ShowConnectionSetup = False
                End If
            Else
                MsgBox("Empty PCD Channel configuration file name !" & vbCr & "Please ontact Belrarex Sàrl.", vbExclamation)
                ShowConnectionSetup = False
            End If
            ' The Finally block still releases the semaphore after this exit.
            Exit Function
        Catch ex As Exception
            MsgBox("Cannot open PCD Channel Setup file !" & vbCr & Err.Description, vbExclamation)
            Return False
        Finally
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Opens the channel described by PCDOPENDATA, optionally overriding the device address and the
    ''' S-Bus station first. A stn of -1 keeps the station from the settings. On success
    ''' PCD.Connected is set. When PCD.Auto is on, the station the library actually uses is read
    ''' back into stn and PCD.SBus; otherwise PCD.SBus copies PCD.Station. Any failure marks the
    ''' gateway not ready, and the Finally block logs the aborted connection.
    ''' </summary>
    Friend Function PCD_CONNECT_SCOM(Optional ByVal stn As Long = -1, Optional ByVal IPAdd As String = "") As Boolean
        PCD_CONNECT_SCOM = False
        Dim IPstation As String = ""
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            If IsNothing(PCDOPENDATA) Then
                PCD.ErrMsg = "PG5 Connection Error : No PCDOPENDATA structure !"
                Exit Function
            End If

            If Not IPAdd.Length = 0 Then
                PCDOPENDATA.DeviceName = IPAdd
                IPstation = "IP : " & IPAdd & " STN : " & stn
            Else
                IPstation = "STN : " & stn
            End If
            ' Negative stn leaves the configured station untouched. PCD.Station and PCD.IP then
            ' mirror whatever the settings block finally holds.
            If stn >= 0 Then PCDOPENDATA.ReqStation.SbusStation = CType(stn, UShort)
            PCD.Station = PCDOPENDATA.ReqStation.SbusStation
            PCD.IP = PCDOPENDATA.DeviceName

            NewConnection = 0 ' first channel
            ' NewConnection is passed ByRef so the library can replace the 0 with the handle of
            ' the opened connection.
            Ret_Long = PcdConnectChannel(NewConnection, PCDOPENDATA, 0, 0)
            If Ret_Long = 0 Then
                PCD.Connected = True
            Else
                Call COM_ERROR_HANDLER(Ret_Long)
                ' This assignment converts the code to a Boolean, and the line below sets the
                ' result to False anyway.
                PCD_CONNECT_SCOM = Ret_Long
                PCD.Connected = False
                Gateway.ChannelReady = False
                PCD.Status = PCD_Status.PCD_OFFLINE
                PCD_CONNECT_SCOM = False
                Exit Function
            End If
            If PCD.TraceEvent Then Call AddNewEvent("Connection with SPS " & IPstation & " OK.")
            If PCD.Auto Then
                ' stn is reused as the ByRef target, so the station the library reports replaces
                ' the caller's value inside this call.
                Ret_Long = PcdRdStation(NewConnection, stn)
                If Ret_Long = 0 Then
                    ' Stations below 0 or from 254 upward are stored as 0. For example, a reported
                    ' 254 gives PCD.SBus = 0, and 12 gives 12.
                    If stn < 0 Or stn >= 254 Then
                        PCD.SBus = 0
                    Else
                        PCD.SBus = CType(stn, Integer)
                    End If
                    If PCD.TraceRW Then Call AddNewEvent("PcdRdStation " & stn & " OK.")
                Else
                    Call COM_ERROR_HANDLER(Ret_Long)
                    PCD_CONNECT_SCOM = False
                    Exit Function
                End If

            Else
                PCD.SBus = PCD.Station
            End If

            PCD_CONNECT_SCOM = True
            Exit Function
        Catch ex As Exception
            PCD.ErrMsg = "PCD_CONNECT_SCOM Error : __ " & ex.Message
            PCD_CONNECT_SCOM = True
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_CONNECT_SCOM = False
        Finally
            ' Only a non-empty ErrMsg is logged. Codes outside the cases of COM_ERROR_HANDLER
            ' leave ErrMsg empty, so such failures produce no log entry.
            If Not PCD.ErrMsg.Length = 0 Then
                If PCD.TraceEvent Then Call AddNewEvent("Connection with SPS " & IPstation & " Aborted !")
                Call AddNewError("Connect with SPS " & IPstation & " Aborted : " & PCD.ErrMsg)
            End If
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Closes the channel behind NewConnection in two library steps and then clears the connected
    ''' and gateway-ready flags. Only a positive disconnect code counts as failure. The close result
    ''' is not checked.
    ''' </summary>
    Friend Function PCD_DISCONNECT_SCOM() As Boolean
        PCD_DISCONNECT_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            If DLLLoaded = False Then
                If MoveCurDirToPG5() = False Then Exit Function
            End If
            Ret_Long = PcdDisconnectChannel(NewConnection, 0, 0)
            If Ret_Long > 0 Then
                Call COM_ERROR_HANDLER(Ret_Long)
                PCD_DISCONNECT_SCOM = False
                Exit Function
            End If
            ' Runs only after a disconnect result of 0 or less. The flags are cleared whatever the
            ' close returns.
            Ret_Long = PcdComClose(NewConnection, 0, 0)
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_DISCONNECT_SCOM = True
            Exit Function
        Catch ex As Exception
            PCD.ErrMsg = "PCD_DISCONNECT_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_DISCONNECT_SCOM = False
        Finally
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Switches the connection to S-Bus station stn and confirms it with a status read. Only when
    ''' both succeed are PCD.Status and PCD.Station updated. On failure the previous station in
    ''' PCD.Station is set again, so later calls keep talking to the station that worked before.
    ''' </summary>
    Friend Function PCD_SETSTATION_SCOM(ByVal stn As Integer) As Boolean
        Dim sPCD_Status As Integer
        PCD_SETSTATION_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            Ret_Long = PcdSetStation(NewConnection, stn)
            ' Waits 100 ms after each station change before the next request. The restore below
            ' waits the same way.
            Thread.Sleep(100)

            If Ret_Long = 0 Then
                Ret_Long = PcdRdStatus(NewConnection, 0, sPCD_Status)
                If Ret_Long = 0 Then
                    PCD.Status = sPCD_Status
                    PCD.Station = stn
                    If PCD.TraceEvent Then Call AddNewEvent("PcdSetStation " & stn & " OK.")
                    Return True
                End If
            End If
            If PCD.TraceEvent Then Call AddNewEvent("PcdSetStation " & stn & " Aborted.")
            Call COM_ERROR_HANDLER(Ret_Long)
            ' PCD.Station still holds the old station here, because it is only updated on success.
            Ret_Long = PcdSetStation(NewConnection, PCD.Station)
            Thread.Sleep(100)
            PCD_SETSTATION_SCOM = False
            Exit Function

        Catch ex As Exception
            PCD.ErrMsg = "PCD_SETSTATION_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_SETSTATION_SCOM = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then Call AddNewError("PcdSetStation " & stn & " Error : " & PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Like PCD_SETSTATION_SCOM, but passes the IP address along with the station through
    ''' PcdSetStationEx. It sets PCD.Connected on a successful status read. Unlike the S-Bus
    ''' version, it does not restore the previous station on failure.
    ''' </summary>
    Friend Function PCD_SETIPSTATION_SCOM(ByVal stn As Long, ByVal IPAdd As String) As Boolean
        PCD_SETIPSTATION_SCOM = False
        Dim sPCD_Status As Integer
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            Ret_Long = PcdSetStationEx(NewConnection, CInt(stn), IPAdd)
            If Ret_Long = 0 Then
                Ret_Long = PcdRdStatus(NewConnection, 0, sPCD_Status)
                If Ret_Long = 0 Then
                    PCD.Status = sPCD_Status
                    PCD.Connected = True
                Else
                    Call COM_ERROR_HANDLER(Ret_Long)
                    PCD.Status = PCD_Status.PCD_OFFLINE
                    PCD_SETIPSTATION_SCOM = False
                    Exit Function
                End If
            Else
                PCD.Status = PCD_Status.PCD_OFFLINE
                Call COM_ERROR_HANDLER(Ret_Long)
                PCD_SETIPSTATION_SCOM = False
                Exit Function
            End If
            If PCD.TraceEvent Then Call AddNewEvent("Connect with SPS IP" & IPAdd & " OK.")
            PCD_SETIPSTATION_SCOM = True
        Catch ex As Exception
            PCD.ErrMsg = "PCD_SETIPSTATION_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_SETIPSTATION_SCOM = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then
                If PCD.TraceEvent Then Call AddNewEvent("Connect with SPS IP " & IPAdd & " Aborted !")
                Call AddNewError("Connect with SPS IP " & IPAdd & " Aborted : " & PCD.ErrMsg)
            End If
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Opens a new channel for another address and station with the same steps as PCD_CONNECT_SCOM,
    ''' but never reads the station back, so PCD.SBus always takes PCD.Station. sIPAddress is ByRef
    ''' but only read.
    ''' </summary>
    Friend Function changePCDConnection(ByRef sIPAddress As String, ByVal sbusStation As Integer) As Boolean
        Dim IPstation As String = ""
        Dim stn As Long
        Dim IP As String
        changePCDConnection = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            stn = sbusStation
            IP = sIPAddress

            If IsNothing(PCDOPENDATA) Then
                PCD.ErrMsg = "PG5 Connection Error : No PCDOPENDATA structure !"
                Exit Function
            End If

            If Not IP.Length = 0 Then
                PCDOPENDATA.DeviceName = IP
                IPstation = "IP : " & IP & " STN : " & stn
            Else
                IPstation = "STN : " & stn
            End If
            If stn >= 0 Then PCDOPENDATA.ReqStation.SbusStation = CType(stn, UShort)
            PCD.Station = PCDOPENDATA.ReqStation.SbusStation
            PCD.IP = PCDOPENDATA.DeviceName

            NewConnection = 0 ' first channel
            Ret_Long = PcdConnectChannel(NewConnection, PCDOPENDATA, 0, 0)
            If Ret_Long = 0 Then
                PCD.Connected = True
            Else
                PCD.Connected = False
                Gateway.ChannelReady = False
                PCD.Status = PCD_Status.PCD_OFFLINE
                Call COM_ERROR_HANDLER(Ret_Long)
                changePCDConnection = False
                Exit Function
            End If
            If PCD.TraceEvent Then Call AddNewEvent("Connection with SPS " & IPstation & " OK.")
            PCD.SBus = PCD.Station
            changePCDConnection = True
        Catch ex As Exception
            PCD.ErrMsg = "changePCDConnection Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            changePCDConnection = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then
                If PCD.TraceEvent Then Call AddNewEvent("Connection with SPS " & IPstation & " Aborted !")
                Call AddNewError("Connect with SPS " & IPstation & " Aborted : " & PCD.ErrMsg)
            End If
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Reads the CPU 0 status into PCD.Status and returns it through newPCDStatus. A failed read
    ''' reports PCD_OFFLINE instead. noError only suppresses the error queue entry; the message
    ''' stays in PCD.ErrMsg.
    ''' </summary>
    Friend Function PCD_READSTATUS_SCOM(ByRef newPCDStatus As Integer, Optional ByVal noError As Boolean = False) As Boolean
        Dim sPCD_Status As Integer
        PCD_READSTATUS_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            If DLLLoaded = False Then
                If MoveCurDirToPG5() = False Then Exit Function
            End If
            Ret_Long = PcdRdStatus(NewConnection, 0, sPCD_Status)
            If Ret_Long = 0 Then
                PCD.Status = sPCD_Status
                newPCDStatus = PCD.Status
            Else
                PCD.Status = PCD_Status.PCD_OFFLINE
                newPCDStatus = PCD.Status
                Call COM_ERROR_HANDLER(Ret_Long)
                PCD_READSTATUS_SCOM = False
                Exit Function
            End If
            If PCD.TraceRW Then Call AddNewEvent("Read SPS Status OK. (" & PCD.Status.ToString & ")")
            Return True
        Catch ex As Exception
            PCD.ErrMsg = "PCD_READSTATUS_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_READSTATUS_SCOM = False
        Finally
            If Not noError Then
                If Not PCD.ErrMsg.Length = 0 Then AddNewError(PCD.ErrMsg)
            End If
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Restarts the given CPU with type 0. Only a positive return code counts as failure. The error
    ''' text passed on is the message from COM_ERROR_HANDLER with a prefix.
    ''' </summary>
    Friend Function PCD_RESTART_SCOM(ByVal CPU As Integer) As Boolean
        PCD_RESTART_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            If DLLLoaded = False Then
                If MoveCurDirToPG5() = False Then Exit Function
            End If
            Ret_Long = PcdRestart(NewConnection, CPU, 0)
            If Ret_Long > 0 Then
                Call COM_ERROR_HANDLER(Ret_Long)
                PCD.ErrMsg = "PCD Set Stop Error : " & PCD.ErrMsg
                PCD_RESTART_SCOM = False
                Exit Function
            End If
            If PCD.TraceRW Then Call AddNewEvent("Set SPS in Restart OK.")
            PCD_RESTART_SCOM = True
        Catch ex As Exception
            PCD.ErrMsg = "PCD Set Restart Error : " & ex.Message
            PCD_RESTART_SCOM = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then AddNewError(PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Puts the given CPU into run. Only a positive return code counts as failure. An exception
    ''' leaves PCD.ErrMsg empty, so nothing is queued for it.
    ''' </summary>
    Friend Function PCD_RUN_SCOM(ByVal CPU As Integer) As Boolean
        PCD_RUN_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            Ret_Long = PcdRun(NewConnection, CPU)
            If Ret_Long > 0 Then
                Call COM_ERROR_HANDLER(Ret_Long)
                Return False
            End If
            If PCD.TraceRW Then Call AddNewEvent("Set SPS to Run OK.")
            Return True
        Catch ex As Exception
            PCD_RUN_SCOM = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then AddNewError(PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Same status read as PCD_READSTATUS_SCOM, without the ByRef output and without the option to
    ''' skip logging. The status is only kept in PCD.Status.
    ''' </summary>
    Friend Function getSPSStatus() As Boolean
        Dim sPCD_Status As Integer
        getSPSStatus = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            If DLLLoaded = False Then
                If MoveCurDirToPG5() = False Then Exit Function
            End If
            Ret_Long = PcdRdStatus(NewConnection, 0, sPCD_Status)
            If Ret_Long = 0 Then
                PCD.Status = sPCD_Status
            Else
                PCD.Status = PCD_Status.PCD_OFFLINE
                Call COM_ERROR_HANDLER(Ret_Long)
                Exit Function
            End If
            If PCD.TraceRW Then Call AddNewEvent("Read SPS Status OK. (" & PCD.Status.ToString & ")")
            Return True
        Catch ex As Exception
            PCD.ErrMsg = "PCD_READSTATUS_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then AddNewError(PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Fills sFW and the display text sInfosTxt from one of two sources. When NTSystem is non-zero,
    ''' the firmware text comes from the onboard info block. Otherwise it comes from PcdRdVersion,
    ''' optionally preceded by a read of a boot loader version into BooterVers. Returns True only
    ''' when the firmware read succeeded.
    ''' </summary>
    Friend Function PCD_READFWVERSION_SCOM(ByRef sFW As String, ByRef sInfosTxt As String, ByVal NTSystem As Integer, Optional ByRef BooterVers As Integer = 0, Optional ByRef readBooterVers As Boolean = False) As Boolean
        Dim lBytes As RegisterToBytes
        Dim VersionStruct As PCD_sFW
        Dim ldRet As Boolean = False
        PCD_READFWVERSION_SCOM = False
        Try
            Call PCDSemaphore.WaitOne()
            PCD.ErrMsg = ""
            sFW = ""
            ' NTSystem is an Integer used as a condition, so any non-zero value takes this branch.
            If NTSystem Then
                Dim SystemInfo As PCD_ONBOARDINFO
                SystemInfo = Nothing
                Ret_Long = PcdGetOnboardInfo(NewConnection, SystemInfo)
                If Ret_Long > 0 Then
                    COM_ERROR_HANDLER(Ret_Long)
                    Exit Function
                End If
                ' The bytes are decoded with UTF-7, then the padding nulls become spaces and Trim
                ' drops them. For example, "1.28.10" followed by nulls gives "1.28.10".
                sFW = System.Text.Encoding.UTF7.GetString(SystemInfo.szFWVersion)
                sFW = sFW.Replace(vbNullChar, " ").Trim
                sInfosTxt = "FW " & sFW
                ldRet = True
            Else
                If readBooterVers Then ' read bootloader version
                    ReDim PCDRegister(1)
                    ' Reads one item of type 82 at address 67 (the value of PCD_NOTIMEOUT) into
                    ' PCDRegister(0).
                    Ret_Long = PcdRdRTC(NewConnection, 82, PCD_NOTIMEOUT, 1, PCDRegister(0))
                    If Ret_Long = 0 Then
                        ' Splits the register into bytes from most to least significant. For
                        ' example, &H30313233 gives 48, 49, 50, 51.
                        lBytes.Char0 = PCDRegister(0) \ &H1000000
                        lBytes.Char1 = (PCDRegister(0) Mod &H1000000) \ &H10000
                        lBytes.Char2 = (PCDRegister(0) Mod &H10000) \ &H100I
                        lBytes.Char3 = PCDRegister(0) Mod &H100
                        ' PCD_BADPWRD is 48, so the test accepts only bytes 48 to 57, the ASCII
                        ' digits 0 to 9. Any other byte sets BooterVers to 0.
                        If lBytes.Char0 >= PCD_BADPWRD And lBytes.Char0 < 58 And
                            lBytes.Char1 >= PCD_BADPWRD And lBytes.Char1 < 58 And
                            lBytes.Char2 >= PCD_BADPWRD And lBytes.Char2 < 58 And
                            lBytes.Char3 >= PCD_BADPWRD And lBytes.Char3 < 58 Then
                            ' The four digits form a string that Option Strict Off converts to the
                            ' Integer BooterVers. For example, "0123" becomes 123, so leading
                            ' zeros are lost.
                            BooterVers = Chr(lBytes.Char0) & Chr(lBytes.Char1) & Chr(lBytes.Char2) & Chr(lBytes.Char3)
                        Else
                            BooterVers = 0
                        End If
                    End If
                End If
                VersionStruct.fw = ""
                Ret_Long = PcdRdVersion(NewConnection, VersionStruct)
                If Ret_Long = 0 Then
                    ' Takes 3 characters starting at index 5. A version string shorter than 8
                    ' characters throws, and the Catch handles it.
                    sFW = VersionStruct.fw.Substring(5, 3)
                    ldRet = True
                End If
                If readBooterVers Then
                    ' With the boot loader read enabled, the text reads like "FW 1A0 B123", or
                    ' "B0" when the read failed or returned non-digits.
                    sInfosTxt = "FW " & sFW & " B" & BooterVers
                Else
                    sInfosTxt = "FW " & sFW
                End If
            End If
            ' Returning inside Try still runs the Finally block, so the semaphore is released on
            ' this path too.
            Return ldRet

        Catch ex As Exception
            PCD.ErrMsg = "PCD_READFWVERSION_SCOM Error : " & ex.Message
            PCD.Connected = False
            Gateway.ChannelReady = False
            PCD_READFWVERSION_SCOM = False
        Finally
            If Not PCD.ErrMsg.Length = 0 Then AddNewError(PCD.ErrMsg)
            PCDSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Compares dotted version strings part by part as numbers and returns True only when sVersion2
    ''' is higher at the first differing position. For example, "1.2.9" and "1.3" give True at the
    ''' second part, and "1.4" and "1.3.7" give False. Positions beyond the shorter string are
    ''' ignored, so "1.2" and "1.2.1" give False. Val turns non-numeric parts into 0, and any
    ''' exception returns False.
    ''' </summary>
    Friend Function needVersionUpdate(ByVal sVersion1 As String, ByVal sVersion2 As String) As Boolean
        Dim lastVers() As String
        Dim userVers() As String
        Dim s As Integer
        Dim lastValue As Integer
        Dim userValue As Integer
        needVersionUpdate = False
        Try
            lastVers = sVersion1.Split(".")
            userVers = sVersion2.Split(".")
            For s = 0 To lastVers.Length - 1
                If s < userVers.Length Then
                    lastValue = Val(lastVers(s))
                    userValue = Val(userVers(s))
                    If lastValue > userValue Then
                        Return False
                    ElseIf lastValue < userValue Then
                        Return True
                    End If
                Else
                    ' With s past the end of userVers this skips the rest, because every later s
                    ' is past the end as well.
                    Continue For
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks that ScommDll52.dll exists in PG5AppsDir and makes that folder the current drive and
    ''' directory, so the library can be loaded by its bare file name. Failure shows a message box,
    ''' clears DLLLoaded and PCD.AutoConn, and returns False. It takes no lock, because callers
    ''' already hold PCDSemaphore.
    ''' </summary>
    Private Function MoveCurDirToPG5() As Boolean
        Try
            If Not IO.File.Exists(PG5AppsDir & "\ScommDll52.dll") Then
                PCD.ErrMsg = "No PG5 ScommDll found !" & vbNewLine & "Looking in: " & PG5AppsDir
                newLogEvent(LogTypes.EROR, "MoveCurDirToPG5: No PG5 ScommDll '" & PG5AppsDir & "' not found", "")
                MsgBox(PCD.ErrMsg, vbCritical)
                DLLLoaded = False
                PCD.AutoConn = 0
                Return False
            End If
            Dim PG5ApCurDir = CurDir()
            ' The comparison is case-sensitive text, so a path that differs only in letter case
            ' also leads to a directory change.
            If PG5ApCurDir <> PG5AppsDir Then
                Dim NewPath = PG5AppsDir
                If Len(NewPath) > 1 Then
                    ' The drive is switched first, because ChDir alone does not change the current
                    ' drive. The length test guards Left against a one-character path.
                    ChDrive(Left(NewPath, 1))
                    ChDir(NewPath)
                    newLogEvent(LogTypes.INFO, $"MoveCurDirToPG5: changed CurDir to '{CurDir()}'", "")
                End If
            End If
            Return True
        Catch ex As Exception
            PCD.ErrMsg = "MoveCurDirToPG5 function Error : " & ex.Message
            MsgBox(PCD.ErrMsg, vbCritical)
            PCD.AutoConn = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a library return code into PCD.ErrMsg and a PCD.Connected state. Codes such as NAK,
    ''' BCC error, size and run-state errors keep the connection marked as open, while
    ''' communication, open and lock failures mark it closed. A closed state also clears
    ''' Gateway.ChannelReady.
    ''' </summary>
    Private Sub COM_ERROR_HANDLER(ByVal resp As Long)
        'Constantes de Retour pour PcdConnOpen
        Select Case resp
            Case PCD_OK
                ' Even a success code leaves a non-empty message, which a caller's Finally block
                ' queues as an error if it ever reaches this case.
                PCD.ErrMsg = "PCD_OK!"
                PCD.Connected = True
            Case PCD_NAK
                PCD.ErrMsg = " PCD_NAK"
                PCD.Connected = True
            Case PCD_COMERR
                PCD.ErrMsg = " PCD_COMERR"
                PCD.Connected = False
            Case PCD_BCCERR
                PCD.ErrMsg = " PCD_BCCERR"
                PCD.Connected = True
            Case PCD_INVALID
                PCD.ErrMsg = " PCD_INVALID"
                PCD.Connected = False
            Case PCD_P8CONN
                PCD.ErrMsg = " PCD_P8CONN"
                PCD.Connected = False
            Case PCD_NORESP
                PCD.ErrMsg = " PCD_NORESP"
                PCD.Connected = False
            Case PCD_NODCD
                PCD.ErrMsg = " PCD_NODCD"
                PCD.Connected = False
            Case PCD_INUSE
                PCD.ErrMsg = " PCD_INUSE"
                PCD.Connected = False
            Case PCD_BADPARM
                PCD.ErrMsg = " PCD_BADPARM"
                PCD.Connected = False
            Case PCD_VERIFERR
                PCD.ErrMsg = " PCD_VERIFERR"
                PCD.Connected = False
            Case PCD_OUTOFMEM
                PCD.ErrMsg = " PCD_OUTOFMEM"
                PCD.Connected = False
            Case PCD_WRONGCPU
                PCD.ErrMsg = " PCD_WRONGCPU"
                PCD.Connected = False
            Case PCD_NOCPU
                PCD.ErrMsg = " PCD_NOCPU"
                PCD.Connected = False
            Case PCD_UNKNOWN
                PCD.ErrMsg = " PCD_UNKNOWN"
                PCD.Connected = False
            Case PCD_DIFF
                PCD.ErrMsg = " PCD_DIFF"
                PCD.Connected = False
            Case PCD_CANTOPEN
                PCD.ErrMsg = " PCD_CANTOPEN"
                PCD.Connected = False
            Case PCD_WRERROR
                PCD.ErrMsg = " PCD_WRERROR"
                PCD.Connected = False
            Case PCD_RDERROR
                PCD.ErrMsg = " PCD_RDERROR"
                PCD.Connected = False
            Case PCD_BADFILE
                PCD.ErrMsg = " PCD_BADFILE"
                PCD.Connected = False
            Case PCD_CSERROR
                PCD.ErrMsg = " PCD_CSERROR"
                PCD.Connected = False
            Case PCD_BADHDR
                PCD.ErrMsg = " PCD_BADHDR"
                PCD.Connected = False
            Case PCD_CODESIZE
                PCD.ErrMsg = " PCD_CODESIZE"
                PCD.Connected = True
            Case PCD_TEXTSIZE
                PCD.ErrMsg = " PCD_TEXTSIZE"
                PCD.Connected = True
            Case PCD_EXTSIZE
                PCD.ErrMsg = " PCD_EXTSIZE"
                PCD.Connected = True
            Case PCD_NOTINIT
                PCD.ErrMsg = " PCD_NOTINIT"
                PCD.Connected = True
            Case PCD_EPROM
                PCD.ErrMsg = " PCD_EPROM"
                PCD.Connected = True
            Case PCD_CANCEL
                PCD.ErrMsg = " PCD_CANCEL"
                PCD.Connected = True
            Case PCD_NOTDEF
                PCD.ErrMsg = " PCD_NOTDEF"
                PCD.Connected = True
            Case PCD_RUNNING
                PCD.ErrMsg = " PCD_RUNNING"
                PCD.Connected = True
            Case PCD_NOTPROG
                PCD.ErrMsg = " PCD_NOTPROG"
                PCD.Connected = True
            Case PCD_NOCHGEXT
                PCD.ErrMsg = " PCD_NOCHGEXT"
                PCD.Connected = True
            Case PCD_NOTOPEN
                PCD.ErrMsg = " PCD_NOTOPEN"
                PCD.Connected = False
            Case PCD_COMBUSY
                PCD.ErrMsg = " PCD_COMBUSY"
                PCD.Connected = True
            Case PCD_LOCKED
                PCD.ErrMsg = " PCD_LOCKED"
                PCD.Connected = False
            ' Unlisted codes mark the connection closed without setting a message, so PCD.ErrMsg
            ' keeps whatever text it had before.
            Case Else
                PCD.Connected = False
        End Select
        If PCD.Connected = False Then Gateway.ChannelReady = False
    End Sub

    ''' <summary>
    ''' Checks that the configured data block is an M-Bus gateway buffer by reading its first 5
    ''' items: signature, buffer version, driver version, channel type and number, and baud rate. It
    ''' stores these in Gateway and rejects versions that are too old. Then it reads the onboard
    ''' firmware and hardware names (a failure there is tolerated) and requires the controller to be
    ''' in run. It takes no semaphore, and every failure path leaves Gateway.ChannelReady False.
    ''' </summary>
    Friend Function MBus_TestDB() As Boolean
        Dim channelType, channelNumber As Integer
        Dim PCDStatus As Integer
        Dim sOnboardText As String = ""
        Try
            ReDim PCDRegister(4)
            Ret_Long = PcdRdDBItem(NewConnection, Gateway.Channel.DBAddress, 0, 5, PCDRegister(0))
            If Ret_Long = 0 Then
                If PCDRegister(0) = &H4D425553 Then 'MBUS
                    Gateway.BufferVers = PCDRegister(1)
                    If Gateway.BufferVers < minDBVers Then
                        PCD.ErrMsg = "Invalid DB Version " & Gateway.BufferVers & " < min. DB vers " & minDBVers
                        newLogEvent(LogTypes.COMM, PCD.ErrMsg, "")
                        Exit Function
                    End If
                    Gateway.DriverVers = PCDRegister(2)
                    ' Only the low 16 bits of item 4 form the baud rate. For example, &H00002580
                    ' gives 9600.
                    Gateway.Baudrate = PCDRegister(4) Mod &H10000
                    Ret_Long = PCDRegister(3)
                    ' Item 3 packs the channel type in its low 16 bits and the channel number in
                    ' its high 16 bits. For example, &H000301E5 gives type 485 (RS 485) and
                    ' channel 3.
                    channelType = Ret_Long Mod &H10000
                    Select Case channelType
                        Case 10
                            Gateway.ChannelType = "TCP Gateway"
                            ' The driver version compares as one integer, so 2007218 is the lowest
                            ' accepted value for the gateway channel types.
                            If Gateway.DriverVers < 2007218 Then
                                PCD.ErrMsg = "FBox library 2.7.218 or later is required for using NG-MScan2 with a TCP Gateway!"
                                newLogEvent(LogTypes.COMM, PCD.ErrMsg, "")
                                Exit Function
                            End If
                        Case 11
                            Gateway.ChannelType = "UDP Gateway"
                            If Gateway.DriverVers < 2007218 Then
                                PCD.ErrMsg = "FBox library 2.7.218 or later is required for using NG-MScan2 with a UDP Gateway!"
                                newLogEvent(LogTypes.COMM, PCD.ErrMsg, "")
                                Exit Function
                            End If
                        Case 232
                            Gateway.ChannelType = "RS 232"
                        Case 485
                            Gateway.ChannelType = "RS 485"
                        Case 486
                            Gateway.ChannelType = "RS 485 short timing"
                        Case 422
                            Gateway.ChannelType = "RS 422"
                        Case 270
                            Gateway.ChannelType = "F270 (RS485)"
                        Case 700
                            Gateway.ChannelType = "F27x (frame protocol)"
                        Case 200
                            Gateway.ChannelType = "Ethernet"
                        Case Else
                            Gateway.ChannelType = "Unknown " & channelType
                    End Select
                    channelNumber = CInt(Ret_Long \ &H10000)
                    ' The channel number reported by the buffer replaces the number taken from the
                    ' symbol file.
                    If channelNumber <> Gateway.Channel.Number Then Gateway.Channel.Number = channelNumber
                    Dim sInfosvalue As PCD_ONBOARDINFO
                    sInfosvalue = Nothing
                    Ret_Long = PcdGetOnboardInfo(NewConnection, sInfosvalue)
                    ' A failed onboard read is logged through COM_ERROR_HANDLER but does not stop
                    ' the test. Firmware and Hardware then keep their previous values.
                    If Ret_Long > 0 Then
                        COM_ERROR_HANDLER(Ret_Long)
                    Else
                        sOnboardText = System.Text.Encoding.UTF7.GetString(sInfosvalue.szFWVersion)
                        Gateway.Firmware = sOnboardText.Replace(vbNullChar, " ").Trim
                        sOnboardText = System.Text.Encoding.UTF7.GetString(sInfosvalue.szSystemName)
                        Gateway.Hardware = sOnboardText.Replace(vbNullChar, " ").Trim
                    End If
                    Ret_Long = PcdRdStatus(NewConnection, 0, PCDStatus)
                    If Ret_Long = 0 Then
                        PCD.Status = PCDStatus
                        ' Only the two run states let the driver answer the handshake, so any
                        ' other status fails the test.
                        If Not (PCD.Status = PCD_Status.PCD_CRUN Or PCD.Status = PCD_Status.PCD_RUN) Then
                            PCD.ErrMsg = "PCD is not in Run, can not get handshake"
                            newLogEvent(LogTypes.COMM, PCD.ErrMsg, "")
                            Return False
                        End If
                    Else
                        COM_ERROR_HANDLER(Ret_Long)
                        Exit Function
                    End If
                    Return True
                Else
                    PCD.ErrMsg = "Invalid DB " & Gateway.Channel.DBAddress
                    newLogEvent(LogTypes.COMM, PCD.ErrMsg, "")
                End If
            Else
                COM_ERROR_HANDLER(Ret_Long)
            End If
            Gateway.ChannelReady = False
            MBus_TestDB = False

        Catch ex As Exception
            PCD.ErrMsg = "MBus_TestDB Error : " & Err.Description
            MBus_TestDB = False
        End Try
    End Function

    ''' <summary>
    ''' Brings the gateway handshake into the Ready state and stores the outcome in
    ''' Gateway.ChannelReady. Ready is accepted at once. Free is answered with a request and a wait
    ''' of up to about 20 s. Busy is waited out for about 3 s. A fatal driver code fails. An unknown
    ''' value, including the 0 returned when the handshake read fails, counts as ready.
    ''' </summary>
    Friend Function MBus_SetReady() As Boolean
        Dim HandShake As Long
        Try
            HandShake = MBus_GetHandshake()
            Select Case HandShake
                Case PCD_HandshakeDriver.Ready
                    Gateway.ChannelReady = True
                Case PCD_HandshakeDriver.Free
                    Gateway.ChannelReady = setRequestStatus()
                Case PCD_HandshakeDriver.Busy
                    ' PCD_RUNNING is used here only for its value of 30, giving 31 polls of 100 ms
                    ' each.
                    Gateway.ChannelReady = CType(waitReadyStatus(PCD_RUNNING), Boolean)
                Case PCD_HandshakeDriver.FatalError
                    PCD.ErrMsg = "PCD Driver fatal error code !"
                    Gateway.ChannelReady = False
                Case Else
                    Gateway.ChannelReady = True
                    Return True
            End Select
            Return Gateway.ChannelReady
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Polls the handshake iS_10 + 1 times at 100 ms intervals and returns True as soon as it reads
    ''' Ready. For example, 30 gives 31 polls, about 3.1 s, and the message reports 30 \ 10 = 3 s.
    ''' It returns a Boolean typed as Object, which the caller converts back.
    ''' </summary>
    Private Function waitReadyStatus(ByVal iS_10 As Integer) As Object
        Try
            Dim i As Integer
            For i = 0 To iS_10
                ' DoEvents keeps the window message loop running during the wait. Other UI code
                ' can therefore run, and may call into this class, before the loop ends.
                Application.DoEvents()
                Thread.Sleep(100)
                If MBus_GetHandshake() = PCD_HandshakeDriver.Ready Then Return True
            Next
            PCD.ErrMsg = "DB Handshake is not ready after " & iS_10 \ 10 & " sec."
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the client Request value into the handshake item and waits for the driver to answer
    ''' Ready. It polls every 250 ms and gives up after 81 polls, about 20 s. If the write fails,
    ''' the method ends with the default result False.
    ''' </summary>
    Private Function setRequestStatus() As Boolean
        Dim waitloop As Integer
        Try
            If MBus_SetHandshake(PCD_HandshakeClient.Request) = False Then Exit Function

            waitloop = 0
            While MBus_GetHandshake() <> PCD_HandshakeDriver.Ready
                Application.DoEvents()
                Threading.Thread.Sleep(250)
                waitloop = waitloop + 1
                If waitloop > 80 Then
                    PCD.ErrMsg = "DB Handshake is not ready after 20 seconds."
                    Exit Function
                End If
            End While
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' When the gateway supports it, asks the driver to re-initialize the F27x module through the
    ''' handshake item and waits for Ready, polling up to 21 times at 250 ms, about 5 s. Without
    ''' support it returns True at once.
    ''' </summary>
    Friend Function MBus_setReInitF27x() As Boolean
        Dim waitloop As Integer
        Try
            If Gateway.SupportF27xReInit Then
                If MBus_SetHandshake(PCD_HandshakeClient.ReInitF27x) = False Then Exit Function
                waitloop = 0
                While MBus_GetHandshake() <> PCD_HandshakeDriver.Ready
                    Application.DoEvents()
                    Thread.Sleep(250)
                    waitloop = waitloop + 1
                    If waitloop > 20 Then
                        PCD.ErrMsg = "F27x re-initialization failed after 5 seconds."
                        Exit Function
                    End If
                End While
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the handshake from item 14 of the gateway block; the offset is the value of PCD_NOCPU.
    ''' On a read error or an exception it falls through and returns 0, which callers must not
    ''' confuse with a real handshake value.
    ''' </summary>
    Friend Function MBus_GetHandshake() As Long
        Try
            ReDim PCDRegister(1)
            Ret_Long = PcdRdDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_NOCPU, 1, PCDRegister(0))
            If Ret_Long = 0 Then
                Return PCDRegister(0)
            End If
            COM_ERROR_HANDLER(Ret_Long)
        Catch ex As Exception
            PCD.ErrMsg = "MBus_Handshake Error : " & Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Writes newValue to the handshake item 14, the same item MBus_GetHandshake reads. Returns
    ''' True only when the library reports 0.
    ''' </summary>
    Friend Function MBus_SetHandshake(ByVal newValue As Integer) As Boolean
        Try
            Ret_Long = PcdWrDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_NOCPU, 1, newValue)
            If Ret_Long = 0 Then
                MBus_SetHandshake = True
                Exit Function
            End If
            COM_ERROR_HANDLER(Ret_Long)
        Catch ex As Exception
            PCD.ErrMsg = "MBus_Handshake Error : " & Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Writes newValue to item 13 of the gateway block; the offset is the value of PCD_WRONGCPU.
    ''' Failures return the default False.
    ''' </summary>
    Friend Function MBus_SetTimeout(ByVal newValue As Integer) As Boolean
        Try
            Ret_Long = PcdWrDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_WRONGCPU, 1, newValue)
            If Ret_Long = 0 Then
                Return True
            End If
            COM_ERROR_HANDLER(Ret_Long)
        Catch ex As Exception
            PCD.ErrMsg = "MBus_SetTimeout Error : " & Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Sends a telegram to the gateway. Item 15 gets the byte length, the following items get the
    ''' bytes packed four per 32-bit register, first byte most significant. Then the handshake item
    ''' gets TxResponse or TxNoResponse, depending on tel.WaitResp. Both writes must succeed for
    ''' True. tel.Data is ByRef and is padded with zero bytes up to a multiple of 4.
    ''' </summary>
    Friend Function MBus_Write(ByRef tel As PG5Gateway.MBusTelegram) As Boolean
        Dim preLength As Integer
        Dim Index, regIndex, ibyte, Handshake As Integer
        Try
            preLength = tel.Length \ 4

            'F27 OK : Index = preLength * 4
            Index = preLength * 4
            ' Rounds the register count up. For example, Length 6 gives preLength 2 and Index 8,
            ' so Data grows to 8 bytes with two zero bytes at the end.
            If tel.Length > preLength * 4 Then
                preLength += 1
                Index = preLength * 4
                ReDim Preserve tel.Data(Index - 1)
            End If
            ' Element 0 holds the length, and elements 1 to preLength hold the packed bytes, so
            ' preLength + 1 items are written.
            ReDim PCDRegister(preLength)
            PCDRegister(0) = tel.Length
            ibyte = 0
            regIndex = 1
            For i As Integer = 0 To Index - 1
                If ibyte = 0 Then
                    PCDRegister(regIndex) = tel.Data(i)
                Else
                    ' Each byte shifts the register left by 8 before the next byte is added. For
                    ' example, bytes 10 7B 01 7C give &H107B017C.
                    PCDRegister(regIndex) = PCDRegister(regIndex) << 8
                    PCDRegister(regIndex) += tel.Data(i)
                End If
                If ibyte < 3 Then
                    ibyte += 1
                Else
                    ibyte = 0
                    regIndex += 1
                End If
            Next

            ' The bytes are written before the handshake, so the driver finds a complete telegram
            ' when it sees the transmit request.
            Ret_Long = PcdWrDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_UNKNOWN, preLength + 1, PCDRegister(0))
            If Ret_Long = 0 Then
                If tel.WaitResp Then Handshake = PCD_HandshakeClient.TxResponse Else Handshake = PCD_HandshakeClient.TxNoResponse
                Ret_Long = PcdWrDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_NOCPU, 1, Handshake)
                If Ret_Long = 0 Then
                    Return True
                Else
                    COM_ERROR_HANDLER(Ret_Long)
                End If
            Else
                COM_ERROR_HANDLER(Ret_Long)
            End If
            MBus_Write = False
        Catch ex As Exception
            MBus_Write = False
        End Try
    End Function

    ''' <summary>
    ''' Reads a gateway response into tel. Item 15 holds the frame type in its high 16 bits and the
    ''' data size in its low 16 bits. The data bytes follow from item 16, four per register, most
    ''' significant first. tel.Response is built as hex pairs separated by spaces. With NoHeader,
    ''' the M-Bus start bytes, the checksum and the stop byte 16 are added around the data bytes.
    ''' </summary>
    Friend Function MBus_GetResponse(ByRef tel As PG5Gateway.MBusTelegram, ByVal NoHeader As Boolean) As Boolean
        Dim size As Integer
        Dim signvalue(3) As Integer
        Dim respValue As Long
        Dim frameType As Integer
        Dim i As Integer
        Dim Dlen As Integer
        Dim DataCount, DataLen, Cs, byteCount As Integer
        Try
            ReDim PCDRegister(0)
            Ret_Long = PcdRdDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_UNKNOWN, 1, PCDRegister(0))
            If Ret_Long = 0 Then
                frameType = PCDRegister(0) \ &H10000I
                size = PCDRegister(0) Mod &H10000I
            Else
                COM_ERROR_HANDLER(Ret_Long)
                tel.ErrorTxt = "Test Handshake Error : " & PCD.ErrMsg
                MBus_GetResponse = False
                Exit Function
            End If
            ' PCD_DIFF is used here only for its value of 16 (&H10), which marks a short frame.
            If frameType = PCD_DIFF Then
                tel.Frame = PG5Gateway.MBusFrame.Short
                tel.Length = 5
            ElseIf frameType = &H68 Then 'long or control frame
                ' A long frame of size 0 counts as a control frame with a length byte of 3. Since
                ' size stays 0, it ends at the final branch, "No data in the response".
                If size = 0 Then
                    tel.Frame = PG5Gateway.MBusFrame.Control
                    Dlen = 3
                Else
                    tel.Frame = PG5Gateway.MBusFrame.Long
                    Dlen = size
                End If
                tel.Length = Dlen + 6
            ElseIf frameType = &HE5 Then   'STU E5
                tel.Frame = PG5Gateway.MBusFrame.Single
                tel.Length = 1
                tel.Response = "E5"
                ' A single E5 character returns right away without reading any data items.
                Return True
            Else
                tel.ErrorTxt = "Invalid Handshake Rx Type : " & frameType
                MBus_GetResponse = False
                Exit Function
            End If
            tel.Response = ""
            If NoHeader Then
                Select Case tel.Frame
                    Case PG5Gateway.MBusFrame.Short
                        tel.Response = "10"
                    Case PG5Gateway.MBusFrame.Control, PG5Gateway.MBusFrame.Long
                        ' The length byte appears twice between two 68 bytes. For example, Dlen 15
                        ' gives "68 0F 0F 68 ".
                        tel.Response = "68 " & Dlen.ToString("X2") & " " & Dlen.ToString("X2") & " 68 "
                    Case Else
                End Select
                ' Without an external header the length has to fit in the one-byte L field, hence
                ' the limit of 255. With a header the limit is 261 (&H105).
                If size > 255 Then
                    tel.ErrorTxt = "Too many data (" & size & " bytes) in the response !"
                    MBus_GetResponse = False
                    Exit Function
                End If
            Else
                If size > &H105I Then
                    tel.ErrorTxt = "Too many data (" & size & " bytes) in the response !"
                    MBus_GetResponse = False
                    Exit Function
                End If
            End If
            If size > 0 Then
                ' Rounds the register count up. For example, size 5 gives DataCount 2, so the
                ' second register adds only its top byte.
                DataCount = size \ 4
                If size > DataCount * 4 Then DataCount += 1
                ReDim PCDRegister(DataCount - 1)
                Ret_Long = PcdRdDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_DIFF, DataCount, PCDRegister(0))
                If Ret_Long = 0 Then
                    byteCount = 0
                    DataLen = 0
                    Cs = 0
                    For i = 0 To DataCount - 1
                        ' Widening the register to Long keeps the sign bits, but each And &HFF
                        ' still picks out the right byte. signvalue(3) is the most significant
                        ' byte and is emitted first.
                        respValue = PCDRegister(i)
                        signvalue(0) = respValue And &HFF
                        respValue = respValue >> 8
                        signvalue(1) = respValue And &HFF
                        respValue = respValue >> 8
                        signvalue(2) = respValue And &HFF
                        respValue = respValue >> 8
                        signvalue(3) = respValue And &HFF
                        byteCount = 3
                        Do
                            If NoHeader Then
                                ' The checksum is the sum of the data bytes modulo 256. For
                                ' example, bytes 08 FD 72 give &H177, which becomes &H77.
                                Cs += signvalue(byteCount)
                                Cs = Cs Mod &H100
                            End If
                            tel.Response += signvalue(byteCount).ToString("X2") & " "
                            DataLen += 1
                            ' Stops within the last register once size bytes have been emitted, so
                            ' the padding bytes are never added.
                            If DataLen >= size Then Exit Do
                            byteCount -= 1
                        Loop While byteCount >= 0
                    Next
                    If NoHeader Then
                        tel.Response += " " & Cs.ToString("X2")
                        tel.Response += " 16"
                    End If
                Else
                    COM_ERROR_HANDLER(Ret_Long)
                    tel.ErrorTxt = "PG5 Error : " & PCD.ErrMsg
                    MBus_GetResponse = False
                    Exit Function
                End If
                MBus_GetResponse = True
            Else  'size=0
                tel.ErrorTxt = "No data in the response !"
                MBus_GetResponse = False
            End If
        Catch ex As Exception
            tel.ErrorTxt = "MBus_GetResponse Error : " & Err.Description
            MBus_GetResponse = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the driver error code and its argument from items 16 and 17 of the gateway block into
    ''' tel.ErrorTxt. Codes found in PCDDriverErrors get their description, and other codes show
    ''' "Not defined". It returns False on every path, so only tel carries the result.
    ''' </summary>
    Friend Function MBus_GetErrorCode(ByRef tel As PG5Gateway.MBusTelegram) As Boolean
        Try
            ReDim PCDRegister(1)
            Ret_Long = PcdRdDBItem(NewConnection, Gateway.Channel.DBAddress, PCD_DIFF, 2, PCDRegister(0))
            If Ret_Long = 0 Then
                Dim errDesc As String = "Not defined"
                If PCDDriverErrors.ContainsKey(PCDRegister(0)) Then
                    errDesc = PCDDriverErrors(PCDRegister(0))
                Else
                    errDesc = "Not defined"
                End If
                If PCDRegister(0) = 0 Then
                    tel.ErrorTxt = "PCD Driver Error code : " & PCDRegister(0)
                Else
                    tel.ErrorTxt = "PCD Driver Error code : " & PCDRegister(0) & " (" & errDesc & ")  Error argument : " & PCDRegister(1).ToString("X") & "h"
                    ' Both bits must be set in the argument, &H20000000 and &H10 (the value of
                    ' PCD_DIFF), for the telegram to be marked with F27LimitActive.
                    If (PCDRegister(1) And &H20000000) > 0 And (PCDRegister(1) And PCD_DIFF) > 0 Then 'flag for extended frame support and M-Bus error
                        newLogEvent(LogTypes.INFO, "PG5Connector: F27x limitation detected", "")
                        tel.F27LimitActive = True
                    End If
                End If
                MBus_GetErrorCode = False
                Exit Function
            Else
                COM_ERROR_HANDLER(Ret_Long)
                tel.ErrorTxt = "PG5 Error : " & PCD.ErrMsg
                MBus_GetErrorCode = False
            End If
        Catch ex As Exception
            tel.ErrorTxt = "MBus_GetErrorCode Error : " & Err.Description
            MBus_GetErrorCode = False
        End Try
    End Function

    ''' <summary>
    ''' Queues a timestamped event line when PG5EventsQueue exists. Any exception is swallowed, so
    ''' logging never breaks a caller.
    ''' </summary>
    Private Sub AddNewEvent(ByVal sEvent As String)
        Try
            If Not IsNothing(PG5EventsQueue) Then PG5EventsQueue.Enqueue(CStr(Now()) & " - " & sEvent)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Queues a timestamped error line when PG5ErrorsQueue exists. Exceptions are swallowed, so the
    ''' Finally blocks that call it cannot throw from here.
    ''' </summary>
    Private Sub AddNewError(ByVal sError As String)
        Try
            If Not IsNothing(PG5ErrorsQueue) Then PG5ErrorsQueue.Enqueue(CStr(Now()) & " - " & sError)
        Catch ex As Exception
        End Try
    End Sub

End Class
