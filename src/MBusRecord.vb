Option Strict On

''' <summary>
''' One record per value of a device telegram. Telegram-wide fields (manufacturer code, medium code,
''' raw bytes, status, counts, comments) are filled only for the first value; records for later
''' values keep defaults there and have empty byte strings.
''' </summary>
Public Class MBusRecord

    Private m_DataKey As String                 ' Instance KEY

    Private m_Device As String
    Private m_Address As Integer
    Private m_DeviceIndex As Integer
    Private m_ID As Integer
    Private m_Manuf As String
    Private m_ManuCode As Integer
    Private m_Generation As Integer
    Private m_Medium As String
    Private m_MedCode As Integer
    Private m_Status As Integer
    Private m_Signat As Integer         ' Device signature
    Private m_NbVal As Integer          ' Number of values
    Private m_TeleNum As Integer        ' Device telegramm number
    Private m_TeleMax As Integer        ' Device telegramm max
    Private m_TxCnt As Integer
    Private m_ValNum As Integer         ' Value record within the Data record (one device can have several values)

    Private m_Posi As String

    Private m_Unit As Integer
    Private m_Stor As Integer
    Private m_Tarif As Integer

    Private m_DIF As String
    Private m_DIFHex As String
    Private m_VIF As String
    Private m_VIFHex As String
    Private m_VIFBase As Integer        ' VIF base value (if set)
    Private m_VIFExt As Byte()        ' VIF Extension if present(byte array)
    Private m_VIFBits As Integer        ' VIF bit pattern (if VIF base is 'bit pattern')
    Private m_VIFTable As Integer       ' VIF table

    Private m_Value As String
    Private m_FuncAsc As String         ' Function field ASCII (Actual, Error...)
    Private m_FuncNum As Integer        ' Function field ID (as a number 0=Actual,1=Maximum,2 =Minimum, 3 = error...)
    Private m_FuncTxt As String         ' Functio field description

    Private m_DataField As String
    Private m_Bytes As String
    Private m_BytesSp As String
    Private m_DataRecord As String      ' Data record (one value record depending on count in the device telegramm)

    Private m_DevName As String         ' Device name (optional read from database)
    Private m_Name As String            ' Value Name (optional)

    Private m_Comments As String
    Private m_Selection As Boolean


    ''' <summary>
    ''' Initializes a new instance of the <see cref="MBusRecord"/> class.
    ''' </summary>
    ''' <param name="DeviceIndex">Index (counted from zero) of the device in the scan order unique Int ID key to the device list</param>
    ''' <param name="DataInd">Value ID (Index zero based within the device data) unique Int ID key to the device Value</param>
    ''' <param name="ValuNum">The value num (Value number, one based) to the device data.</param>
    ''' <param name="telNum">The tel num.</param>
    ''' <param name="telMax">The tel max.</param>
    ''' <param name="sCommments">The s commments.</param>
    ''' <param name="iSelection">The selection (1 = selected, 0 = not selected, negative = automatic).</param>
    ''' <param name="mBusCTRL">The m bus CTRL.</param>
    Public Sub New(DeviceIndex As Integer, DataInd As Integer, ValuNum As Integer, _
        telNum As Integer, telMax As Integer, sCommments As String, _
        iSelection As Integer, mBusCTRL As MBUSRACX4CTRLLib.MBusRacX4)
        Try

            Dim I As Integer
            Dim J As Integer
            Dim VIBInt As Integer
            Dim VibFieldLen As Integer
            Dim ext As Boolean

            If ValuNum = 1 Then  ' actual value
                ' Key format: DeviceIndex 2 with DataInd 5 gives "D2_5". The same format is used
                ' for every value number.
                m_DataKey = "D" & DeviceIndex & "_" & DataInd
                m_ManuCode = mBusCTRL.APPManufacturerID
                m_MedCode = mBusCTRL.APPMedium
                m_Bytes = mBusCTRL.ML2Data
                m_Generation = CInt(mBusCTRL.APPGenerationNo)
                m_TxCnt = mBusCTRL.APPTransmissionCount
                m_Status = mBusCTRL.APPTelegramStatus
                m_Signat = mBusCTRL.APPSignature
                m_NbVal = mBusCTRL.APPDataRecordNumber
                m_TeleNum = telNum
                m_TeleMax = telMax
                m_Comments = sCommments
                m_BytesSp = ""
                ' Expects an even number of hex characters. An odd count makes Substring throw,
                ' which ends the constructor in the catch below. Example: "0A1B2C" becomes "0A 1B
                ' 2C".
                For I = 0 To m_Bytes.Length - 1 Step 2
                    If I = 0 Then
                        m_BytesSp &= m_Bytes.Substring(I, 2)
                    Else
                        m_BytesSp &= " " & m_Bytes.Substring(I, 2)
                    End If
                Next I
            Else
                ' Raw bytes belong to the first value only, so other values get empty strings
                ' rather than Nothing.
                m_DataKey = "D" & DeviceIndex & "_" & DataInd
                m_Bytes = ""
                m_BytesSp = ""

            End If

            m_DeviceIndex = DeviceIndex
            m_DataKey = DataKey

            m_Address = mBusCTRL.APPAField
            m_ID = mBusCTRL.APPDeviceID
            m_Manuf = mBusCTRL.APPManufacturerIDAsc
            m_Medium = mBusCTRL.APPMediumAsc

            ' The secondary address is printed in hex without leading zeros. Example: 305419896
            ' prints as "12345678".
            m_Device = "Primary address: " & CStr(m_Address) & " / Secondary address: " & m_ID.ToString("X") &
                       " / Manufacturer: " & m_Manuf & " / Medium: " & m_Medium

            m_ValNum = ValuNum
            ' Position text is telegram number and value number. Example: telNum 3 and ValuNum 2
            ' give "3 - 2".
            m_Posi = CStr(telNum) & " - " & CStr(ValuNum)
            m_Unit = mBusCTRL.APPUnit(ValuNum)
            m_Tarif = mBusCTRL.APPTariffNo(ValuNum)
            m_Stor = mBusCTRL.APPStorageNo(ValuNum)

            m_FuncAsc = mBusCTRL.APPFunctionFieldAsc(ValuNum)
            m_FuncNum = mBusCTRL.APPFunctionField(ValuNum)
            ' Function codes outside 0 to 3 give "Undefined: " followed by the number.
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
                    m_FuncTxt = "Undefined: " & m_FuncNum
            End Select


            m_DIF = mBusCTRL.APPDataFieldAsc(ValuNum)
            m_VIF = mBusCTRL.APPVIBAsc(ValuNum)
            ' Starts empty so the VIB loop below can append to it.
            m_VIFHex = ""
            m_DataField = ""
            m_DataRecord = ""
            ' With only one data record the raw record is not read. m_DataRecord stays "" and
            ' DataField holds the message text instead of bytes.
            If mBusCTRL.APPDataRecordNumber > 1 Then
                m_DataRecord = mBusCTRL.APPDataRecord(ValuNum)
                ' Same pairing as BytesSp, and the same even-length requirement.
                For I = 0 To m_DataRecord.Length - 1 Step 2
                    If I = 0 Then
                        m_DataField &= m_DataRecord.Substring(I, 2)
                    Else
                        m_DataField &= " " & m_DataRecord.Substring(I, 2)
                    End If
                Next I
            Else
                m_DataField = "Sorry, could not read bytes back..."
            End If


            ' A negative first VIB byte means no VIB is present; the loop below uses the same
            ' rule. In that case the value is read in hex rather than decimal.
            If mBusCTRL.APPVIB(ValuNum, 1) < 0 Then
                m_Value = mBusCTRL.APPValueHex(ValuNum)
            Else
                m_Value = mBusCTRL.APPValueDec(ValuNum)
            End If

            ' Defaults used whenever the VIF or the value is empty.
            m_VIFBase = 0
            m_VIFBits = 0
            m_VIFTable = 0
            ' An empty array, not Nothing, so VIFExt and ReDim Preserve work when no extension
            ' byte is found.
            m_VIFExt = New Byte() {}
            ' Base, bits and table are read only when both the VIF text and the value are
            ' non-empty. Otherwise they stay 0.
            If m_VIF.Length <> 0 Then
                If m_Value.Length <> 0 Then
                    m_VIFBase = mBusCTRL.APPVIBBase(ValuNum)
                    m_VIFBits = mBusCTRL.APPVIBBits(ValuNum)
                    m_VIFTable = mBusCTRL.APPVIBTable(ValuNum)
                End If
            End If

            VibFieldLen = 1
            ext = False
            ' Walks at most 11 VIB bytes and stops at the first negative result, which marks the
            ' end of the field. The first byte is always added to VIFHex, and each byte adds a
            ' trailing space. The byte after any byte with bit 7 set goes into m_VIFExt. Example:
            ' bytes 93 1B give VIFHex "93 1B " and m_VIFExt {1B}.
            For J = 1 To 11
                VIBInt = mBusCTRL.APPVIB(ValuNum, J)
                If VIBInt < 0 Then Exit For

                m_VIFHex = m_VIFHex & VIBInt.ToString("X2") & " "
                If J = 1 Then
                    ' A first byte of FB, FD or FF makes the field two bytes long, so its own bit
                    ' 7 is not used as an extension flag. Example: FD 9B 05 gives m_VIFExt {05},
                    ' because the flag is taken from 9B.
                    If VIBInt = &HFB Or VIBInt = &HFD Or VIBInt = &HFF Then
                        VibFieldLen = 2
                    End If
                End If
                If ext Then
                    ' Grows the array by one. The old Length becomes the new upper bound, so the
                    ' byte lands in the new last slot.
                    ReDim Preserve m_VIFExt(m_VIFExt.Length)
                    m_VIFExt(m_VIFExt.Length - 1) = CByte(VIBInt)
                End If
                ' Sets the flag only after the byte is handled, so it decides whether the next
                ' byte is stored, not this one.
                If J >= VibFieldLen Then
                    ext = (VIBInt And &H80) <> 0
                End If

            Next J

            ' 1 selects the value. Any other value of zero or more, including 2, leaves it
            ' unselected. Only a negative value triggers the automatic rule.
            If iSelection >= 0 Then
                If iSelection = 1 Then
                    m_Selection = True
                Else
                    m_Selection = False
                End If
            Else
                ' Automatic selection keeps only the plain current value: storage, tariff, unit
                ' and function all 0.
                If m_Stor = 0 And m_Tarif = 0 And m_Unit = 0 And m_FuncNum = 0 Then
                    m_Selection = True
                Else
                    m_Selection = False
                End If
            End If


            ' Names start empty. They are set later through the DeviceName and Name properties.
            m_Name = ""
            m_DevName = ""
        Catch ex As Exception
            MsgBox("Error : " & ex.Message)
            Throw
        End Try
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Gets the Name of the device.
    ''' </summary>
    ''' <value>The device.</value>
    Public ReadOnly Property Device() As String
        Get
            Return m_Device
        End Get
    End Property

    ''' <summary>
    ''' Gets the device index within the row
    ''' </summary>
    ''' <value>The device index.</value>
    Public ReadOnly Property DeviceIndex() As Integer
        Get
            Return m_DeviceIndex
        End Get
    End Property

    ''' <summary>
    ''' Gets the data key as row coordinate.
    ''' </summary>
    ''' <value>The data key.</value>
    Public ReadOnly Property DataKey() As String
        Get
            Return m_DataKey
        End Get
    End Property

    ''' <summary>
    ''' Gets the primary Address of the device.
    ''' </summary>
    ''' <value>The address.</value>
    Public ReadOnly Property Address() As Integer
        Get
            Return m_Address
        End Get
    End Property

    ''' <summary>
    ''' Gets the secondary Address of the device.
    ''' </summary>
    ''' <value>The ID.</value>
    Public ReadOnly Property ID() As Long
        Get
            ' The stored value is Integer; its 32 bits are read unsigned, so an ID from 80000000 on
            ' is not widened to a negative Long.
            Return m_ID And &HFFFFFFFFL
        End Get
    End Property

    ''' <summary>
    ''' Gets the Name of the manufacturer.
    ''' </summary>
    ''' <value>The Manufacturer.</value>
    Public ReadOnly Property Manuf() As String
        Get
            Return m_Manuf
        End Get
    End Property

    ''' <summary>
    ''' Gets the Code of the manufacturer.
    ''' </summary>
    ''' <value>The Manufacturer code.</value>
    Public ReadOnly Property ManuCode() As Integer
        Get
            Return m_ManuCode
        End Get
    End Property

    ''' <summary>
    ''' Gets the generation number.
    ''' </summary>
    ''' <value>The generation number.</value>
    Public ReadOnly Property Generation() As String
        Get
            ' Converted to text on each read; the stored value stays Integer.
            Return CStr(m_Generation)
        End Get
    End Property

    ''' <summary>
    ''' Gets the medium.
    ''' </summary>
    ''' <value>The medium.</value>
    Public ReadOnly Property Medium() As String
        Get
            Return m_Medium
        End Get
    End Property

    ''' <summary>
    ''' Gets the medium code.
    ''' </summary>
    ''' <value>The medium code.</value>
    Public ReadOnly Property MedCode() As Integer
        Get
            Return m_MedCode
        End Get
    End Property

    ''' <summary>
    ''' Gets the status number.
    ''' </summary>
    ''' <value>The status number.</value>
    Public ReadOnly Property Status() As Integer
        Get
            Return m_Status
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of record.
    ''' </summary>
    ''' <value>The number of record.</value>
    Public ReadOnly Property NbVal() As Integer
        Get
            Return m_NbVal
        End Get
    End Property

    ''' <summary>
    ''' Gets the signature.
    ''' </summary>
    ''' <value>The signature.</value>
    Public ReadOnly Property Signature() As Integer
        Get
            Return m_Signat
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets telegramm max.
    ''' </summary>
    ''' <value>The telegramm max.</value>
    Public Property TeleMax() As Integer
        Get
            Return m_TeleMax
        End Get
        Set(value As Integer)
            ' Settable, so the telegram maximum can be changed after the record is built.
            m_TeleMax = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the telegramm number.
    ''' </summary>
    ''' <value>The telegramm number.</value>
    Public ReadOnly Property TeleNum() As Integer
        Get
            Return m_TeleNum
        End Get
    End Property

    ''' <summary>
    ''' Gets the telegramm transmission count.
    ''' </summary>
    ''' <value>The telegramm transmission count.</value>
    Public ReadOnly Property TransmitCnt() As Integer
        Get
            Return m_TxCnt
        End Get
    End Property

    ''' <summary>
    ''' Gets the data record.
    ''' </summary>
    ''' <value>The data record.</value>
    Public ReadOnly Property DataRecord() As String
        Get
            Return m_DataRecord
        End Get
    End Property

    ''' <summary>
    ''' Gets the tarif.
    ''' </summary>
    ''' <value>The tarif.</value>
    Public ReadOnly Property Tarif() As Integer
        Get
            Return m_Tarif
        End Get
    End Property

    ''' <summary>
    ''' Gets the unit.
    ''' </summary>
    ''' <value>The unit.</value>
    Public ReadOnly Property Unit() As Integer
        Get
            Return m_Unit
        End Get
    End Property

    ''' <summary>
    ''' Gets the storage.
    ''' </summary>
    ''' <value>The storage.</value>
    Public ReadOnly Property Storage() As Integer
        Get
            Return m_Stor
        End Get
    End Property

    ''' <summary>
    ''' Gets the value number.
    ''' </summary>
    ''' <value>The value number.</value>
    Public ReadOnly Property ValNum() As Integer
        Get
            Return m_ValNum
        End Get
    End Property

    ''' <summary>
    ''' Gets the position.
    ''' </summary>
    ''' <value>The position.</value>
    Public ReadOnly Property Posi() As String
        Get
            Return m_Posi
        End Get
    End Property

    ''' <summary>
    ''' Gets the data information field.
    ''' </summary>
    ''' <value>The data information field.</value>
    Public ReadOnly Property DIF() As String
        Get
            Return m_DIF
        End Get
    End Property

    ''' <summary>
    ''' Gets the data information field in hex.
    ''' </summary>
    ''' <value>The data information field in hex.</value>
    Public ReadOnly Property DIFHex() As String
        Get
            Return m_DIFHex
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field.
    ''' </summary>
    ''' <value>The value information field.</value>
    Public ReadOnly Property VIF() As String
        Get
            Return m_VIF
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field in hex.
    ''' </summary>
    ''' <value>The value information field in hex.</value>
    Public ReadOnly Property VIFHex() As String
        Get
            Return m_VIFHex
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field base.
    ''' </summary>
    ''' <value>The VIF base.</value>
    Public ReadOnly Property VIFBase() As Integer
        Get
            Return m_VIFBase
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field extension.
    ''' </summary>
    ''' <value>The VIF extension.</value>
    Public ReadOnly Property VIFExt() As String
        Get
            ' Hex bytes separated by single spaces with no trailing space. An empty array gives
            ' "". Example: {05, 1A} gives "05 1A".
            Dim L As String = ""
            For J As Integer = 0 To m_VIFExt.Length - 1
                L = L & m_VIFExt(J).ToString("X2") & " "
            Next J
            Return L.Trim()
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field bit pattern.
    ''' </summary>
    ''' <value>The VIF bit pattern.</value>
    Public ReadOnly Property VIFBits() As Integer
        Get
            Return m_VIFBits
        End Get
    End Property

    ''' <summary>
    ''' Gets the value information field table.
    ''' </summary>
    ''' <value>The VIF table.</value>
    Public ReadOnly Property VIFTable() As Integer
        Get
            Return m_VIFTable
        End Get
    End Property

    ''' <summary>
    ''' Gets the value in char.
    ''' </summary>
    ''' <value>The chars values.</value>
    Public ReadOnly Property Value() As String
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' Gets the function field in number.
    ''' </summary>
    ''' <value>The function field in number.</value>
    Public ReadOnly Property FunctNum() As Integer
        Get
            Return m_FuncNum
        End Get
    End Property

    ''' <summary>
    ''' Gets the function field in ASCII.
    ''' </summary>
    ''' <value>The function field in ASCII.</value>
    Public ReadOnly Property FunctAsc() As String
        Get
            Return m_FuncAsc
        End Get
    End Property

    ''' <summary>
    ''' Gets the function field in clear text.
    ''' </summary>
    ''' <value>The function field in clear text.</value>
    Public ReadOnly Property FunctTxt() As String
        Get
            Return m_FuncTxt
        End Get
    End Property


    ''' <summary>
    ''' Gets the data field.
    ''' </summary>
    ''' <value>The data field.</value>
    Public ReadOnly Property DataField() As String
        Get
            Return m_DataField
        End Get
    End Property

    ''' <summary>
    ''' Gets the m bus Bytes.
    ''' </summary>
    ''' <value>The Bytes.</value>
    Public ReadOnly Property Bytes() As String
        Get
            Return m_Bytes
        End Get
    End Property

    ''' <summary>
    ''' Gets the m bus Bytes separated.
    ''' </summary>
    ''' <value>The Bytes separated.</value>
    Public ReadOnly Property BytesSp() As String
        Get
            Return m_BytesSp
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the comment.
    ''' </summary>
    ''' <value>The comment.</value>
    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(value As String)
            m_Comments = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the device.
    ''' </summary>
    ''' <value>The name of the device.</value>
    Public Property DeviceName() As String
        Get
            Return m_DevName
        End Get
        Set(value As String)
            m_DevName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name.
    ''' </summary>
    ''' <value>The name.</value>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selection.
    ''' </summary>
    ''' <value>The selection.</value>
    Public Property Selection() As Boolean
        Get
            Return m_Selection
        End Get
        Set(value As Boolean)
            m_Selection = value
        End Set
    End Property

#End Region

End Class
