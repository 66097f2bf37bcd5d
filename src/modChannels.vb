' Builds the gateway channel list from the symbol file _System.sy5, which sits in the same folder
' as the settings file. Each matching symbol line becomes an MBus_Channel with a number and a data
' block address, added to a newly created Gateway.channels. A failure puts a message into
' PCD.ErrMsg and returns False. Channels added before the failure stay in the collection.
Imports System.IO
Imports System.Text

Module modChannels

    Friend Function getChannelsSymbol() As Boolean
        Try
            'Get MBUS channels from .sy5 file
            Gateway.channels = New Collection

            Dim sy5file As String = Path.GetDirectoryName(SettingsFile)
            sy5file = Path.Combine(sy5file, "_System.sy5")

            If File.Exists(sy5file) Then
                Using FReader As StreamReader = New StreamReader(sy5file, Encoding.Default)

                Dim LineText As String
                Dim LineDataArray() As String
                Dim chnumber As String
                Dim channel As MBus_Channel
                ' Peek returns -1 at the end of the file, which ends the loop.
                While FReader.Peek > 0
                    LineText = FReader.ReadLine()
                    ' A line is used only if its symbol begins with s.mbus.chan, it has at least
                    ' four space-separated fields, and the symbol ends with .gatewaydb. The fourth
                    ' field becomes DBAddress.
                    If LineText.StartsWith("s.mbus.chan") Then
                        LineDataArray = LineText.Split(" ")
                        If LineDataArray.Length >= 4 Then
                            If LineDataArray(0).EndsWith(".gatewaydb") Then
                                channel = New MBus_Channel
                                ' Takes the text between the 11-character prefix s.mbus.chan and
                                ' the last dot, so s.mbus.chan5.gatewaydb gives 5. The numbers 0,
                                ' 1001 and 1002 all become channel 0.
                                chnumber = LineDataArray(0).Substring(11, LineDataArray(0).LastIndexOf(".") - 11)
                                If IsNumeric(chnumber) Then
                                    Select Case CInt(chnumber)
                                        Case 0, 1001, 1002
                                            channel.Number = 0
                                        Case Else
                                            channel.Number = chnumber
                                    End Select

                                Else
                                    ' A non-numeric part is read again starting two characters
                                    ' further on and offset by 2000. For example,
                                    ' s.mbus.chanXY3.gatewaydb gives 2003, which MBus_Channel.Name
                                    ' shows as IP Channel 3.
                                    chnumber = LineDataArray(0).Substring(13, LineDataArray(0).LastIndexOf(".") - 13)
                                    If IsNumeric(chnumber) Then
                                        channel.Number = CDbl(chnumber) + 2000
                                    Else
                                        PCD.ErrMsg = "Invalid Channel symbol num (" & chnumber & ")  in the current PG5 project ! The used channel type is probably not implemented in NG-MScan2."
                                        Return False
                                    End If
                                End If
                                channel.DBAddress = LineDataArray(3)
                                ' Keyed by the whole symbol, so a repeated symbol throws and the
                                ' whole load fails.
                                Gateway.channels.Add(channel, LineDataArray(0), Nothing)
                            End If
                        End If
                    End If
                End While

                End Using
            Else
                PCD.ErrMsg = "Invalid _System.sy5 file : " & sy5file
                Return False
            End If
            Return True
        Catch ex As Exception
            PCD.ErrMsg = "Get symbol Error : " & ex.Message
            Return False
        End Try
    End Function

End Module
