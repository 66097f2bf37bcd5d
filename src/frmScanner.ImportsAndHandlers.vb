' Imports meter counters and their telegrams from exported INI files into the shared Records
' collection, and handles the scanner form's menus, grids and option buttons. importsFromFile
' first fills the shared ImpCounters dictionary and passes Records to a new frmImports. It then
' runs the telegrams of each device flagged in column 0 through mBusCTRL, adding one MBusRecord
' per data record and advancing the shared devInd counter before the grid is refreshed. The grid
' handlers map a selected hierarchy row back to a record in the 1-based Records collection. The
' DLMS helpers build or rebuild the serial channel when port settings change, and its receive
' event is passed to the UI thread before addTelegram runs.
Imports System.Drawing.Printing
Imports System.Threading
Imports VIBlend.WinForms.DataGridView
Imports System.IO
Imports System.Runtime.InteropServices


Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

#Region "Local Declarations"

    '------------------------------------------------------------------------------------------
    '   Message type enumeration
    '------------------------------------------------------------------------------------------
    Private Enum MessageType
        ''' <summary>
        ''' Values travel as the Type argument of addTelegram, both directly and through the
        ''' delegate below when a DLMS receive event arrives off the UI thread.
        ''' </summary>
        Empty = 0
        [Error] = 1
        Incoming = 2
        Outgoing = 3
        DLMS_Incoming = 4
        DLMS_Outgoing = 5
    End Enum

    ''' <summary>
    ''' Its signature must match addTelegram exactly, because DLMSChannel_Receive hands it to
    ''' Control.Invoke with a three-element argument array in this order.
    ''' </summary>
    Private Delegate Sub addTelegramDelegate(ByVal sTimestamp As Date, ByVal Type As MessageType, ByVal sDelMsg As String)

    '   Frame Type classification of selected M-Bus telegrams
    Friend Enum FrameTypes
        ''' <summary>
        ''' Of these values, this file tests only Long: importsFromFile keeps data records only from
        ''' telegrams that mBusCTRL classifies as Long frames.
        ''' </summary>
        Unknown
        NKE
        Ctrl
        [Long]
        REQ_UD2
        [Select]
    End Enum
    '------------------------------------------------------------------------------------------

#End Region

#Region "Form Import Event Functions"

    ''' <summary>
    ''' Reads an INI export whose Application/Name value selects one of two layouts, and builds one
    ''' eight-slot string array per device: flag, address, ID, manufacturer, generation, medium,
    ''' telegram count, comments. It returns True only after records were added and the grid
    ''' refreshed. Every error is caught, shown in a message box and returned as False.
    ''' </summary>
    Private Function importsFromFile(ByVal sImportsFile As String) As Boolean

        Dim parsed_value_set(7) As String
        Dim IsNGMacrosCounter As Boolean
        Dim sIniValue As String = Nothing
        Dim str_parsed(1) As String
        Dim nbTelegrams As Integer
        Dim valueCount As Integer
        Dim i, j, k As Integer

        ' The function stays False unless a later Return overrides it, so the Exit Function on an
        ' empty dictionary reports failure.
        importsFromFile = False

        Try
            '   Clear the receiption array
            ImpCounters = New Dictionary(Of Integer, String())

            '   Load standard information
            sIniValue = ReadIniFile(sImportsFile, "Application", "Name", "")
            If sIniValue.Contains("NG-MScan 2") Then   '   Load the exported counters of NG-MScan Application
                '-------------------------------------------------------------------------------------------------------------------
                '   Load the NG-MScan counters
                '-------------------------------------------------------------------------------------------------------------------
                k = Val(ReadIniFile(sImportsFile, "Devices", "Scan", ""))
                For i = 1 To k
                    ' A fresh array each pass is required: the dictionary stores a reference, so
                    ' reusing one array would make every key show the last device's values.
                    parsed_value_set = {"True", "", "", "", "", "", "", ""}
                    parsed_value_set(0) = "True"
                    parsed_value_set(1) = ReadIniFile(sImportsFile, "Scan_" & i, "Address", "")
                    parsed_value_set(2) = ReadIniFile(sImportsFile, "Scan_" & i, "ID", "")
                    sIniValue = ReadIniFile(sImportsFile, "Scan_" & i, "ManufacturerAsc", "")
                    If sIniValue.Contains("->") Then
                        ' Splitting on ">" keeps the text after the arrow, so a value such as "xx
                        ' -> Name" stores "Name" once trimmed.
                        str_parsed = sIniValue.Split(">")
                        parsed_value_set(3) = str_parsed(1).Trim
                    Else
                        parsed_value_set(3) = sIniValue
                    End If
                    parsed_value_set(4) = ReadIniFile(sImportsFile, "Scan_" & i, "Generation", "")
                    sIniValue = ReadIniFile(sImportsFile, "Scan_" & i, "MediumAsc", "")
                    If sIniValue.Contains("->") Then
                        str_parsed = sIniValue.Split(">")
                        parsed_value_set(5) = str_parsed(1).Trim
                    Else
                        parsed_value_set(5) = sIniValue
                    End If
                    ' Val turns the telegram count into a number; an empty value gives "0", so
                    ' that device later adds no records.
                    parsed_value_set(6) = Val(ReadIniFile(sImportsFile, "Scan_" & i, "Telegrams", ""))
                    parsed_value_set(7) = ReadIniFile(sImportsFile, "Scan_" & i, "Comments", "")
                    ImpCounters.Add(i, parsed_value_set)
                Next i
            ElseIf sIniValue.Contains("M-Bus Scanner") Then   '   Load the exported M-Bus Scanner
                '-------------------------------------------------------------------------------------------------------------------
                '   Load the M-Bus Scanner counters
                '-------------------------------------------------------------------------------------------------------------------
                IsNGMacrosCounter = True
                ' In this single-device layout the Devices/Scan count is read but not used, and
                ' exactly one dictionary entry is built.
                k = Val(ReadIniFile(sImportsFile, "Devices", "Scan", ""))
                parsed_value_set(0) = "True"
                parsed_value_set(1) = Val(ReadIniFile(sImportsFile, "Counter", "Address", ""))
                sIniValue = ReadIniFile(sImportsFile, "DataHeader", "Identification", "")
                ' The identification is stored as hex text and converted to its decimal value, so
                ' "12345678" is kept as "305419896". Text that is not valid hex throws and ends
                ' the import through the Catch.
                parsed_value_set(2) = Convert.ToInt32(sIniValue, 16)
                parsed_value_set(3) = ReadIniFile(sImportsFile, "DataHeader", "ManufacturerASC", "")
                parsed_value_set(4) = ReadIniFile(sImportsFile, "DataHeader", "Version", "")
                parsed_value_set(5) = ReadIniFile(sImportsFile, "DataHeader", "MediumASC", "")
                parsed_value_set(6) = ReadIniFile(sImportsFile, "Counter", "Telegram", "")
                parsed_value_set(7) = ReadIniFile(sImportsFile, "Counter", "Comments", "")
                ' The single device is stored under key 1, the first row of frmImports.
                ImpCounters.Add(1, parsed_value_set)
            Else    '   Bad Imports/Exports file
                Beep()
                ' An empty name means the key was missing, so the message calls the file invalid
                ' instead of naming an unknown application.
                If sIniValue.Length <> 0 Then
                    MsgBox("Import From File Error !" & vbNewLine & vbNewLine & "Unknown Application Name : " & sIniValue, MsgBoxStyle.Critical)
                Else
                    MsgBox("Import From File Error !" & vbNewLine & vbNewLine & "Invalid File", MsgBoxStyle.Critical)
                End If
                Return False
            End If
            If ImpCounters.Count = 0 Then Exit Function

            If Not IsNothing(importsCounters) Then importsCounters = Nothing
            importsCounters = New frmImports(Records)
            ' The count is checked again after this call. If the dictionary is empty at that
            ' point, the user is told there is nothing to import and False is returned.
            importsCounters.ImportsCountersFromFile()
            If ImpCounters.Count = 0 Then
                MsgBox("No counter to import !", MsgBoxStyle.Exclamation, "Import from NG-MSCan file")
                Return False
            Else
                For Each EntryImp As KeyValuePair(Of Integer, String()) In ImpCounters
                    ' The "True" text in slot 0 is converted implicitly to Boolean, so only
                    ' entries flagged as selected are loaded.
                    If EntryImp.Value(0) Then
                        ' The telegram count string becomes an Integer here. valueCount restarts
                        ' at 0 for each device and numbers its values across all of that device's
                        ' telegrams.
                        nbTelegrams = EntryImp.Value(6)
                        valueCount = 0
                        For i = 1 To nbTelegrams
                            If IsNGMacrosCounter Then
                                ' The single-device layout keeps telegrams in sections Telegram1,
                                ' Telegram2 and so on.
                                sIniValue = ReadIniFile(sImportsFile, "Telegram" & i, "Bytes", "")
                            Else
                                ' The multi-device layout joins key and index with no separator,
                                ' for example device 2, telegram 3 reads "Scan_2Tel_3". The spaces
                                ' between hex bytes are then removed before interpretation.
                                sIniValue = ReadIniFile(sImportsFile, "Scan_" & EntryImp.Key & "Tel_" & i, "Bytes", "")
                                sIniValue = sIniValue.Replace(" ", "")
                            End If

                            ' Interpreting the telegram loads mBusCTRL's state, which the
                            ' following checks and the MBusRecord constructor read, so this call
                            ' must come first.
                            mBusCTRL.APPInterpretTelegramHex(sIniValue)
                            If mBusCTRL.APPReceiveTest = FrameTypes.Long Then
                                For j = 1 To mBusCTRL.APPDataRecordNumber
                                    ' Stored comments use "~" in place of line breaks, which are
                                    ' restored here. Each record gets its device index, running
                                    ' value number, record number, telegram number and telegram
                                    ' count.
                                    Rec = New MBusRecord(devInd, valueCount, j, i, nbTelegrams, EntryImp.Value(7).Replace("~", Environment.NewLine), -1, mBusCTRL)
                                    Records.Add(Rec, Rec.DataKey)
                                    valueCount += 1
                                Next j
                                ' devInd advances once per Long telegram, not once per device, and
                                ' persists across imports until the clear button resets it.
                                devInd += 1
                            End If
                        Next i
                        ' Uses the A field left by the last interpreted telegram, so it reflects
                        ' the device's final telegram.
                        setTelegramMax(mBusCTRL.APPAField, nbTelegrams)
                    End If
                Next
                refreshDataGrid()
                Return True
            End If

        Catch ex As Exception
            MsgBox("importsFromFile Telegram Error : " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Sub ToCSVFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToCSVFileToolStripMenuItem.Click
        Dim ofDialog As New SaveFileDialog

        Try
            Dim sfName As String = ""

            With ofDialog
                .Title = "Export M-Bus data to file..."
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
                .FileName = "M-Bus_Data"
                .ValidateNames = True
                .DefaultExt = "csv"
                .AddExtension = True
                .Filter = "CSV files (*.csv) |*.csv"
                ' The filter index is 1-based, selecting the only entry in the Filter string.
                .FilterIndex = 1    '   searches for *.csv files inside the lpstrFilter list
                .CheckFileExists = False
            End With

            If ofDialog.ShowDialog() = DialogResult.OK Then
                sfName = ofDialog.FileName
            Else
                ' A cancelled dialog leaves the Try with nothing exported and no status change.
                Exit Try
            End If

            ' The status text changes only when ExportToCSV reports success; otherwise the label
            ' is left unchanged.
            If ExportToCSV(sfName) Then tssScannerStatus.Text = "Data exported to csv file"

        Catch ex As Exception
            MessageBox.Show("Failed to export data to CSV file: " & vbCrLf & ex.Message, DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            newLogEvent(LogTypes.EROR, "ToCSVFileToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Form Control Handlers"

    Private Sub btnClearDevValues_Click(sender As Object, e As EventArgs) Handles btnClearDevValues.Click

        ' Resetting devInd makes the next import number its telegrams from 0 again in the emptied
        ' collection.
        devInd = 0
        Records.Clear()
        vdgvTelegrams.Refresh()
        refreshDataGrid()

        gpbDeviceComments.Text = "Counter Name / Comment"
        txbDeviceComments.Text = ""
        txbDeviceName.Text = ""

    End Sub

    Private Sub cmsShowGridDetails_Click(sender As Object, e As EventArgs) Handles cmsShowGridDetails.Click
        Dim sDeviceDetails As String
        Dim fDevDetails As frmShowValueDetails
        Dim iSelItem As Integer
        Dim selRec As MBusRecord = Nothing

        Try
            ' Only the first selected row is used when several are selected.
            If vdgvTelegrams.RowsHierarchy.SelectedItems.Count > 0 Then
                iSelItem = vdgvTelegrams.RowsHierarchy.SelectedItems(0).BoundFieldIndex
                ' A negative bound index marks a device header row with no record of its own, so
                ' the record is found through the address in its caption.
                If iSelItem < 0 Then

                    Dim sSrc As String = vdgvTelegrams.RowsHierarchy.SelectedItems(0).Caption.ToString
                    Dim sToken As String = "Primary address:"
                    Dim index As Integer = sSrc.IndexOf(sToken)
                    If index >= 0 Then
                        ' Takes the text from the token's length up to the first "/", so a caption
                        ' "Primary address: 5 / ..." yields " 5 ", which Val turns into 5.
                        Dim sPAdd As String = sSrc.Substring(sToken.Length, sSrc.IndexOf("/") - sToken.Length)
                        Dim iPAdd As Integer = Val(sPAdd)
                        '   Locate the device in the Records collection
                        For Each Dev As MBusRecord In Records
                            If Dev.Address = iPAdd Then
                                selRec = Dev
                                Exit For
                            End If
                        Next
                    End If
                    ' Reached when the caption has no address token or no record has that address.
                    If IsNothing(selRec) Then
                        MessageBox.Show("The requested information was not found, please report to Belrarex support.", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Try
                    End If

                Else
                    ' Grid bound indexes start at 0 while Records is indexed from 1, so bound row
                    ' 0 maps to Records(1).
                    selRec = Records(iSelItem + 1)
                End If

                fDevDetails = New frmShowValueDetails
                If iSelItem < 0 Then
                    fDevDetails.Text = "Device details: Address " & selRec.Address & " (" & selRec.Manuf & ")"
                    fDevDetails.lblDetails.Text = "Device details of M-Bus address: " & selRec.Address & ", ID: " & selRec.ID.ToString("X") & " (" & selRec.Manuf & ")"
                    sDeviceDetails = "Address= " & selRec.Address & vbNewLine
                    sDeviceDetails &= "ID=" & selRec.ID.ToString("X") & vbNewLine
                    ' Fixed-width hex formats pad the manufacturer code to four digits and the
                    ' medium to two, for example medium 7 shows as "07h".
                    sDeviceDetails &= "ManufacturerHex=" & selRec.ManuCode.ToString("X4") & "h" & vbNewLine
                    sDeviceDetails &= "Manufacturer=" & selRec.Manuf & vbNewLine
                    sDeviceDetails &= "MediumHex=" & selRec.MedCode.ToString("X2") & "h" & vbNewLine
                    sDeviceDetails &= "MediumAsc=" & selRec.Medium & vbNewLine
                    sDeviceDetails &= "Generation=" & selRec.Generation & vbNewLine
                    sDeviceDetails &= "Status=" & selRec.Status.ToString("X2") & "h" & vbNewLine
                    sDeviceDetails &= "Signature=" & selRec.Signature.ToString("X4") & "h" & vbNewLine
                    sDeviceDetails &= vbNewLine
                    sDeviceDetails &= "Transmission=" & selRec.TransmitCnt & vbNewLine
                    sDeviceDetails &= "Telegrams=" & selRec.TeleMax & vbNewLine
                    sDeviceDetails &= "Values=" & selRec.NbVal & vbNewLine
                    sDeviceDetails &= "Selection=" & selRec.Selection
                Else
                    ' Value rows show the decoding details of a single data record instead of the
                    ' device header.
                    fDevDetails.Text = "Value details for value " & selRec.Posi & " (" & selRec.Manuf & ")"
                    fDevDetails.lblDetails.Text = "Value details for value: " & selRec.Posi & " from ID " & selRec.ID.ToString("X") & " (" & selRec.Manuf & ")"
                    sDeviceDetails = "DataHex= " & selRec.DataField & vbNewLine
                    sDeviceDetails &= "VIFHex= " & selRec.VIFHex & vbNewLine
                    sDeviceDetails &= "DIFAsc= " & selRec.DIF & vbNewLine
                    sDeviceDetails &= "VIFAsc= " & selRec.VIF & vbNewLine
                    sDeviceDetails &= "Tariff= " & selRec.Tarif & vbNewLine
                    sDeviceDetails &= "Unit= " & selRec.Unit & vbNewLine
                    sDeviceDetails &= "Storage= " & selRec.Storage & vbNewLine
                    sDeviceDetails &= "Function= " & selRec.FunctNum & vbNewLine
                    sDeviceDetails &= "FunctionAsc= " & selRec.FunctAsc & vbNewLine
                    sDeviceDetails &= "VIFBase= " & selRec.VIFBase.ToString("X2") & "h" & vbNewLine
                    sDeviceDetails &= "VIFBits= " & selRec.VIFBits & vbNewLine
                    sDeviceDetails &= "VIFTable= " & selRec.VIFTable.ToString("X2") & "h" & vbNewLine
                    sDeviceDetails &= "Value= " & selRec.Value & vbNewLine
                    sDeviceDetails &= "Selection=" & selRec.Selection
                End If

                fDevDetails.txbValueDetails.Text = sDeviceDetails
                fDevDetails.txbValueDetails.Focus()
                ' Puts the caret at the end of the text with nothing selected, so the focused box
                ' does not open fully highlighted.
                fDevDetails.txbValueDetails.Select(fDevDetails.txbValueDetails.Text.Length, 0)
                ' Show, not ShowDialog, so several detail windows can stay open alongside the
                ' scanner.
                fDevDetails.Show()

            Else
                MsgBox("No M-Bus Device Value is selected.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            MsgBox("cmsShowGridDetails Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub CollapsAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CollapsAllToolStripMenuItem.Click
        Try
            vdgvTelegrams.RowsHierarchy.CollapseAllItems()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CollapsAllToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub ExpandAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExpandAllToolStripMenuItem.Click
        Try
            vdgvTelegrams.RowsHierarchy.ExpandAllItems()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExpandAllToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub rbtAddrRange_CheckedChanged(sender As Object, e As EventArgs) Handles rbtAddrRange.CheckedChanged
        SetAddressGUI()
    End Sub

    Private Sub rbtAddrTestAddr_CheckedChanged(sender As Object, e As EventArgs) Handles rbtAddrTestAddr.CheckedChanged
        SetAddressGUI()
    End Sub

    Private Sub rbtAddrScanList_CheckedChanged(sender As Object, e As EventArgs) Handles rbtAddrScanList.CheckedChanged
        SetAddressGUI()
    End Sub

    ''' <summary>
    ''' Only the range option enables the start and end address boxes; the test address, scan list
    ''' and no-option cases all disable them.
    ''' </summary>
    Private Sub SetAddressGUI()
        Try
            If rbtAddrRange.Checked Then
                nudReadStart.Enabled = True
                nudReadEnd.Enabled = True
            ElseIf rbtAddrTestAddr.Checked Then
                nudReadStart.Enabled = False
                nudReadEnd.Enabled = False
            ElseIf rbtAddrScanList.Checked Then
                nudReadStart.Enabled = False
                nudReadEnd.Enabled = False
            Else
                nudReadStart.Enabled = False
                nudReadEnd.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached at run time to a
    ''' grid checkbox editor.
    ''' </summary>
    Private Sub checkBoxEditor_CheckedChanged(sender As Object, e As EventArgs)
        Dim iSelItem As Integer
        Dim iDeviceInd As Integer
        Dim iTelegInd As Integer
        Dim iRecordInd As Integer

        ' Selecting the edited cell's row first makes SelectedItems(0) refer to the row whose
        ' checkbox was clicked.
        vdgvTelegrams.RowsHierarchy.ClearSelection()
        Dim editor As VIBlend.WinForms.DataGridView.CheckBoxEditor = TryCast(sender, VIBlend.WinForms.DataGridView.CheckBoxEditor)
        Dim item As VIBlend.WinForms.DataGridView.HierarchyItem = editor.EditCell.RowItem

        vdgvTelegrams.RowsHierarchy.SelectItem(item)
        Try
            If vdgvTelegrams.RowsHierarchy.SelectedItems.Count > 0 Then
                iSelItem = vdgvTelegrams.RowsHierarchy.SelectedItems(0).BoundFieldIndex
                ' For a device row the record is found by position: records with a non-empty Bytes
                ' value are counted in order, and the one whose count equals the row's ItemIndex
                ' is taken.
                If iSelItem < 0 Then
                    ' Records(1) is the default, replaced when the loop finds a record at the
                    ' row's position.
                    Rec = Records(1)
                    iDeviceInd = vdgvTelegrams.RowsHierarchy.SelectedItems(0).ItemIndex
                    iTelegInd = 0
                    ' iRecordInd follows the 1-based position of the loop record, so
                    ' Records(iRecordInd) is the record that matched. For example, ItemIndex 1
                    ' picks the second record with bytes.
                    iRecordInd = 1
                    For Each tel As MBusRecord In Records
                        Rec = tel
                        If Rec.Bytes.Length <> 0 Then
                            If iDeviceInd = iTelegInd Then
                                Rec = Records(iRecordInd)
                                Exit For
                            End If
                            iTelegInd += 1
                        End If
                        iRecordInd += 1
                    Next
                Else
                    ' Same mapping as the details menu: bound index 0 is Records(1).
                    Rec = Records(iSelItem + 1)
                    iDeviceInd = Rec.DeviceIndex
                End If

                ' Toggles the selection flag of the chosen record only; the other records of the
                ' same device are left as they are.
                If Rec.Selection Then
                    Rec.Selection = False
                Else
                    Rec.Selection = True
                End If

                ' Update followed by Refresh redraws the grid so the new checkbox state is shown
                ' at once.
                vdgvTelegrams.Update()
                vdgvTelegrams.Refresh()

            Else
                MsgBox("No M-Bus Device Value is selected.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            MsgBox("checkBoxEditor_CheckedChanged Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves all four options. Only the primary and secondary choices enable their own
    ''' address box; the 254 and 255 choices take no typed address.
    ''' </summary>
    Private Sub rbtSndAddr_CheckedChanged(sender As Object, e As EventArgs) Handles rbtSnd254.CheckedChanged, rbtSnd255.CheckedChanged, rbtSndPriAdd.CheckedChanged, rbtSndSecAdd.CheckedChanged
        Try
            If rbtSnd254.Checked Then
                txbSndPriAdd.Enabled = False
                txbSndSecAdd.Enabled = False
            ElseIf rbtSnd255.Checked Then
                txbSndPriAdd.Enabled = False
                txbSndSecAdd.Enabled = False
            ElseIf rbtSndPriAdd.Checked Then
                txbSndPriAdd.Enabled = True
                txbSndSecAdd.Enabled = False
            ElseIf rbtSndSecAdd.Checked Then
                txbSndPriAdd.Enabled = False
                txbSndSecAdd.Enabled = True
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets each row's "Selected" checkbox to the cell's TrueValue; the unselect handler below
    ''' mirrors this with FalseValue.
    ''' </summary>
    Private Sub SelectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem.Click

        Try
            Dim checkCell As DataGridViewCheckBoxCell
            For Each row As DataGridViewRow In dgwDevices.Rows
                checkCell = row.Cells("Selected")
                checkCell.Value = checkCell.TrueValue
            Next

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SelectAllToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub UnselectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnselectAllToolStripMenuItem.Click

        Try
            Dim checkCell As DataGridViewCheckBoxCell
            For Each row As DataGridViewRow In dgwDevices.Rows
                checkCell = row.Cells("Selected")
                checkCell.Value = checkCell.FalseValue
            Next
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "UnselectAllToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub AddDeviceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddDeviceToolStripMenuItem.Click

        Dim iPriAdd As Integer
        Dim sPriAdd As String

        Try
            sPriAdd = InputBox("Plese enter the primary address of the device you would like to add to the list (0..250).", "Add device to Scan List", "")
            ' IsNumeric accepts decimals, and converting Val's Double result to Integer rounds it,
            ' so "12.7" becomes address 13.
            If IsNumeric(sPriAdd) Then
                iPriAdd = Val(sPriAdd)
                If iPriAdd < 0 Or iPriAdd > 250 Then
                    MessageBox.Show("The primary address " & iPriAdd & " is out of range (0..250).", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Try
                Else
                    ' Addresses are compared through Val on the PrimaryAddress column, so a
                    ' duplicate is rejected even when the cell holds text.
                    For Each row As DataGridViewRow In dgwDevices.Rows
                        If Val(row.Cells("PrimaryAddress").Value) = iPriAdd Then
                            MessageBox.Show("The primary address " & iPriAdd & " is already present on the list.", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Try
                        End If
                    Next
                    ' The new row is added already selected, with its remaining columns empty
                    ' until the device is read. The selected count is then recomputed.
                    dgwDevices.Rows.Add(True, iPriAdd, "", "", "", "")
                    countSelectedDevices()
                End If
            Else
                MessageBox.Show("Please provide a valid primary M-Bus address (0..250)", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AddDeviceToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub tsmScannerSettings_Click(sender As Object, e As EventArgs) Handles tsmScannerSettings.Click
        Try

            ' A new settings form is made on every click, so no state from an earlier edit carries
            ' over.
            If Not IsNothing(advSettings) Then advSettings = Nothing
            advSettings = New frmAdvSettings
            advSettings.newAdvSettings(Scanner)

            ' Only the Scanner window type saves settings to the INI file, rebuilds the read tab
            ' and copies Scanner back into the shared Scanners list. All three window types pass
            ' the VIF 7C option to mBusCTRL.
            If Scanner.WinType = WindowType.Scanner Then
                WriteIniFile(SettingsFile, Scanner.Name, "SendCFieldStartValue53", Scanner.SendCFieldStartValue53)
                mBusCTRL.OPTVIF7CInterpretation = Scanner.OPTVIFC7Interpretation
                WriteIniFile(SettingsFile, Scanner.Name, "DLMS_Requests", Scanner.DLMSRequests)
                setReadTab()
                Scanners(scanNum) = Scanner

            ElseIf Scanner.WinType = WindowType.Viewer Then
                mBusCTRL.OPTVIF7CInterpretation = Scanner.OPTVIFC7Interpretation

            ElseIf Scanner.WinType = WindowType.Simulator Then
                mBusCTRL.OPTVIF7CInterpretation = Scanner.OPTVIFC7Interpretation

            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Keeps one DLMS channel and rebuilds it only when the COM port, baud rate or 7E1 flag differ
    ''' from the current settings.
    ''' </summary>
    Private Sub setCOMPortDLMS()
        Try
            If IsNothing(DLMSChannel) Then
                DLMSChannel = New ClassDLMS(Scanner.Port.COM, Scanner.Port.bDLMS, Scanner.Port.Baudrate)
            Else
                If DLMSChannel.COM <> Scanner.Port.COM Or DLMSChannel.BaudRate <> Scanner.Port.Baudrate Or DLMSChannel.Force7E1 <> Scanner.Port.bDLMS Then
                    ' The old channel is closed before being replaced, so the new instance can
                    ' open the same COM port.
                    DLMSChannel.ClosePort()
                    DLMSChannel = Nothing
                    DLMSChannel = New ClassDLMS(Scanner.Port.COM, Scanner.Port.bDLMS, Scanner.Port.Baudrate)
                End If
            End If

            ' The timeout index maps 0..4 to 3000..15000. Any other index leaves the channel's
            ' existing timeout unchanged.
            Select Case Scanner.Port.Timeout
                Case 0
                    DLMSChannel.Timeout = 3000
                Case 1
                    DLMSChannel.Timeout = 4500
                Case 2
                    DLMSChannel.Timeout = 6000
                Case 3
                    DLMSChannel.Timeout = 10000
                Case 4
                    DLMSChannel.Timeout = 15000
            End Select

            ' The port is opened only if it is closed. DoEvents then lets the form process pending
            ' messages before returning. Errors are swallowed, so a failed open gives no message
            ' here.
            If Not DLMSChannel.PortIsOpen Then DLMSChannel.OpenPort()
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CloseDLMS()

        ' Close DLMS port
        If DLMSPortOpen Then
            ' Unread input is discarded before closing, so no stale bytes remain in the buffer.
            DLMSPort.DiscardInBuffer()
            DLMSPort.Close()
        End If

    End Sub


    Private Sub DLMSChannel_Receive(sender As Object, e As ClassDLMS.ReceiveEventArgs) Handles DLMSChannel.ReceivedVals
        ' The receive event can arrive on a thread other than the UI thread, so the call is passed
        ' to the grid's thread with Invoke, which waits until addTelegram has run.
        If Me.dgvTelegrams.InvokeRequired Then
            Dim d As New addTelegramDelegate(AddressOf addTelegram)
            Me.dgvTelegrams.Invoke(d, New Object() {e.EventTime, e.Type, e.Data})
        Else
            addTelegram(e.EventTime, e.Type, e.Data)
        End If
    End Sub

#End Region

End Class
