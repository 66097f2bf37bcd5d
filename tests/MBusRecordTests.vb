''' <summary>
''' Checks M-Bus decoding in two steps. First the MBusRacX4 control interprets a hex telegram and
''' reports a receive-test code and a data-record count. Then each MBusRecord is built from that
''' control. One test compares the header fields and all six records with what the telegram holds.
''' The other spoils the checksum and compares the control's error codes.
''' </summary>
<TestFixture>
Public Class MBusRecordTests

    ' A heat meter at address 5, ID 12345678, manufacturer ABC, medium 04: energy 12345 (10^3 Wh),
    ' volume BCD 12345678 (10^-3 m³), maximum flow temperature 6543 (10^-2 °C), date 15.03.2024,
    ' storage-1 energy 10000, manufacturer data 1F 01 02 03 (more records follow).
    Private Const Telegram As String = "682D2D6808057278563412430401042A0000000406393000000C137856341212598F19026C0F334406102700001F0102031816"

    ' The read and import jobs: the control interprets the telegram, then one MBusRecord per data record.
    <Test>
    Public Sub TelegramDecodesIntoRecords()
        Dim ctrl As New MBUSRACX4CTRLLib.MBusRacX4
        ctrl.APPInterpretTelegramHex(Telegram)
        Assert.AreEqual(3, ctrl.APPReceiveTest)
        Assert.AreEqual(6, ctrl.APPDataRecordNumber)
        Dim recs As New List(Of MBusRecord)
        ' The loop is bounded by the control's count (6); record i gets i - 1 and i as its second
        ' and third arguments, so the first record gets 0 and 1.
        For i As Integer = 1 To ctrl.APPDataRecordNumber
            recs.Add(New MBusRecord(0, i - 1, i, 1, 1, "", -1, ctrl))
        Next
        Assert.AreEqual(5, recs(0).Address)
        Assert.AreEqual(&H12345678L, recs(0).ID)
        Assert.AreEqual("ABC", recs(0).Manuf)
        Assert.AreEqual("Heat (outlet)", recs(0).Medium)
        Assert.AreEqual(Telegram, recs(0).Bytes)
        Dim expected As String()() = {
            New String() {"12345", "Energy [10^3 Wh]", "0", "0", "True"},
            New String() {"12345678", "Volume [10^-3 m³]", "0", "0", "True"},
            New String() {"6543", "Flow temperature [10^-2 °C]", "0", "1", "False"},
            New String() {"15.03.2024", "Date", "0", "0", "True"},
            New String() {"10000", "Energy [10^3 Wh]", "1", "0", "False"},
            New String() {"010203", "", "0", "0", "True"}}
        For i As Integer = 0 To 5
            ' Value, VIF, Storage, FunctNum and Selection are compared as strings, so record 3
            ' must read "6543", storage "0", function "1", selection "False".
            Assert.AreEqual(expected(i), New String() {recs(i).Value, recs(i).VIF, CStr(recs(i).Storage), CStr(recs(i).FunctNum), CStr(recs(i).Selection)}, "record " & (i + 1))
        Next
        Assert.AreEqual("Max (1)", recs(2).FunctTxt)
        Assert.AreEqual("12 59 8F 19", recs(2).DataField)
        Assert.That(recs(5).DataRecord, Does.StartWith("1F"))
    End Sub

    <Test>
    Public Sub BadChecksumIsReported()
        Dim ctrl As New MBUSRACX4CTRLLib.MBusRacX4
        ' Replaces the last two bytes, checksum 18 and stop byte 16, with 19 16, so only the
        ' checksum is off, by one.
        ctrl.APPInterpretTelegramHex(Telegram.Substring(0, Telegram.Length - 4) & "1916")
        Assert.AreEqual(4, ctrl.APPReceiveTest)
        Assert.AreEqual(4, ctrl.APPReceiveError)
    End Sub

End Class
