' Stands in for MBUSRACX4CTRLLib.MBusRacX4, the ActiveX M-Bus master and telegram decoder that the
' scanner, MBusRecord and MBusCounter use (outside code that can't be had here), with only the members
' they call. It does the real work: EN 13757-2 frames on a System.IO.Ports.SerialPort (a request
' returns at once, a background thread sends it and waits for the answer, APPReceiveTest is 255 until
' then), the secondary search by wildcard Selects, and the EN 13757-3 variable data structure.
' Timeouts: answer = COMTimeout bit times + COMTimeoutOffset ms, between characters = COMTimeoutByte
' character times + COMDeadtime ms. Texts are English whatever the language.
Imports System.IO.Ports
Imports System.Threading
Imports System.Globalization

Namespace MBUSRACX4CTRLLib

    Public Class MBusRacX4

        ' Settings the callers set
        Public APPDebugFileName As String = ""
        Public LNGLanguage, OPTAutoREQUD1, OPTAutoREQUD2, OPTMessagesOn, OPTOnlyVIFUnitsWithoutMultiplier, OPTVIF7CInterpretation As Integer
        Public COMDatabits As Integer = 8, COMParity As Integer = 1, COMStopbits As Integer = 1, COMTimeoutParam As Integer
        Public COMTimeout As Integer = 330, COMTimeoutOffset As Integer = 50, COMTimeoutByte As Integer = 4, COMDeadtime As Integer = 11
        Public COMRetries As Integer = 1, COMRTSOption As Integer, COMDTROption As Integer, SCRSlaveSearchTimeoutRetries As Integer = 1

        ' Results: the last request and the header of the last long frame
        Public ReadOnly Property COMPort As Integer
        Public ReadOnly Property APPReceiveTest As Integer
        Public ReadOnly Property APPReceiveError As Integer
        Public ReadOnly Property ML1SendBufferStr As String = ""
        Public ReadOnly Property ML2Data As String = ""
        Public ReadOnly Property SCRStatus As Integer
        Public ReadOnly Property APPAField As Integer
        Public ReadOnly Property APPDeviceID As Integer
        Public ReadOnly Property APPDeviceIDDec As Integer
        Public ReadOnly Property APPManufacturerID As Integer
        Public ReadOnly Property APPManufacturerIDAsc As String = ""
        Public ReadOnly Property APPGenerationNo As Integer
        Public ReadOnly Property APPMedium As Integer
        Public ReadOnly Property APPMediumAsc As String = ""
        Public ReadOnly Property APPTransmissionCount As Integer
        Public ReadOnly Property APPTelegramStatus As Integer
        Public ReadOnly Property APPSignature As Integer
        Public ReadOnly Property APPDataRecordNumber As Integer

        Private Class Rec
            Public Raw, VibAsc, ValueDec, ValueHex As String
            Public Coding, Func, Storage, Tariff, SubUnit, Exp, Bits, Table, LVar As Integer
            Public Vib As New List(Of Integer)
            Public Data As Byte() = {}
        End Class

        Private mPort As SerialPort
        Private mBaud As Integer = 2400
        Private mComErr As Integer = 1          ' 1 never opened, 0 opened, else why the open failed
        Private mErr As Integer                 ' error bits of the answer being read
        Private ReadOnly mFcb As New Dictionary(Of Integer, Boolean)
        Private mRecs As New List(Of Rec)
        Private mSlaves As String = ""
        Private mBreak As Boolean
        Private mSearch As Thread

        Private Shared ReadOnly DataLen As Integer() = {0, 1, 2, 3, 4, 4, 6, 8, 0, 1, 2, 3, 4, 0, 6, 0}
        Private Shared ReadOnly Codings As String() = ("No data|8 bit integer|16 bit integer|24 bit integer|32 bit integer|32 bit real|48 bit integer|64 bit integer|" &
            "Selection for readout|2 digit BCD|4 digit BCD|6 digit BCD|8 digit BCD|Variable length|12 digit BCD|Manufacturer specific").Split("|"c)
        Private Shared ReadOnly Functions As String() = {"Instantaneous value", "Maximum value", "Minimum value", "Value during error state"}
        Private Shared ReadOnly Media As String() = ("Other|Oil|Electricity|Gas|Heat (outlet)|Steam|Warm water|Water|Heat cost allocator|Compressed air|" &
            "Cooling load meter (outlet)|Cooling load meter (inlet)|Heat (inlet)|Heat / cooling load meter|Bus / system component|Unknown medium|" &
            "Reserved|Reserved|Reserved|Reserved|Reserved|Hot water|Cold water|Dual register water|Pressure|A/D converter").Split("|"c)
        ' VIF tables: first code (hex), count, quantity, unit, exponent of the first code. Unit t: s/min/h/d,
        ' p: h/d/months/years, d: date, D: date and time, #: identifier digits.
        Private Shared ReadOnly Primary As String() = {"00,8,Energy,Wh,-3", "08,8,Energy,J,0", "10,8,Volume,m³,-6", "18,8,Mass,kg,-3",
            "20,4,On time,t,0", "24,4,Operating time,t,0", "28,8,Power,W,-3", "30,8,Power,J/h,0", "38,8,Volume flow,m³/h,-6",
            "40,8,Volume flow ext.,m³/min,-7", "48,8,Volume flow ext.,m³/s,-9", "50,8,Mass flow,kg/h,-3", "58,4,Flow temperature,°C,-3",
            "5C,4,Return temperature,°C,-3", "60,4,Temperature difference,K,-3", "64,4,External temperature,°C,-3", "68,4,Pressure,bar,-3",
            "6C,1,Date,d,0", "6D,1,Date and time,D,0", "6E,1,Units for H.C.A.,,0", "70,4,Averaging duration,t,0", "74,4,Actuality duration,t,0",
            "78,1,Fabrication number,#,0", "79,1,Enhanced identification,#,0", "7A,1,Bus address,,0", "7E,1,Any VIF,,0"}
        Private Shared ReadOnly ExtFD As String() = {"00,4,Credit,currency units,-3", "04,4,Debit,currency units,-3", "08,1,Access number,,0",
            "09,1,Medium,,0", "0A,1,Manufacturer,,0", "0B,1,Parameter set identification,#,0", "0C,1,Model / version,#,0",
            "0D,1,Hardware version,#,0", "0E,1,Firmware version,#,0", "0F,1,Software version,#,0", "10,1,Customer location,#,0",
            "11,1,Customer,#,0", "12,1,Access code user,#,0", "13,1,Access code operator,#,0", "14,1,Access code system operator,#,0",
            "15,1,Access code developer,#,0", "16,1,Password,#,0", "17,1,Error flags,,0", "18,1,Error mask,,0", "1A,1,Digital output,,0",
            "1B,1,Digital input,,0", "1C,1,Baud rate,Bd,0", "1D,1,Response delay time,bit times,0", "1E,1,Retry,,0",
            "20,1,First storage number for cyclic storage,,0", "21,1,Last storage number for cyclic storage,,0", "22,1,Size of storage block,,0",
            "24,4,Storage interval,t,0", "28,1,Storage interval,months,0", "29,1,Storage interval,years,0", "2C,4,Duration since last readout,t,0",
            "30,1,Start of tariff,D,0", "31,3,Duration of tariff,t,0", "34,4,Period of tariff,t,0", "38,1,Period of tariff,months,0",
            "39,1,Period of tariff,years,0", "3A,1,Dimensionless,,0", "40,16,Voltage,V,-9", "50,16,Current,A,-12", "60,1,Reset counter,,0",
            "61,1,Cumulation counter,,0", "62,1,Control signal,,0", "63,1,Day of week,,0", "64,1,Week number,,0", "65,1,Time point of day change,,0",
            "66,1,State of parameter activation,,0", "67,1,Special supplier information,,0", "68,4,Duration since last cumulation,p,0",
            "6C,4,Operating time battery,p,0", "70,1,Date and time of battery change,D,0"}
        Private Shared ReadOnly ExtFB As String() = {"00,2,Energy,MWh,-1", "08,2,Energy,GJ,-1", "10,2,Volume,m³,2", "18,2,Mass,t,2",
            "21,1,Volume,0.1 feet³,0", "22,1,Volume,0.1 US gallon,0", "23,1,Volume,US gallon,0", "24,1,Volume flow,0.001 US gallon/min,0",
            "25,1,Volume flow,US gallon/min,0", "26,1,Volume flow,US gallon/h,0", "28,2,Power,MW,-1", "30,2,Power,GJ/h,-1",
            "58,4,Flow temperature,°F,-3", "5C,4,Return temperature,°F,-3", "60,4,Temperature difference,°F,-3", "64,4,External temperature,°F,-3",
            "70,4,Cold / warm temperature limit,°F,-3", "74,4,Cold / warm temperature limit,°C,-3", "78,8,Cumulative count max power,W,-3"}
        ' Combinable VIFE 20 to 3C
        Private Shared ReadOnly Vifes As String() = ("per second|per minute|per hour|per day|per week|per month|per year|per revolution / measurement|" &
            "increment per input pulse on channel 0|increment per input pulse on channel 1|increment per output pulse on channel 0|" &
            "increment per output pulse on channel 1|per liter|per m³|per kg|per K|per kWh|per GJ|per kW|per K*l|per V|per A|multiplied by s|" &
            "multiplied by s/V|multiplied by s/A|start date/time of|uncorrected unit|accumulation only if positive|accumulation of abs value only if negative").Split("|"c)

#Region " Port "

        Public Sub APPInitCom(port As Integer, baud As Integer)
            APPCloseCom()
            _COMPort = port
            mBaud = baud
        End Sub

        ' Opens "COM<n>" (under Mono the path COM<n> in the working folder); APPIsComOpen tells the outcome.
        Public Sub COMOpen()
            If Array.IndexOf(New Integer() {300, 600, 1200, 2400, 4800, 9600, 19200, 38400}, mBaud) < 0 Then mComErr = 4 : Return
            If COMDatabits < 5 Or COMDatabits > 8 Then mComErr = 5 : Return
            If COMStopbits < 1 Or COMStopbits > 2 Then mComErr = 6 : Return
            If COMParity < 0 Or COMParity > 2 Then mComErr = 7 : Return
            If COMRTSOption < 0 Or COMRTSOption > 3 Then mComErr = 8 : Return
            If COMDTROption < 0 Or COMDTROption > 2 Then mComErr = 9 : Return
            COMClose()
            Try
                mPort = New SerialPort("COM" & COMPort, mBaud, If(COMParity = 1, Parity.Even, If(COMParity = 2, Parity.Odd, Parity.None)),
                                       COMDatabits, If(COMStopbits = 2, StopBits.Two, StopBits.One))
                If COMRTSOption = 2 Then mPort.Handshake = Handshake.RequestToSend Else mPort.RtsEnable = COMRTSOption <> 0
                mPort.DtrEnable = COMDTROption <> 0
                AddHandler mPort.ErrorReceived, Sub(s, e) mErr = mErr Or If(e.EventType = SerialError.RXParity, 2, If(e.EventType = SerialError.Frame, 128, 256))
                mPort.Open()
                mComErr = 0
            Catch ex As Exception
                mPort = Nothing
                mComErr = 2
            End Try
        End Sub

        Public Sub COMClose()
            Try
                If mPort IsNot Nothing Then mPort.Close()
            Catch ex As Exception
            End Try
            mPort = Nothing
        End Sub

        Public Sub APPCloseCom()
            SCRBreak()
            COMClose()
        End Sub

        Public ReadOnly Property COMIsOpen As Integer
            Get
                Return If(mPort IsNot Nothing AndAlso mPort.IsOpen, 1, 0)
            End Get
        End Property

        ' 0 when open, else the error code (1 when no open was tried since the last close)
        Public ReadOnly Property APPIsComOpen As Integer
            Get
                Return If(COMIsOpen <> 0, 0, If(mComErr = 0, 1, mComErr))
            End Get
        End Property

#End Region

#Region " Requests "

        Public Sub APPREQUD2(a As Integer)
            Request(ShortFrame(If(Fcb(a), &H7B, &H5B), a), a)
        End Sub

        Public Sub APPSNDNKE(a As Integer)
            mFcb(a) = True
            Request(ShortFrame(&H40, a), a)
        End Sub

        ' Mode 0, the plain Select (the only one the callers send); F digits are wildcards.
        Public Sub APPSelect(mode As Integer, id As String, man As String, ver As String, med As String)
            Request(SelectFrame(id, man, ver, med), &HFD)
        End Sub

        Public Sub ML2SendControlFrame(c As Integer, a As Integer, ci As Integer)
            Request(LongFrame(c, a, ci, New Byte() {}), a)
        End Sub

        Public Sub ML2SendLongFrame(c As Integer, a As Integer, ci As Integer, data As String)
            Request(LongFrame(c, a, ci, HexBytes(data)), a)
        End Sub

        ' Sends on a background thread; the broadcast address 255 gets no answer (result 0).
        ' OPTAutoREQUD2 = 1 repeats a REQ_UD2 while the answer's last record is 1F; the last answer stays.
        Private Sub Request(f As Byte(), a As Integer)
            _ML1SendBufferStr = Hx(f)
            _APPReceiveError = 0
            _APPReceiveTest = 255
            If COMIsOpen = 0 Then _APPReceiveError = 256 : _APPReceiveTest = 4 : Return
            Dim t As New Thread(Sub()
                                    Dim r As Integer = 4
                                    Try
                                        If a = 255 Then
                                            Send(f)
                                            r = 0
                                        Else
                                            r = Exchange(f, COMRetries)
                                            While r = 3 AndAlso OPTAutoREQUD2 = 1 AndAlso f(0) = &H10 AndAlso (f(1) And &HF) = &HB AndAlso mRecs.Count > 0 AndAlso mRecs(mRecs.Count - 1).Raw.StartsWith("1F")
                                                f = ShortFrame(If(Fcb(a), &H7B, &H5B), a)
                                                _ML1SendBufferStr = Hx(f)
                                                r = Exchange(f, COMRetries)
                                            End While
                                        End If
                                    Catch ex As Exception
                                        _APPReceiveError = _APPReceiveError Or 256
                                    End Try
                                    _APPReceiveTest = r
                                End Sub)
            t.IsBackground = True
            t.Start()
        End Sub

        Private Sub Send(f As Byte())
            mPort.DiscardInBuffer()
            mErr = 0
            mPort.Write(f, 0, f.Length)
            Log("TX", f)
        End Sub

        ' One request with up to tries attempts; returns the answer's frame type (1 to 3) or 4.
        Private Function Exchange(f As Byte(), tries As Integer) As Integer
            Dim r As Integer = 4
            For n As Integer = 1 To Math.Max(1, tries)
                Send(f)
                Dim rx As Byte() = ReadFrame()
                If rx.Length > 0 Then Log("RX", rx)
                r = Interpret(rx)
                If r < 4 Then
                    ' An answered frame with FCV set: the next one to that address flips FCB.
                    Dim c As Integer = If(f(0) = &H10, 1, 4)
                    If (f(c) And &H10) <> 0 Then mFcb(f(c + 1)) = (f(c) And &H20) = 0
                    Exit For
                End If
            Next
            Return r
        End Function

        ' Reads one frame: E5, 10 .. 16 (5 bytes) or 68 L L 68 .. 16 (L + 6 bytes). Bytes after it mean a collision.
        Private Function ReadFrame() As Byte()
            Dim b As New List(Of Byte), need As Integer = 1
            Try
                mPort.ReadTimeout = CInt(COMTimeout * 1000L \ mBaud) + COMTimeoutOffset
                Do While b.Count < need
                    b.Add(CByte(mPort.ReadByte()))
                    mPort.ReadTimeout = CInt(COMTimeoutByte * 11000L \ mBaud) + COMDeadtime
                    If b(0) = &H10 Then need = 5
                    If b(0) = &H68 Then need = If(b.Count > 1, b(1) + 6, 4)
                Loop
                mPort.ReadByte()
                mErr = mErr Or 64
            Catch ex As TimeoutException
                If b.Count < need Then mErr = mErr Or If(b.Count = 0, 1, 16)
            End Try
            Return b.ToArray()
        End Function

        Private Function Fcb(a As Integer) As Boolean
            If Not mFcb.ContainsKey(a) Then mFcb(a) = True
            Return mFcb(a)
        End Function

        Private Shared Function ShortFrame(c As Integer, a As Integer) As Byte()
            Return New Byte() {&H10, CByte(c), CByte(a), CByte((c + a) And 255), &H16}
        End Function

        Private Shared Function LongFrame(c As Integer, a As Integer, ci As Integer, data As Byte()) As Byte()
            Dim f(data.Length + 8) As Byte
            f(0) = &H68 : f(1) = CByte(data.Length + 3) : f(2) = f(1) : f(3) = &H68 : f(4) = CByte(c) : f(5) = CByte(a) : f(6) = CByte(ci)
            data.CopyTo(f, 7)
            f(f.Length - 2) = CByte(Sum(f, 4, f.Length - 2))
            f(f.Length - 1) = &H16
            Return f
        End Function

        ' 68 0B 0B 68 53 FD 52 ID(4) manufacturer(2) version medium cs 16, least significant byte first
        Private Shared Function SelectFrame(id As String, man As String, ver As String, med As String) As Byte()
            Dim d As Byte() = HexBytes(id & man & ver & med)
            Array.Reverse(d, 0, 4)
            Array.Reverse(d, 4, 2)
            Return LongFrame(&H53, &HFD, &H52, d)
        End Function

        Private Sub Log(dir As String, b As Byte())
            If String.IsNullOrEmpty(APPDebugFileName) Then Return
            Try
                IO.File.AppendAllText(APPDebugFileName, Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & dir & " " & Hx(b) & vbCrLf)
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region " Secondary search "

        Public Sub SCRSlaveSearchSecondary(start As Integer)
            SCRSlaveSearchSecondarySpecial(start, "FFFFFFFF", "FFFFFFFF", "FFFF", "FF", "FF")
        End Sub

        ' Searches the F digits of id (the first one from start), the other masks go into the Selects;
        ' fab: fabrication number the found devices must match (F = any digit).
        Public Sub SCRSlaveSearchSecondarySpecial(start As Integer, id As String, fab As String, man As String, ver As String, med As String)
            SCRBreak()
            mSlaves = ""
            mBreak = False
            _APPReceiveError = 0
            If COMIsOpen = 0 Then _APPReceiveError = 256 : Return
            _SCRStatus = 1
            mSearch = New Thread(Sub()
                                     Try
                                         If id.ToUpper().Contains("F") OrElse Selects(id, man, ver, med) Then Search(id.ToUpper().ToCharArray(), start, fab.ToUpper(), man, ver, med)
                                         _APPReceiveError = 0
                                     Catch ex As Exception
                                         _APPReceiveError = 256
                                     End Try
                                     _SCRStatus = 0
                                 End Sub)
            mSearch.IsBackground = True
            mSearch.Start()
        End Sub

        ' Narrows the first wildcard digit to 0..9 and goes deeper where a Select is answered (an E5 or
        ' a collision); a full ID is read with REQ_UD2 to FD and added to the list.
        Private Sub Search(id As Char(), first As Integer, fab As String, man As String, ver As String, med As String)
            Dim p As Integer = Array.IndexOf(id, "F"c)
            If p < 0 Then
                If Exchange(ShortFrame(If(Fcb(&HFD), &H7B, &H5B), &HFD), COMRetries) <> 3 Then Return
                Dim fno As String = ""
                For Each r In mRecs
                    If r.Vib.Count > 0 AndAlso r.Vib(0) = &H78 Then fno = Right(r.ValueDec.PadLeft(8), 8) : Exit For
                Next
                For i As Integer = 0 To 7
                    If fab(i) <> "F"c AndAlso fab(i) <> fno.PadLeft(8)(i) Then Return
                Next
                mSlaves &= APPAField.ToString("000") & APPDeviceID.ToString("X8") & APPManufacturerIDAsc.PadRight(3) & APPGenerationNo.ToString("000") &
                           APPMedium.ToString("00") & Space(24) & fno.PadLeft(8)
                Return
            End If
            For digit As Integer = first To 9
                If mBreak Then Exit For
                id(p) = Chr(48 + digit)
                If Selects(New String(id), man, ver, med) Then Search(id, 0, fab, man, ver, med)
            Next
            id(p) = "F"c
        End Sub

        Private Function Selects(id As String, man As String, ver As String, med As String) As Boolean
            Exchange(SelectFrame(id, man, ver, med), SCRSlaveSearchTimeoutRetries)
            Return (_APPReceiveError And 1) = 0
        End Function

        Public Sub SCRBreak()
            mBreak = True
            If mSearch IsNot Nothing Then mSearch.Join()
            mSearch = Nothing
        End Sub

        ' 51 characters a device: primary address (3), ID (8), manufacturer (3), version (3), medium (2,
        ' decimal), 24 unused, fabrication number (8).
        Public Function SCRRetrieveSlaveListDec() As String
            Return mSlaves
        End Function

        Public Function ML7ExtractMedium(language As Integer, code As Integer) As String
            Return If(code >= 0 AndAlso code < Media.Length, Media(code), "Reserved")
        End Function

#End Region

#Region " Telegram "

        Public Sub APPInterpretTelegramHex(hex As String)
            mErr = 0
            Try
                _APPReceiveTest = Interpret(HexBytes(If(hex, "")))
            Catch ex As Exception
                _ML2Data = hex
                _APPReceiveError = 128
                _APPReceiveTest = 4
            End Try
        End Sub

        ' Checks the link layer frame; returns 1 E5, 2 short frame, 3 long frame, 4 error (APPReceiveError).
        Private Function Interpret(b As Byte()) As Integer
            _ML2Data = Hx(b)
            Dim e As Integer = mErr, r As Integer = 0
            If b.Length = 0 Then
                e = e Or 1
            ElseIf b(0) = &HE5 Then
                r = 1
                If b.Length <> 1 Then e = e Or 16
            ElseIf b(0) = &H10 Then
                r = 2
                If b.Length <> 5 Then
                    e = e Or 16
                Else
                    If Sum(b, 1, 3) <> b(3) Then e = e Or 4
                    If b(4) <> &H16 Then e = e Or 32
                End If
            ElseIf b(0) = &H68 Then
                r = 3
                If b.Length < 9 OrElse b(1) <> b(2) OrElse b.Length <> b(1) + 6 Then
                    e = e Or 16
                ElseIf b(3) <> &H68 Then
                    e = e Or 8
                Else
                    If Sum(b, 4, b.Length - 2) <> b(b.Length - 2) Then e = e Or 4
                    If b(b.Length - 1) <> &H16 Then e = e Or 32
                End If
            Else
                e = e Or 8
            End If
            _APPReceiveError = e
            If e <> 0 Then Return 4
            If r = 3 Then Decode(b)
            Return r
        End Function

        ' Header (CI 72 long, 7A short, 78 none) and data records of a long frame
        Private Sub Decode(b As Byte())
            Dim recs As New List(Of Rec), last As Integer = b.Length - 2, p As Integer = 7, ci As Integer = b(6)
            _APPAField = b(5)
            _APPDeviceID = 0 : _APPDeviceIDDec = 0 : _APPManufacturerID = 0 : _APPManufacturerIDAsc = "" : _APPGenerationNo = 0
            _APPMedium = 0 : _APPMediumAsc = "" : _APPTransmissionCount = 0 : _APPTelegramStatus = 0 : _APPSignature = 0
            Try
                If ci = &H72 Then
                    _APPDeviceID = BitConverter.ToInt32(b, 7)
                    _APPDeviceIDDec = CInt(Val(APPDeviceID.ToString("X8")))
                    _APPManufacturerID = BitConverter.ToUInt16(b, 11)
                    _APPManufacturerIDAsc = Chr(((APPManufacturerID >> 10) And 31) + 64) & Chr(((APPManufacturerID >> 5) And 31) + 64) & Chr((APPManufacturerID And 31) + 64)
                    _APPGenerationNo = b(13)
                    _APPMedium = b(14)
                    _APPMediumAsc = ML7ExtractMedium(LNGLanguage, b(14))
                    p = 15
                End If
                If ci = &H72 Or ci = &H7A Then
                    _APPTransmissionCount = b(p)
                    _APPTelegramStatus = b(p + 1)
                    _APPSignature = BitConverter.ToUInt16(b, p + 2)
                    p += 4
                ElseIf ci <> &H78 Then
                    p = last
                End If
                Do While p < last
                    Dim r As New Rec, s As Integer = p, d As Integer = b(p)
                    p += 1
                    If d = &H2F Then Continue Do
                    r.Coding = d And &HF
                    If r.Coding = &HF Then
                        ' 0F/1F: manufacturer specific data up to the end (1F: more records follow)
                        r.ValueHex = Hx(b, p, last)
                        r.ValueDec = r.ValueHex
                        r.VibAsc = ""
                        p = last
                    Else
                        r.Func = (d >> 4) And 3
                        r.Storage = (d >> 6) And 1
                        Dim n As Integer = 0
                        Do While (d And &H80) <> 0
                            d = b(p) : p += 1
                            r.Storage = r.Storage Or ((d And &HF) << (1 + 4 * n))
                            r.Tariff = r.Tariff Or (((d >> 4) And 3) << (2 * n))
                            r.SubUnit = r.SubUnit Or (((d >> 6) And 1) << n)
                            n += 1
                        Loop
                        ' VIF 7C: plain text unit after the VIFEs, or right after the VIF with OPTVIF7CInterpretation
                        Dim text As String = Nothing
                        Do
                            d = b(p) : p += 1
                            r.Vib.Add(d)
                            If r.Vib.Count = 1 AndAlso (d And &H7F) = &H7C AndAlso OPTVIF7CInterpretation <> 0 Then text = PlainText(b, p)
                        Loop While (d And &H80) <> 0
                        If (r.Vib(0) And &H7F) = &H7C AndAlso text Is Nothing Then text = PlainText(b, p)
                        Dim len As Integer = DataLen(r.Coding)
                        If r.Coding = &HD Then
                            r.LVar = b(p) : p += 1
                            len = If(r.LVar < &HC0, r.LVar, If(r.LVar < &HE0, r.LVar And &HF, If(r.LVar < &HF0, r.LVar - &HE0,
                                  If(r.LVar < &HF5, 4 * (r.LVar - &HEC), If(r.LVar = &HF5, 48, If(r.LVar = &HF6, 64, 0))))))
                        End If
                        If p + len > last Then Exit Do
                        ReDim r.Data(len - 1)
                        Array.Copy(b, p, r.Data, 0, len)
                        p += len
                        Describe(r, text)
                    End If
                    r.Raw = Hx(b, s, p)
                    recs.Add(r)
                Loop
            Catch ex As Exception
                ' a record running past the end ends the list
            End Try
            mRecs = recs
            _APPDataRecordNumber = recs.Count
        End Sub

        Private Shared Function PlainText(b As Byte(), ByRef p As Integer) As String
            Dim s As String = StrReverse(Text.Encoding.ASCII.GetString(b, p + 1, b(p)))
            p += b(p) + 1
            Return s
        End Function

        ' Quantity, unit, exponent and table from the VIF/VIFEs; the value from the data field
        Private Sub Describe(r As Rec, plain As String)
            Dim v As Integer = r.Vib(0) And &H7F, k As Integer = 1, q As String = "Reserved", u As String = "", tab As String() = Primary
            If r.Vib(0) = &HFD Or r.Vib(0) = &HFB Then
                tab = If(r.Vib(0) = &HFD, ExtFD, ExtFB)
                v = r.Vib(1) And &H7F
                k = 2
            End If
            If k = 1 AndAlso v = &H7C Then
                r.Table = 2
                q = plain
            ElseIf k = 1 AndAlso v = &H7F Then
                r.Table = 1
                q = "Manufacturer specific"
                k = r.Vib.Count
            Else
                For Each t In tab
                    Dim f As String() = t.Split(","c), st As Integer = Convert.ToInt32(f(0), 16)
                    If v >= st AndAlso v < st + CInt(f(1)) Then
                        q = f(2) : u = f(3) : r.Bits = v - st
                        If u = "t" Then u = "s min h d".Split(" "c)(v And 3)
                        If u = "p" Then u = "h d months years".Split(" "c)(v And 3)
                        r.Exp = CInt(f(4)) + If(f(3) = "t" Or f(3) = "p", 0, r.Bits)
                        Exit For
                    End If
                Next
            End If
            For k = k To r.Vib.Count - 1
                Dim e As Integer = r.Vib(k) And &H7F
                Select Case e
                    Case &H0 To &H1F : q &= ", error code " & e
                    Case &H20 To &H3C : q &= ", " & Vifes(e - &H20)
                    Case &H40, &H48 : q &= If(e = &H40, ", lower", ", upper") & " limit value"
                    Case &H70 To &H77 : r.Exp += (e And 7) - 6
                    Case &H78 To &H7B : q &= ", additive correction constant"
                    Case &H7D : r.Exp += 3
                    Case &H7E : q &= ", future value"
                    Case &H7F : Exit For
                    Case Else : q &= ", VIFE " & e.ToString("X2")
                End Select
            Next
            Dim ut As String = If(u.Length = 1 AndAlso "dD#".Contains(u), "", u)
            If OPTOnlyVIFUnitsWithoutMultiplier = 0 AndAlso r.Exp <> 0 Then ut = "10^" & r.Exp & If(ut = "", "", " " & ut)
            r.VibAsc = q & If(ut = "", "", " [" & ut & "]")
            ' The value
            Dim x As String = "", a As Byte() = r.Data.Clone()
            Array.Reverse(a)
            r.ValueHex = Hx(a)
            Select Case r.Coding
                Case 1 To 4, 6, 7 : x = IntVal(r.Data)
                Case 5 : x = BitConverter.ToSingle(r.Data, 0).ToString(CultureInfo.InvariantCulture)
                Case 9 To 12, 14 : x = Bcd(r.ValueHex, u = "#")
                Case &HD
                    If r.LVar < &HC0 Then
                        x = StrReverse(Text.Encoding.ASCII.GetString(r.Data))
                    ElseIf r.LVar < &HE0 Then
                        x = If(r.LVar >= &HD0, "-", "") & Bcd(r.ValueHex, u = "#")
                    Else
                        x = If(r.Data.Length <= 8, IntVal(r.Data), r.ValueHex)
                    End If
            End Select
            Dim m As Decimal
            If u = "d" Or u = "D" Then
                x = DateText(r.Data)
            ElseIf OPTOnlyVIFUnitsWithoutMultiplier <> 0 AndAlso r.Exp <> 0 AndAlso Decimal.TryParse(x, NumberStyles.Float, CultureInfo.InvariantCulture, m) Then
                x = (m * CDec(10 ^ r.Exp)).ToString("G29", CultureInfo.InvariantCulture)
            End If
            r.ValueDec = x
        End Sub

        ' Signed integer, least significant byte first
        Private Shared Function IntVal(d As Byte()) As String
            Dim v As Long = 0
            For i As Integer = d.Length - 1 To 0 Step -1
                v = (v << 8) Or d(i)
            Next
            If d.Length < 8 AndAlso d.Length > 0 AndAlso (d(d.Length - 1) And &H80) <> 0 Then v -= 1L << (8 * d.Length)
            Return v.ToString()
        End Function

        ' BCD digits (most significant first); a leading F is a minus sign
        Private Shared Function Bcd(h As String, keepZeros As Boolean) As String
            Dim neg As Boolean = h.StartsWith("F")
            If neg Then h = h.Substring(1)
            If Not keepZeros Then h = h.TrimStart("0"c) : If h = "" Then h = "0"
            Return If(neg, "-", "") & h
        End Function

        ' Type G date (2 bytes), type F date and time (4 bytes), type I with seconds (6 bytes)
        Private Shared Function DateText(d As Byte()) As String
            If d.Length = 2 Then
                Dim y As Integer = ((d(1) >> 4) << 3) Or (d(0) >> 5)
                Return String.Format("{0:00}.{1:00}.{2:0000}", d(0) And 31, d(1) And 15, 1900 + y + If(y < 81, 100, 0))
            ElseIf d.Length = 4 Or d.Length = 6 Then
                Dim o As Integer = If(d.Length = 6, 1, 0), yr As Integer = ((d(o + 3) >> 4) << 3) Or (d(o + 2) >> 5)
                Return String.Format("{0:00}.{1:00}.{2:0000} {3:00}:{4:00}", d(o + 2) And 31, d(o + 3) And 15, 1900 + yr + If(yr < 81, 100, 0),
                                     d(o + 1) And 31, d(o) And 63) & If(o = 1, ":" & (d(0) And 63).ToString("00"), "")
            End If
            Return Hx(d)
        End Function

        ' The records 1 .. APPDataRecordNumber
        Private Function RecAt(i As Integer) As Rec
            Return mRecs(i - 1)
        End Function

        Public Function APPDataRecord(i As Integer) As String
            Return RecAt(i).Raw
        End Function

        Public Function APPDataFieldAsc(i As Integer) As String
            Return Codings(RecAt(i).Coding)
        End Function

        Public Function APPFunctionField(i As Integer) As Integer
            Return RecAt(i).Func
        End Function

        Public Function APPFunctionFieldAsc(i As Integer) As String
            Return Functions(RecAt(i).Func)
        End Function

        Public Function APPStorageNo(i As Integer) As Integer
            Return RecAt(i).Storage
        End Function

        Public Function APPTariffNo(i As Integer) As Integer
            Return RecAt(i).Tariff
        End Function

        Public Function APPUnit(i As Integer) As Integer
            Return RecAt(i).SubUnit
        End Function

        ' The j-th VIF/VIFE byte, -1 past the end
        Public Function APPVIB(i As Integer, j As Integer) As Integer
            Return If(j >= 1 AndAlso j <= RecAt(i).Vib.Count, RecAt(i).Vib(j - 1), -1)
        End Function

        Public Function APPVIBAsc(i As Integer) As String
            Return RecAt(i).VibAsc
        End Function

        ' The decimal exponent of the value
        Public Function APPVIBBase(i As Integer) As Integer
            Return RecAt(i).Exp
        End Function

        ' The range bits of the VIF (n in its code)
        Public Function APPVIBBits(i As Integer) As Integer
            Return RecAt(i).Bits
        End Function

        ' 0 primary table (with FD/FB), 1 manufacturer specific, 2 plain text
        Public Function APPVIBTable(i As Integer) As Integer
            Return RecAt(i).Table
        End Function

        Public Function APPValueDec(i As Integer) As String
            Return RecAt(i).ValueDec
        End Function

        Public Function APPValueHex(i As Integer) As String
            Return RecAt(i).ValueHex
        End Function

        Private Shared Function Sum(b As Byte(), s As Integer, e As Integer) As Integer
            Dim c As Integer = 0
            For i As Integer = s To e - 1 : c += b(i) : Next
            Return c And 255
        End Function

        Private Shared Function Hx(b As Byte(), Optional s As Integer = 0, Optional e As Integer = -1) As String
            Dim sb As New Text.StringBuilder
            For i As Integer = s To If(e < 0, b.Length, e) - 1 : sb.Append(b(i).ToString("X2")) : Next
            Return sb.ToString()
        End Function

        Private Shared Function HexBytes(h As String) As Byte()
            h = h.Replace(" ", "")
            Dim b(h.Length \ 2 - 1) As Byte
            If h.Length Mod 2 <> 0 Then Throw New FormatException("odd number of hex digits")
            For i As Integer = 0 To b.Length - 1 : b(i) = Convert.ToByte(h.Substring(2 * i, 2), 16) : Next
            Return b
        End Function

#End Region

    End Class

End Namespace
