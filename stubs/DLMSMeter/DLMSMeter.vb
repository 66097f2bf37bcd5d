' Stand-in for a DLMS (IEC 62056-21) meter on a serial line, so that NG-MScan 2's DLMS read can be
' run without one: DLMSMeter.exe <port> <data file> [address]
' <port> is the meter's end of a pseudo-terminal pair (e.g. the link COM2 of
' "socat pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=COM2"). The first line of the data file is
' the identification (e.g. "/ABC5Meter"), the other lines are the data lines (e.g.
' "1.8.0(001234.5*kWh)"). A request "/?!" or "/?<address>!" CR LF is answered with the
' identification CR LF, then the data block: STX, the data lines each ended by CR LF, "!" CR LF,
' ETX and the BCC (XOR of the characters after STX up to and including ETX). A request for another
' address gets no answer.
Imports System.IO
Imports System.Text

Module DLMSMeter

    Sub Main(ByVal args() As String)
        Dim lines() As String = File.ReadAllLines(args(1))
        Dim address As String = If(args.Length > 2, args(2), "")
        Dim request As New StringBuilder
        Using port As New FileStream(args(0), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            Console.WriteLine("Ready on " & args(0))
            Dim c As Integer = port.ReadByte()
            While c >= 0
                request.Append(Chr(c And &H7F))
                If c = 10 Then
                    Dim req As String = request.ToString.Trim
                    request.Clear()
                    If req = "/?!" OrElse req = "/?" & address & "!" Then
                        Dim block As String = ""
                        For i As Integer = 1 To lines.Length - 1
                            block &= lines(i) & vbCrLf
                        Next
                        block &= "!" & vbCrLf & Chr(3)
                        Dim bcc As Integer = 0
                        For Each ch As Char In block
                            bcc = bcc Xor AscW(ch)
                        Next
                        Dim answer() As Byte = Encoding.ASCII.GetBytes(lines(0) & vbCrLf & Chr(2) & block & Chr(bcc))
                        port.Write(answer, 0, answer.Length)
                        port.Flush()
                        Console.WriteLine("Answered " & req)
                    Else
                        Console.WriteLine("Not answered: " & req)
                    End If
                End If
                c = port.ReadByte()
            End While
        End Using
    End Sub

End Module
