Imports System.IO
Imports System.Threading
Imports System.Text
Imports VIBlend.WinForms.DataGridView
Imports VIBlend.Utilities
Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form



    Private Sub refreshDataGrid()
        Try
            Dim iColWidths() As Integer

            'Store the value grid columns width
            If vdgvTelegrams.ColumnsHierarchy.Items.Count <> 0 Then
                ReDim iColWidths(vdgvTelegrams.ColumnsHierarchy.Items.Count - 1)
                For i As Integer = 0 To vdgvTelegrams.ColumnsHierarchy.Items.Count - 1
                    iColWidths(i) = vdgvTelegrams.ColumnsHierarchy.Items(i).Width
                Next
            Else
                ReDim iColWidths(11)
                iColWidths(0) = 15
                iColWidths(1) = 100
                iColWidths(2) = 40
                iColWidths(3) = 60
                iColWidths(4) = 40
                iColWidths(5) = 40
                iColWidths(6) = 60
                iColWidths(7) = 60
                iColWidths(8) = 60
                iColWidths(9) = 280
                iColWidths(10) = 140
                iColWidths(11) = 220
                firstRead = True
            End If


            If IsNothing(vdgvTelegrams.DataSource) Then vdgvTelegrams.DataSource = Records
            vdgvTelegrams.DataBind()


            vdgvTelegrams.ColumnsHierarchy.Fixed = True                                                                                  ' Sets all column width to that of the header

            ' Restore the column widths
            For i = 0 To vdgvTelegrams.ColumnsHierarchy.Items.Count - 1
                vdgvTelegrams.ColumnsHierarchy.Items(i).Width = iColWidths(i)
            Next


            vdgvTelegrams.RowsHierarchy.ExpandAllItems()
            If firstRead Then resizeValGridColumns()

            If vdgvTelegrams.ColumnsHierarchy.Items.Count <> 0 Then
                vdgvTelegrams.ColumnsHierarchy.Items(2).Hidden = True
                Dim txtb As TextBoxEditor = New TextBoxEditor
                txtb.ActivationFlags = CType(2, EditorActivationFlags)
                vdgvTelegrams.ColumnsHierarchy.Items(11).CellsEditor = txtb
            End If

            Dim theme As GridTheme = GridTheme.GetDefaultTheme(CType(4, VIBLEND_THEME))
            Dim errorStyle As GridCellStyle = theme.GridCellStyle
            errorStyle.FillStyle = New FillStyleSolid(Color.Tomato)

            Dim theme1 As GridTheme = GridTheme.GetDefaultTheme(CType(4, VIBLEND_THEME))
            Dim tooBigStyle As GridCellStyle = theme1.GridCellStyle
            tooBigStyle.FillStyle = New FillStyleSolid(Color.Aqua)

            For Each item1 As HierarchyItem In vdgvTelegrams.RowsHierarchy.Items
                For Each item As HierarchyItem In item1.Items

                    Select Case item.Cells(7).Value
                        Case "OK (0)"

                        Case "Max (1)"
                            item.CellsStyle = tooBigStyle

                        Case "Min (2)"
                            item.CellsStyle = tooBigStyle

                        Case "Error (3)"
                            item.CellsStyle = errorStyle

                        Case Else
                    End Select
                Next
            Next

            vdgvTelegrams.Refresh()

        Catch ex As Exception
            tssScannerStatus.Text = "RefreshDataGrid Error : " & ex.Message
        End Try

    End Sub


    Private Sub resizeValGridColumns()
        Try
            firstRead = False
        Catch ex As Exception
            tssScannerStatus.Text = "ResizeValGridColumns Error : " & ex.Message
        End Try
    End Sub


    Private Function getErrorText(ByVal ErrorCode As Integer) As String

        Try
            Dim sErrText As String
            sErrText = ""
            If ErrorCode > 0 Then
                If (ErrorCode And 1) Then sErrText = sErrText & "Timeout "
                If (ErrorCode And 2) Then sErrText = sErrText & "Wrong Parity "
                If (ErrorCode And 4) Then sErrText = sErrText & "Wrong Checksum "
                If (ErrorCode And 8) Then sErrText = sErrText & "Wrong Starts Character "
                If (ErrorCode And 16) Then sErrText = sErrText & "Wrong Length "
                If (ErrorCode And 32) Then sErrText = sErrText & "Wrong Stop Character "
                If (ErrorCode And 64) Then sErrText = sErrText & "Collision "
                If (ErrorCode And 128) Then sErrText = sErrText & "Frame Error "
                If (ErrorCode And 256) Then sErrText = sErrText & "Other UART Error "
            End If

            Return sErrText
        Catch ex As Exception
            Return "!!!"
        End Try

    End Function

    Private Sub setErrorLabel(ByVal MBusAdd As Integer, ByVal ErrorCode As Integer, ByRef sErrText As String)

        Try
            If ErrorCode = 0 Then
                sErrText = ""
            Else
                sErrText = "M-Bus " & MBusAdd & " Error : "

                If (ErrorCode And 1) Then sErrText = sErrText & "Timeout "
                If (ErrorCode And 2) Then sErrText = sErrText & "Wrong Parity "
                If (ErrorCode And 4) Then sErrText = sErrText & "Wrong Checksum "
                If (ErrorCode And 8) Then sErrText = sErrText & "Wrong Start Character "
                If (ErrorCode And 16) Then sErrText = sErrText & "Wrong Length "
                If (ErrorCode And 32) Then sErrText = sErrText & "Wrong Stop Character "
                If (ErrorCode And 64) Then sErrText = sErrText & "Collision "
                If (ErrorCode And 128) Then sErrText = sErrText & "Frame Error "
                If (ErrorCode And 256) Then sErrText = sErrText & "Other UART Error "

            End If

        Catch ex As Exception

        End Try

    End Sub


    Private Sub getCOMErrorText(ByVal ErrorCode As Integer, ByRef sErrText As String)

        Try

            If ErrorCode = 0 Then
                sErrText = ""
            Else
                sErrText = "Could not open COM port : "
                Select Case ErrorCode

                    Case 1 : sErrText = sErrText & "Never tried to open a COM port"
                    Case 2 : sErrText = sErrText & "Open failed (COM port not installed or in use by another application)"
                    Case 3 : sErrText = sErrText & "No DCB available (Windows failure)"
                    Case 4 : sErrText = sErrText & "Invalid Baudrate"
                    Case 5 : sErrText = sErrText & "Invalid Databits"
                    Case 6 : sErrText = sErrText & "Invalid Stobbits"
                    Case 7 : sErrText = sErrText & "Invalid Parity Option"
                    Case 8 : sErrText = sErrText & "Invalid RTS Option"
                    Case 9 : sErrText = sErrText & "Invalid DTR Option"
                    Case 10 : sErrText = sErrText & "General UART Error"

                End Select
            End If

        Catch ex As Exception

        End Try

    End Sub


    Private Function countSelectedDevices() As Integer
        Try
            Dim isChecked As Boolean
            Dim deviceCount As Integer = 0

            deviceCount = 0
            For Each row In dgwDevices.Rows
                isChecked = Convert.ToBoolean(row.cells(0).value)
                If isChecked Then
                    deviceCount = deviceCount + 1
                End If
            Next

            If deviceCount = 0 Then
                rbtAddrScanList.Enabled = False
                rbtAddrRange.Checked = True
                nudReadStart.Enabled = True
                nudReadEnd.Enabled = True
            Else
                rbtAddrScanList.Enabled = True
                rbtAddrScanList.Checked = True
                nudReadStart.Enabled = True
                nudReadEnd.Enabled = True
            End If

            Return deviceCount
        Catch ex As Exception

            Return 0
        End Try
    End Function


    Private Sub dgwDevices_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgwDevices.SelectionChanged
        If resetGRid Then Exit Sub

        If dgwDevices.SelectedRows.Count = 0 OrElse dgwDevices.SelectedRows(0).Index < 0 Then
            Exit Sub
        End If
        nudReadStart.Value = Convert.ToInt32(dgwDevices.SelectedRows(0).Cells(1).Value)
        txbSndPriAdd.Text = Convert.ToInt32(dgwDevices.SelectedRows(0).Cells(1).Value)

    End Sub

    Private Sub tsmScanMenuSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmScanMenuSave.Click
        If SaveDataFile(Scanner.File) Then
            tssScannerStatus.Text = "Scanner file saved"
        Else
            tssScannerStatus.Text = "Failed to save Scanner file !"
        End If
    End Sub

    Private Sub ScanMenuSaveToFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmScanMenuSaveAs.Click

        Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog

        SaveFileDialog1.Title = "Save M-Bus Belrarex File As"
        SaveFileDialog1.InitialDirectory = SaveDir
        SaveFileDialog1.FileName = "New Scan"
        SaveFileDialog1.ValidateNames = True
        SaveFileDialog1.DefaultExt = DataFileExt
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.Filter = "NG-MScan Data File (*." & DataFileExt & ") |*." & DataFileExt & ""
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.CheckFileExists = False

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            If SaveDataFile(SaveFileDialog1.FileName) Then
                Scanner.File = SaveFileDialog1.FileName
                'update tab afterfile save
                If Scanner.WinType = WindowType.Scanner Then
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Scanner file: " & Path.GetFileName(Scanner.File)
                Else
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Viewer File : " & Path.GetFileName(Scanner.File)
                End If

                tssScannerStatus.Text = "Scanner file saved"
            End If
        End If

        If Scanner.File.Length <> 0 Then tsmScanMenuSave.Enabled = True

    End Sub

    Private Sub setTelegramMax(ByVal cntAdd As Integer, ByVal telMax As Integer)
        Try
            For Each rec As MBusRecord In Records
                If rec.Address = cntAdd Then
                    rec.TeleMax = telMax
                End If

            Next
        Catch ex As Exception

        End Try
    End Sub

    Function SaveScannerFile(ByRef PromtForFileName As Boolean) As Boolean
        Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
        Try
            Dim sNewFile As String = ""
            If Scanner.File.Length = 0 Or PromtForFileName Then
                SaveFileDialog1.Title = "Save NG-MScan2 File As..."
                SaveFileDialog1.InitialDirectory = SaveDir
                SaveFileDialog1.FileName = "New Scan"
                SaveFileDialog1.ValidateNames = True
                SaveFileDialog1.DefaultExt = DataFileExt
                SaveFileDialog1.AddExtension = True
                SaveFileDialog1.Filter = "NG-MScan2 data file (*." & DataFileExt & ") |*." & DataFileExt & ""
                SaveFileDialog1.FilterIndex = 1
                SaveFileDialog1.CheckFileExists = False
                If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    sNewFile = SaveFileDialog1.FileName
                Else
                    Return False
                End If
            Else
                sNewFile = Scanner.File
            End If

            If SaveDataFile(sNewFile) Then
                Scanner.File = sNewFile
                'update tab afterfile save
                If Scanner.WinType = WindowType.Scanner Then
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Scanner file: " & Path.GetFileName(Scanner.File)
                Else
                    AppMain.tbcMain.TabPages(AppMain.tbcMain.SelectedIndex).Text = "M-Bus Viewer File : " & Path.GetFileName(Scanner.File)
                End If

                tssScannerStatus.Text = "Scanner file saved"
                Return True
            End If
            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SaveScannerFile error: " & ex.Message, "")
            Return False
        End Try

    End Function


    Private Function SaveDataFile(ByVal sFileName As String) As Boolean
        Dim sPrevUsers As String = GetPrevPG5Users(sFileName, 5)
        Dim Writer As StreamWriter = Nothing
        Dim nbTel As Integer
        Try
            Writer = New StreamWriter(sFileName, False, System.Text.Encoding.Default)
            ' Save the current views order
            getViews()
            SaveDir = Path.GetDirectoryName(sFileName)

            Writer.WriteLine(";;**********************************************************************")
            Writer.WriteLine(";;* NG-MSCan2 data file                                                *")
            Writer.WriteLine(";;**********************************************************************")
            Writer.WriteLine(";;Do not edit this file manually !")
            Writer.WriteLine("")
            Writer.WriteLine("[Application]")
            Writer.WriteLine("Name=" & Application.ProductName)
            Writer.WriteLine("Version=" & String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build))
            Writer.WriteLine("FileVersion=008")
            Writer.WriteLine("FileType=Scanner/Viewer")
            Writer.WriteLine("TimeStamp=" & Format(Now, "dd.MM.yyyy HH:mm:ss"))
            Writer.WriteLine("PG5User=" & sPrevUsers & PG5User)
            Writer.WriteLine("PG5Version=" & sPG5Version)
            Writer.WriteLine("")
            Writer.WriteLine("[Settings]")
            Writer.WriteLine("Views=" & Scanner.Views)
            Writer.WriteLine("COM=" & Scanner.Port.COM)
            Writer.WriteLine("Baudrate=" & Scanner.Port.Baudrate)
            Writer.WriteLine("Timeout=" & Scanner.Port.Timeout)
            Writer.WriteLine("SND_NKE=" & Scanner.SNDNKE)
            Writer.WriteLine("TelInterval=" & Scanner.TelInterval)
            Writer.WriteLine("GetAll=" & Scanner.GetAll)
            Writer.WriteLine("ShowAll=" & Scanner.ShowAll)
            Writer.WriteLine("ScanAdd=" & Scanner.ScanAdd)
            Writer.WriteLine("ReadAdd=" & Scanner.ReadAdd)
            Writer.WriteLine("ConnectionType=" & Scanner.ConnectionType)
            Writer.WriteLine("OptVIFC7Interpretation=" & Scanner.OPTVIFC7Interpretation)
            Writer.WriteLine("")
            If Gateway.Enabled Then
                Writer.WriteLine("[Gateway]")
                Dim channels As String = ""
                If Gateway.channels IsNot Nothing Then
                    For Each channel As MBus_Channel In Gateway.channels
                        channels &= "," & channel.Number
                    Next
                    Writer.WriteLine("Channels=" & channels)
                Else
                    Writer.WriteLine("Channels= [no available channels found]")
                End If

                Writer.WriteLine("ChannelNum=" & Gateway.Channel.Number)
                Writer.WriteLine("PG5=" & Scanner.PG5.Vers)
                Writer.WriteLine("ChannelType=" & Gateway.ChannelType)
                Writer.WriteLine("BufferVers=" & Gateway.BufferVers)
                Writer.WriteLine("DriverVers=" & Gateway.DriverVers)
                Writer.WriteLine("Baudrate=" & Gateway.Baudrate)
                Writer.WriteLine("Firmware=" & Gateway.Firmware)
                Writer.WriteLine("Hardware=" & Gateway.Hardware)
                Writer.WriteLine("KeepAlive=" & Scanner.PG5.KeepAlive)
                Writer.WriteLine("Timeout=" & Scanner.PG5.Timeout)
                Writer.WriteLine("Repetition=" & Scanner.PG5.Repetition)
                Writer.WriteLine("")
            End If

            Writer.WriteLine("[Devices]")
            Writer.WriteLine("List=" & dgwDevices.Rows.Count.ToString)


            Dim Line As String
            Dim deviceCount As Integer = 0
            Dim item As String
            For Each row In dgwDevices.Rows
                deviceCount = deviceCount + 1
                item = Convert.ToInt32(row.cells(0).value) & "," &
                    row.cells(1).value.ToString & "," &
                     row.cells(2).value.ToString & "," &
                     row.cells(3).value.ToString & "," &
                     row.cells(4).value.ToString & "," &
                     row.cells(5).value.ToString
                Line = "List" & "_" & deviceCount & "=" & item
                Writer.WriteLine(Line)
            Next

            Writer.WriteLine("Scan=0")
            Writer.WriteLine("")


            nbTel = WriteRecords(Writer, Records)


            ' lets point to our ini file
            AppMain.WriteLastOpenFile(sFileName, Scanner.WinType)

            Return True

        Catch ex As Exception
            Return False
        Finally
            If Writer IsNot Nothing Then Writer.Close()
            WriteIniFile(sFileName, "Devices", "Scan", nbTel)
        End Try

    End Function

    ''' <summary>
    ''' Writes the telegrams and values of a data file, a section per meter and per telegram; returns
    ''' the number of meters.
    ''' </summary>
    Friend Shared Function WriteRecords(ByVal Writer As StreamWriter, ByVal Records As Collection) As Integer
        Dim val As Integer
        Dim nbTel As Integer = 0

        For Each rec As MBusRecord In Records
            If rec.Bytes.Length <> 0 Then
                If rec.TeleNum = 1 Then
                    nbTel = nbTel + 1
                    Writer.WriteLine("[Scan_" & nbTel & "]")
                    Writer.WriteLine("Address=" & rec.Address)
                    Writer.WriteLine("ID=" & rec.ID.ToString("X"))
                    Writer.WriteLine("ManufacturerHex=" & rec.ManuCode.ToString("X4") & "h")
                    Writer.WriteLine("ManufacturerAsc=" & rec.Manuf)
                    Writer.WriteLine("MediumHex=" & rec.MedCode.ToString("X2") & "h")
                    Writer.WriteLine("MediumAsc=" & rec.Medium)
                    Writer.WriteLine("Status=" & rec.Status)
                    Writer.WriteLine("Generation=" & rec.Generation)
                    Writer.WriteLine("Signature=" & rec.Signature)
                    Writer.WriteLine("Transmission=" & rec.TransmitCnt)
                    Writer.WriteLine("Telegrams=" & rec.TeleMax)
                    Writer.WriteLine("Name=" & rec.DeviceName)
                    'Compoctd comments on one line only !
                    Writer.WriteLine("Comments=" & rec.Comments.Replace(Environment.NewLine, "~"))
                    Writer.WriteLine("")
                End If

                Writer.WriteLine("[Scan_" & nbTel & "Tel_" & rec.TeleNum & "]")
                Writer.WriteLine("Bytes=" & rec.BytesSp)
                Writer.WriteLine("Values=" & rec.NbVal)
                Writer.WriteLine("")

                val = 1
            Else
                val = val + 1
            End If

            Writer.WriteLine("V" & val & "_DataHex=" & rec.DataField)
            Writer.WriteLine("V" & val & "_VIFHex=" & rec.VIFHex)
            Writer.WriteLine("V" & val & "_DIFAsc=" & rec.DIF)
            Writer.WriteLine("V" & val & "_VIFAsc=" & rec.VIF)
            Writer.WriteLine("V" & val & "_Tariff=" & rec.Tarif)
            Writer.WriteLine("V" & val & "_Unit=" & rec.Unit)
            Writer.WriteLine("V" & val & "_Storage=" & rec.Storage)
            Writer.WriteLine("V" & val & "_Function=" & rec.FunctNum)
            Writer.WriteLine("V" & val & "_FunctionAsc=" & rec.FunctAsc)
            Writer.WriteLine("V" & val & "_VIFBase=" & rec.VIFBase.ToString("X2") & "h")
            Writer.WriteLine("V" & val & "_VIFBits=" & rec.VIFBits)
            Writer.WriteLine("V" & val & "_VIFTable=" & rec.VIFTable.ToString("X2") & "h")
            Writer.WriteLine("V" & val & "_Value=" & rec.Value)

            If rec.Selection Then
                Writer.WriteLine("V" & val & "_Selection=1")
            Else
                Writer.WriteLine("V" & val & "_Selection=0")
            End If

            Writer.WriteLine("V" & val & "_Name=" & rec.Name)
            Writer.WriteLine("")

        Next
        Return nbTel
    End Function

End Class
