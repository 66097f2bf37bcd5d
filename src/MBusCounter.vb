''' <summary>
''' Builds a display and processing snapshot of one value (data record) from a received M-Bus
''' telegram by reading the current state of the mBusCTRL control. The constructor does all the
''' reading once, so it must run while the control still holds the telegram being described. Header
''' fields for the whole telegram, such as manufacturer and medium codes, raw bytes, generation,
''' transmission count, status, signature and record count, are filled only for the first value
''' (ValuNum = 1). Fields for each value are read from the control by ValuNum. After construction
''' only TeleMax, Comments, DeviceName, Name and Selection can change.
''' </summary>
Public Class MBusCounter
    ''' <summary>
    ''' ValuNum is the 1-based position of the value inside the telegram and is passed as the index
    ''' to every per-value control call. iSelection of 1 preselects the value, any other
    ''' non-negative number deselects it, and a negative number lets the heuristic below decide.
    ''' </summary>
    Public Sub New(ByVal DeviceIndex As Integer, ByVal DataInd As Integer, ByVal ValuNum As Integer, ByVal telNum As Integer, ByVal telMax As Integer, _
                                      ByVal sCommments As String, ByVal iSelection As Integer, ByVal mBusCTRL As MBUSRACX4CTRLLib.MBusRacX4)
        Dim iPos As Integer
        Dim iVal As Integer
        Try
            If (ValuNum = 1) Then
                ' For example, DeviceIndex 3 and DataInd 12 give "D3_12". Under string sort,
                ' "D10_1" comes before "D2_1".
                m_DataKey = "D" & CStr(DeviceIndex) & "_" & CStr(DataInd)

                m_ManuCode = mBusCTRL.APPManufacturerID
                m_MedCode = mBusCTRL.APPMedium
                m_Bytes = mBusCTRL.ML2Data
                m_Generation = mBusCTRL.APPGenerationNo
                m_TxCnt = mBusCTRL.APPTransmissionCount
                m_Status = mBusCTRL.APPTelegramStatus
                m_Signat = mBusCTRL.APPSignature
                m_NbVal = mBusCTRL.APPDataRecordNumber
                m_TeleNum = telNum
                m_TeleMax = telMax
                m_Comments = sCommments
                m_BytesSp = ""

                ' Splits the raw hex string into two-character byte pairs separated by single
                ' spaces, so "68AB0F" becomes "68 AB 0F". An odd-length string makes the last
                ' Substring throw, which ends in the Catch below.
                For iPos = 0 To m_Bytes.Length - 1 Step 2
                    If (iPos = 0) Then
                        m_BytesSp &= m_Bytes.Substring(iPos, 2)
                    Else
                        m_BytesSp &= " " & m_Bytes.Substring(iPos, 2)
                    End If
                Next
            Else
                ' For later values the telegram header fields keep their defaults: integers stay 0
                ' and byte strings are empty.
                m_DataKey = "D" & CStr(DeviceIndex) & "_" & CStr(DataInd)
                m_Bytes = ""
                m_BytesSp = ""
            End If

            m_DeviceIndex = DeviceIndex
            m_DataKey = DataKey
            ' Device identity is read for every value, so each record of a telegram repeats the
            ' same address, ID, manufacturer and medium.
            m_Address = mBusCTRL.APPAField
            m_ID = mBusCTRL.APPDeviceID
            m_Manuf = mBusCTRL.APPManufacturerIDAsc
            m_Medium = mBusCTRL.APPMediumAsc
            ' The ID is shown as unpadded hex, so 12345678 appears as "BC614E".
            m_Device = "Primary address: " & CStr(m_Address) & " / Secondary address: " & m_ID.ToString("X") & " / Manufacturer: " & m_Manuf & " / Medium: " & m_Medium
            m_ValNum = ValuNum
            ' telNum 2 and ValuNum 5 give the position text "2 - 5".
            m_Posi = CStr(telNum) & " - " & CStr(ValuNum)
            m_Unit = mBusCTRL.APPUnit(ValuNum)
            m_Tarif = mBusCTRL.APPTariffNo(ValuNum)
            m_Stor = mBusCTRL.APPStorageNo(ValuNum)

            m_FuncAsc = mBusCTRL.APPFunctionFieldAsc(ValuNum)
            m_FuncNum = mBusCTRL.APPFunctionField(ValuNum)
            ' Maps the numeric function field to a label. Any number outside 0 to 3 keeps its
            ' value in the text, such as "Undefined: 7".
            Select Case m_FuncNum
                Case 0
                    m_FuncTxt = "OK (0)"

                Case 1
                    m_FuncTxt = "Max (1)"

                Case 2
                    m_FuncTxt = "Min (2)"

                Case 3
                    m_FuncTxt = "Error (3)"

                Case Else
                    m_FuncTxt = "Undefined: " & CStr(m_FuncNum)
            End Select

            m_DIF = mBusCTRL.APPDataFieldAsc(ValuNum)
            m_VIF = mBusCTRL.APPVIBAsc(ValuNum)
            m_VIFHex = ""
            m_DataField = ""
            m_DataRecord = ""


            ' The record bytes are read back only when the control reports more than one data
            ' record. Otherwise DataRecord stays empty and DataField holds a placeholder message.
            If (mBusCTRL.APPDataRecordNumber > 1) Then
                m_DataRecord = mBusCTRL.APPDataRecord(ValuNum)

                ' Uses the same byte-pair spacing as the telegram bytes above, so "0C1378" becomes
                ' "0C 13 78".
                For iPos = 0 To m_DataRecord.Length - 1 Step 2
                    If (iPos = 0) Then
                        m_DataField &= m_DataRecord.Substring(iPos, 2)
                    Else
                        m_DataField &= " " & m_DataRecord.Substring(iPos, 2)
                    End If
                Next
            Else
                m_DataField = "Sorry, could not read bytes back..."
            End If

            ' A negative first VIB byte is the same end marker the loop below stops on. When no
            ' VIB byte is present, the value is taken as hex text; otherwise it is taken as
            ' decimal text.
            If (mBusCTRL.APPVIB(ValuNum, 1) < 0) Then
                m_Value = mBusCTRL.APPValueHex(ValuNum)
            Else
                m_Value = mBusCTRL.APPValueDec(ValuNum)
            End If

            m_VIFBase = 0
            m_VIFBits = 0
            m_VIFTable = 0

            ' Base, bits and table are read only when both the VIF description and the value text
            ' are non-empty; otherwise all three stay 0.
            If (m_VIF.Length <> 0) Then
                If ((m_Value.Length <> 0)) Then
                    m_VIFBase = mBusCTRL.APPVIBBase(ValuNum)
                    m_VIFBits = mBusCTRL.APPVIBBits(ValuNum)
                    m_VIFTable = mBusCTRL.APPVIBTable(ValuNum)
                End If
            End If

            ' Collects up to 11 VIB bytes and stops at the first negative one. Each byte is
            ' written as two-digit hex plus a space, so bytes 0x13 and 0xFD give "13 FD " with a
            ' trailing space, and an empty string results when the first byte is negative.
            For iPos = 1 To 11
                iVal = mBusCTRL.APPVIB(ValuNum, iPos)
                If (iVal < 0) Then Exit For
                m_VIFHex &= iVal.ToString("X2") & " "
            Next

            ' An explicit caller choice takes priority over the heuristic.
            If Not iSelection < 0 Then
                If (iSelection = 1) Then
                    m_Selection = True
                Else
                    m_Selection = False
                End If
            Else
                'mark those which are probably of interest
                If ((((m_Stor = 0) And (m_Tarif = 0) And (m_Unit = 0)) And (m_FuncNum = 0))) Then
                    m_Selection = True
                Else
                    m_Selection = False
                End If
            End If
            ' The user-defined names start empty and are filled in later through DeviceName and
            ' Name.
            m_Name = ""
            m_DevName = ""
        Catch e As Exception
            ' The message box informs the user, and the rethrow still hands the exception to the
            ' caller, so no partly built object is returned.
            MsgBox("Error : " & e.Message)
            Throw
        End Try
    End Sub

    'all the attributes we need to display or process

    'Data key: "D" [DeviceIndex] "_" [DataIndex], use string sort
    Private m_DataKey As String
    Private m_Device As String
    Private m_Address As Integer
    Private m_DeviceIndex As Integer
    Private m_ID As Integer                      'device ID (serial number)
    Private m_Manuf As String             'manufacturer ID as ASCII string
    Private m_ManuCode As Integer         ' ID as numrerical value
    Private m_Generation As Integer            'device generation
    Private m_Medium As String                'medium of the Slave Device;
    Private m_MedCode As Integer        ' numrerical value
    Private m_Status As Integer  'received status 
    Private m_Signat As Integer  'received signature (ACCESS or NO_ACCESS) (not exist in V4.1)
    ''' <summary>
    ''' Set only on the first value of a telegram; it stays 0 on the others.
    ''' </summary>
    Private m_NbVal As Integer  'defines the number of the value elements (only for compact view) 
    Private m_TeleNum As Integer 'holds teh current telegram number
    Private m_TeleMax As Integer ' holds the max telegram number
    Private m_TxCnt As Integer        'frame count, incremented by one with each telegram sent by the slave.
    Private m_ValNum As Integer ' value number, within telegram
    ''' <summary>
    ''' Telegram number and value number joined as "telNum - ValuNum".
    ''' </summary>
    Private m_Posi As String
    Private m_Unit As Integer
    Private m_Stor As Integer
    Private m_Tarif As Integer

    Private m_DIF As String      'description of Data Field
    Private m_DIFHex As String
    Private m_VIF As String          'description of Value Information Field (human readable)
    Private m_VIFHex As String      'value as HEX
    Private m_VIFBase As Integer    'exponent (base 10-Log) to calculate effectice value from numerical value
    Private m_VIFBits As Integer    'in case of bit mask (e.g. flow direction)
    Private m_VIFTable As Integer    '// Select table: 0= Primary table, 1= Manufacture dependend, 2= M-Bus User
    Private m_Value As String          'eg 10 liter

    Private m_FuncAsc As String             'e.g. "instantaneous value"
    Private m_FuncNum As Integer        'ID as numerical valus (0=OK, 1= max, 2 min, 3 error)
    Private m_FuncTxt As String             '// human readable OK, Max, Min, Error etc

    ''' <summary>
    ''' Space-separated form of m_DataRecord, or the placeholder text when the bytes could not be
    ''' read back.
    ''' </summary>
    Private m_DataField As String ' raw data
    Private m_Bytes As String
    ''' <summary>
    ''' Space-separated form of m_Bytes; empty for every value except the first.
    ''' </summary>
    Private m_BytesSp As String
    ''' <summary>
    ''' Raw hex of this single record, without spaces.
    ''' </summary>
    Private m_DataRecord As String


    'user defined 
    Private m_DevName As String
    Private m_Name As String

    Private m_Comments As String
    ''' <summary>
    ''' Starts from the constructor's iSelection rule and can later be changed through Selection.
    ''' </summary>
    Private m_Selection As Boolean
    Public ReadOnly Property Device() As String
        Get
            Return m_Device
        End Get
    End Property

    Public ReadOnly Property DeviceIndex() As Integer
        Get
            Return m_DeviceIndex
        End Get
    End Property
    Public ReadOnly Property DataKey() As String
        Get
            Return m_DataKey
        End Get
    End Property
    Public ReadOnly Property Address() As Integer
        Get
            Return m_Address
        End Get
    End Property
    ''' <summary>
    ''' Returns the Integer field widened to Long.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property Manuf() As String
        Get
            Return m_Manuf
        End Get
    End Property
    Public ReadOnly Property ManuCode() As Integer
        Get
            Return m_ManuCode
        End Get
    End Property
    ''' <summary>
    ''' Converts the stored generation number to text on every read.
    ''' </summary>
    Public ReadOnly Property Generation() As String
        Get
            Return CStr(m_Generation)
        End Get
    End Property
    Public ReadOnly Property Medium() As String
        Get
            Return m_Medium
        End Get
    End Property
    Public ReadOnly Property MedCode() As Integer
        Get
            Return m_MedCode
        End Get
    End Property
    Public ReadOnly Property Status() As Integer
        Get
            Return m_Status
        End Get
    End Property
    Public ReadOnly Property NbVal() As Integer
        Get
            Return m_NbVal
        End Get
    End Property
    Public ReadOnly Property Signature() As Integer
        Get
            Return m_Signat
        End Get
    End Property
    ''' <summary>
    ''' Writable, unlike TeleNum, so the maximum can be set after construction.
    ''' </summary>
    Public Property TeleMax() As Integer
        Get
            Return m_TeleMax
        End Get
        Set(ByVal Value As Integer)
            m_TeleMax = Value
        End Set
    End Property
    Public ReadOnly Property TeleNum() As Integer
        Get
            Return m_TeleNum
        End Get
    End Property
    Public ReadOnly Property TransmitCnt() As Integer
        Get
            Return m_TxCnt
        End Get
    End Property
    Public ReadOnly Property DataRecord() As String
        Get
            Return m_DataRecord
        End Get
    End Property
    Public ReadOnly Property Tarif() As Integer
        Get
            Return m_Tarif
        End Get
    End Property
    Public ReadOnly Property Unit() As Integer
        Get
            Return m_Unit
        End Get
    End Property
    Public ReadOnly Property Storage() As Integer
        Get
            Return m_Stor
        End Get
    End Property
    Public ReadOnly Property ValNum() As Integer
        Get
            Return m_ValNum
        End Get
    End Property
    Public ReadOnly Property Posi() As String
        Get
            Return m_Posi
        End Get
    End Property

    Public ReadOnly Property DIF() As String
        Get
            Return m_DIF
        End Get
    End Property
    Public ReadOnly Property DIFHex() As String
        Get
            Return m_DIFHex
        End Get
    End Property
    Public ReadOnly Property VIF() As String
        Get
            Return m_VIF
        End Get
    End Property
    Public ReadOnly Property VIFHex() As String
        Get
            Return m_VIFHex
        End Get
    End Property
    Public ReadOnly Property VIFBase() As Integer
        Get
            Return m_VIFBase
        End Get
    End Property
    Public ReadOnly Property VIFBits() As Integer
        Get
            Return m_VIFBits
        End Get
    End Property
    Public ReadOnly Property VIFTable() As Integer
        Get
            Return m_VIFTable
        End Get
    End Property
    Public ReadOnly Property Value() As String
        Get
            Return m_Value
        End Get
    End Property

    Public ReadOnly Property FunctNum() As Integer
        Get
            Return m_FuncNum
        End Get
    End Property
    Public ReadOnly Property FunctAsc() As String
        Get
            Return m_FuncAsc
        End Get
    End Property
    Public ReadOnly Property FunctTxt() As String
        Get
            Return m_FuncTxt
        End Get
    End Property
    ''' <summary>
    ''' Holds either spaced record bytes or the placeholder message, so check DataRecord for
    ''' emptiness to tell the two apart.
    ''' </summary>
    Public ReadOnly Property DataField() As String
        Get
            Return m_DataField
        End Get
    End Property
    Public ReadOnly Property Bytes() As String
        Get
            ' Filled only for the first value of a telegram.
            Return m_Bytes
        End Get
    End Property
    Public ReadOnly Property BytesSp() As String
        Get
            Return m_BytesSp
        End Get
    End Property
    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
        End Set
    End Property
    Public Property DeviceName() As String
        Get
            Return m_DevName
        End Get
        Set(ByVal value As String)
            m_DevName = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public Property Selection() As Boolean
        Get
            Return m_Selection
        End Get
        Set(ByVal value As Boolean)
            m_Selection = value
        End Set
    End Property
End Class
