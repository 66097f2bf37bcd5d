' Drives the scanner form's communication grid, send panel, device comment box, panel layout and
' telegram import. addTelegram handles each logged telegram: it trims the grid to a row cap, adds
' a colored row and writes a COMM log entry. Scanner.ShowAll, which the two display menu items
' switch, chooses that cap. Records is shared by the import handlers and the device grid handlers.
' The import handlers fill Records and give each imported telegram a device index, and the device
' grid handlers look up and store a device's name and comment by that index. getViews and setViews
' keep the two optional panels in step with Scanner.Views, a digit string, and the splitter
' handlers collapse a panel that is dragged too small.
Imports System.IO
Imports System.Security
Imports Microsoft.Win32
Imports System.Math
Imports System.Runtime.InteropServices

Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

    ' Stores and display the telegram and associated function
    Private Sub addTelegram(ByVal timeStamp As DateTime, ByVal Type As MessageType, ByVal sTelegram As String)

        Dim sPayload As String = ""     ' Hex  code  of the message 
        Dim sRow As String = ""         ' The entire messages to be recorded to logfile         
        Dim i As Integer                ' Index for adding space after each byte
        Dim NumOfRows As Integer        ' Max possible number of rows in the grid
        Dim tempNumOfRows As Integer    ' Temporary variable

        Try

            ' ShowAll fixes the cap at 1000 rows. Otherwise the cap is how many whole rows fit
            ' below the header: a 300-pixel grid with a 23-pixel header and 22-pixel rows gives
            ' (300 - 23) \ 22 = 12.
            If Scanner.ShowAll Then
                NumOfRows = 1000
            Else
                NumOfRows = (dgvTelegrams.Height - dgvTelegrams.ColumnHeadersHeight) \ dgvTelegrams.RowTemplate.Height
                tempNumOfRows = NumOfRows + 1
                ' One extra row is kept only if it, the header and the other rows still fit in the
                ' height. In the example above 13 * 22 + 23 = 309 exceeds 300, so the cap stays
                ' 12.
                If tempNumOfRows * dgvTelegrams.RowTemplate.Height + dgvTelegrams.ColumnHeadersHeight <= dgvTelegrams.Height Then NumOfRows = tempNumOfRows
            End If

            ' Oldest rows are dropped from the top so that, after the add below, the grid holds at
            ' most NumOfRows rows, and at least the new one.
            Do While dgvTelegrams.Rows.Count >= NumOfRows AndAlso dgvTelegrams.Rows.Count > 0
                dgvTelegrams.Rows.RemoveAt(0)
            Loop

            If Type = MessageType.Incoming Or Type = MessageType.Outgoing Then
                ' sTelegram is read as hex text with two characters per byte, so "0A1B" becomes
                ' "0A 1B ". An odd length makes Substring throw, which ends in the message box
                ' below, after old rows were already dropped and with no new row added.
                For i = 0 To sTelegram.Length - 1 Step 2  ' Adds space " " after every second byte  
                    sPayload = sPayload & sTelegram.Substring(i, 2) & " "
                Next
            End If

            ' Each case builds both the log text and a grid row of time, direction and data.
            ' Columns 1 and 2 are green for received, blue for sent and red for errors. A type
            ' outside these cases adds no row and logs an empty text.
            Select Case Type

                Case MessageType.Incoming
                    sRow = "RX " & sPayload
                    ' The grid shows a 24-hour clock, while the log line below adds the date and
                    ' milliseconds.
                    dgvTelegrams.Rows.Add(timeStamp.ToString("HH:mm:ss"), "RX", sPayload)
                    dgvTelegrams.Item(1, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Green
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Green

                Case MessageType.Outgoing
                    sRow = "TX " & sPayload
                    dgvTelegrams.Rows.Add(timeStamp.ToString("HH:mm:ss"), "TX", sPayload)
                    dgvTelegrams.Item(1, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Blue
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Blue

                Case MessageType.DLMS_Incoming
                    sRow = "DLMS RX " & sTelegram
                    dgvTelegrams.Rows.Add(timeStamp.ToString("HH:mm:ss"), "DLMS RX", sTelegram)
                    dgvTelegrams.Item(1, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Green
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Green

                Case MessageType.DLMS_Outgoing
                    sRow = "DLMS TX " & sTelegram
                    dgvTelegrams.Rows.Add(timeStamp.ToString("HH:mm:ss"), "DLMS TX", sTelegram)
                    dgvTelegrams.Item(1, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Blue
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Blue

                Case MessageType.Error
                    sRow = "Err " & sTelegram
                    dgvTelegrams.Rows.Add(timeStamp.ToString("HH:mm:ss"), "Err", sTelegram)
                    dgvTelegrams.Item(1, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Red
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Red

                ' Empty rows carry no time or direction, so only the data column is grayed.
                Case MessageType.Empty
                    sRow = "Empty " & sTelegram
                    dgvTelegrams.Rows.Add("", "", sTelegram)
                    dgvTelegrams.Item(2, dgvTelegrams.Rows.Count - 1).Style.ForeColor = Color.Gray
            End Select

            ' Making the newest row current keeps it scrolled into view; with a single row the
            ' current cell is left as it is.
            If dgvTelegrams.RowCount > 1 Then dgvTelegrams.CurrentCell = dgvTelegrams.Item(0, dgvTelegrams.RowCount - 1)

            ' Every call writes one COMM entry through newLogEvent, whichever case ran above.
            newLogEvent(LogTypes.COMM, sRow, Format(timeStamp, "dd.MM.yy HH:mm:ss.fff"))

        Catch ex As Exception
            ' Errors are shown to the user here rather than passed up, so the caller never sees a
            ' failure.
            MsgBox("addTelegram Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub


    ''' <summary>
    ''' The selected index picks what the send panel offers: nothing, a hex subcode, the baud rate
    ''' list, a new address prefilled with 1, wider hex user data, or the reset option with its
    ''' get-all check box. The two lines before the Select hide the rate list and show the text box
    ''' as a starting point.
    ''' </summary>
    Private Sub cmbSndFunction_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSndFunction.SelectedIndexChanged
        ' Sets the appropriate input field availability for send
        cmbSndBaudrate.Visible = False
        txbSndUserData.Visible = True

        Select Case cmbSndFunction.SelectedIndex

            Case 0 ' SND_NKE    
                lblUserData1.Text = ""
                lblUserData1.Enabled = False
                cmbSndBaudrate.Visible = False
                txbSndUserData.Text = ""
                txbSndUserData.Visible = False
                txbSndUserData.Enabled = False
                txbSndUserData.Width = txbSndPriAdd.Width
                ckbSndGetAll.Visible = False

            Case 1 ' REQ_UD2
                lblUserData1.Text = "Subcode (hex)"
                lblUserData1.Enabled = True
                cmbSndBaudrate.Visible = False
                txbSndUserData.Text = ""
                txbSndUserData.Visible = True
                txbSndUserData.Enabled = True
                txbSndUserData.Width = txbSndPriAdd.Width
                ckbSndGetAll.Visible = False


            ' Only the inputs are swapped here. The text box keeps its previous text, width and
            ' enabled state, and the get-all box keeps its visibility.
            Case 2 ' SND_BAUDRATE
                lblUserData1.Text = "New Baudrate"
                lblUserData1.Enabled = True
                cmbSndBaudrate.Visible = True
                txbSndUserData.Visible = False

            Case 3 ' SND_ADDR
                lblUserData1.Text = "New Address"
                lblUserData1.Enabled = True
                cmbSndBaudrate.Visible = False
                txbSndUserData.Text = "1"
                txbSndUserData.Visible = True
                txbSndUserData.Enabled = True
                txbSndUserData.Width = txbSndPriAdd.Width
                ckbSndGetAll.Visible = False

            Case 4 ' SND_UD
                lblUserData1.Text = "User Data (hex)"
                lblUserData1.Enabled = True
                cmbSndBaudrate.Visible = False
                txbSndUserData.Text = ""
                txbSndUserData.Visible = True
                txbSndUserData.Enabled = True
                ' This fixed width leaves room for longer hex user data than the address-sized box
                ' used by the other cases.
                txbSndUserData.Width = 166
                ckbSndGetAll.Visible = False

            Case 5 ' Reset
                lblUserData1.Text = ""
                lblUserData1.Enabled = False
                cmbSndBaudrate.Visible = False
                txbSndUserData.Text = ""
                txbSndUserData.Visible = False
                txbSndUserData.Enabled = False
                txbSndUserData.Width = txbSndPriAdd.Width
                ckbSndGetAll.Visible = True

            ' An index of -1, as when the selection is cleared, also lands here.
            Case Else
                MsgBox("Invalid Function selection !", MsgBoxStyle.Critical)

        End Select

    End Sub


    ''' <summary>
    ''' The address box is editable only with this option; the 254 and 255 options below disable it.
    ''' </summary>
    Private Sub rbtSndAdd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        txbSndPriAdd.Enabled = True
    End Sub

    Private Sub rbtSnd254_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        txbSndPriAdd.Enabled = False
    End Sub

    Private Sub rbtSnd255_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        txbSndPriAdd.Enabled = False
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmCopyStripMenuItem.Click
        ' Copies selected rows
        Try
            ' GetClipboardContent copies only the selected cells. Any failure, such as the
            ' clipboard being held by another process, is silently ignored.
            If dgvTelegrams.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                Clipboard.SetDataObject(dgvTelegrams.GetClipboardContent)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CopyAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles csmCopyAllStripMenuItem.Click
        ' Copies all rows
        Try
            ' Selecting everything first lets the same clipboard call copy all rows. The selection
            ' is cleared afterwards, so any earlier selection is lost.
            dgvTelegrams.SelectAll()
            If dgvTelegrams.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                Clipboard.SetDataObject(dgvTelegrams.GetClipboardContent)
            End If
            dgvTelegrams.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ClearStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles csmClearStripMenuItem.Click
        ' Clear the log file
        Try
            ' Both clear actions hide the Clear menu item and disable the clear button;
            ' dgvTelegrams_SelectionChanged shows the item again once rows exist.
            dgvTelegrams.Rows.Clear()
            csmClearStripMenuItem.Visible = False
            btnSndClear.Enabled = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSndClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSndClear.Click
        Try
            ' Same steps as the Clear menu item.
            dgvTelegrams.Rows.Clear()
            csmClearStripMenuItem.Visible = False
            btnSndClear.Enabled = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dgvTelegrams_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvTelegrams.RowsAdded
        Try
            Dim VisRows As Integer
            ' The event follows an add, so Rows(0) exists. The division gives how many rows of the
            ' first row's height fit in the grid's height.
            VisRows = dgvTelegrams.Height \ dgvTelegrams.Rows(0).Height
            If dgvTelegrams.RowCount > VisRows Then
            End If
        Catch ex As Exception
            MsgBox("dgvTelegrams_RowsAdded Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dgvTelegrams_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvTelegrams.SelectionChanged
        ' Sets the appropriate Copy/Paste function visibility when a row is selected in the dgvTelegrams
        Try
            ' A nonzero count converts to True, so both copy items show only while cells are
            ' selected. The Clear item below depends only on whether any rows exist.
            If dgvTelegrams.SelectedCells.Count Then
                tsmCopyStripMenuItem.Visible = True
                csmCopyAllStripMenuItem.Visible = True
            Else
                tsmCopyStripMenuItem.Visible = False
                csmCopyAllStripMenuItem.Visible = False
            End If

            If dgvTelegrams.Rows.Count > 0 Then
                csmClearStripMenuItem.Visible = True
            Else
                csmClearStripMenuItem.Visible = False
            End If

        Catch ex As Exception
            MsgBox("dgvTelegrams_SelectionChanged Function Error : " & ex.Message, MsgBoxStyle.Critical)

        End Try
    End Sub

    Private Sub tsmAdjustToWindowHight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmAdjustToWindowHight.Click
        ' Display function 1  
        If tsmAdjustToWindowHight.CheckState = CheckState.Unchecked Then
            tsmAdjustToWindowHight.CheckState = CheckState.Checked
            tsmShowAllTelegrams.CheckState = CheckState.Unchecked
            Scanner.ShowAll = False
        End If
    End Sub

    Private Sub tsmShowAllTelegrams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmShowAllTelegrams.Click
        ' Display function 2  
        If tsmShowAllTelegrams.CheckState = CheckState.Unchecked Then
            tsmShowAllTelegrams.CheckState = CheckState.Checked
            tsmAdjustToWindowHight.CheckState = CheckState.Unchecked
            Scanner.ShowAll = True
        End If
    End Sub

    Private Sub vdgvTelegrams_CellMouseDown(ByVal sender As Object, ByVal args As VIBlend.WinForms.DataGridView.CellMouseEventArgs) Handles vdgvTelegrams.CellMouseDown
        ' A right click selects only the row under the pointer, so menu actions that read the
        ' selection act on that row.
        If args.Button = Windows.Forms.MouseButtons.Right Then
            vdgvTelegrams.RowsHierarchy.ClearSelection()
            vdgvTelegrams.RowsHierarchy.SelectItem(args.Cell.RowItem)
        End If
    End Sub

    Private Sub vdgvTelegrams_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles vdgvTelegrams.Click
        ' Shows available device comments
        Dim Index As Integer
        Dim devInd As Integer
        Dim tmpRecord As MBusRecord

        Try
            ' Both early exits still run the Finally block below, which refreshes the form and
            ' clears lockComment.
            If vdgvTelegrams.RowsHierarchy.SelectedItems.Length = 0 Then
                gpbDeviceComments.Enabled = False
                Exit Sub
            End If
            If vdgvTelegrams.RowsHierarchy.TotalItemsCount = 0 Then
                gpbDeviceComments.Enabled = False
                Exit Sub
            End If
            ' lockComment stays raised while the name and comment boxes are filled and is cleared
            ' in Finally on every path.
            lockComment = True
            gpbDeviceComments.Text = "Counter Name / Comment"
            txbDeviceComments.Text = ""
            txbDeviceName.Text = ""
            Index = vdgvTelegrams.RowsHierarchy.SelectedItems(0).BoundFieldIndex
            ' A negative bound index marks a row with no record of its own, and its item index is
            ' used directly as the device index. Otherwise the bound index plus one reads the
            ' record from Records, and that record's DeviceIndex is used.
            If Index < 0 Then
                ' This is a Slave record, find master record and extract Device Type ID and manufacturer ID 
                devInd = vdgvTelegrams.RowsHierarchy.SelectedItems(0).ItemIndex
            Else
                tmpRecord = Records(Index + 1)
                devInd = tmpRecord.DeviceIndex
            End If
            ' The first record with that device index supplies the address for the title and the
            ' stored name and comment. The group box is enabled when such a record is found.
            For Each tmpRecord In Records
                If tmpRecord.DeviceIndex = devInd Then
                    gpbDeviceComments.Enabled = True
                    gpbDeviceComments.Text = "Counter " & tmpRecord.Address & " Name / Comment"
                    txbDeviceComments.Text = tmpRecord.Comments
                    txbDeviceName.Text = tmpRecord.DeviceName
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox("vdgvTelegrams_Click Function Error : " & ex.Message, MsgBoxStyle.Critical)
        Finally
            Me.Refresh()
            lockComment = False
        End Try
    End Sub

    'Message Comments
    Private Sub txbDeviceComments_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txbDeviceComments.Leave
        Try
            ' Leaving either box saves both boxes at once; StoreDevComment shows its own errors in
            ' a message box.
            StoreDevComment()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txbDeviceName_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txbDeviceName.Leave
        Try
            StoreDevComment()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the name and comment boxes into the first record of the selected device, found the
    ''' same way as in vdgvTelegrams_Click, and updates the group title with that record's address.
    ''' With no grid selection it warns and changes nothing.
    ''' </summary>
    Private Sub StoreDevComment()
        Dim devInd As Integer
        Dim Index As Integer
        Dim tmpRecord As MBusRecord

        Try
            If vdgvTelegrams.RowsHierarchy.SelectedItems.Length = 0 Then
                MsgBox("No M-Bus Device selected. Please select the device to which the comment belongs!", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Index = vdgvTelegrams.RowsHierarchy.SelectedItems(0).BoundFieldIndex
            If Index < 0 Then
                ' This is a Slave record, find master record and extract Device Type ID and manufacturer ID 
                devInd = vdgvTelegrams.RowsHierarchy.SelectedItems(0).ItemIndex
            Else
                tmpRecord = Records(Index + 1)
                devInd = tmpRecord.DeviceIndex
            End If
            For Each tmpRecord In Records
                If tmpRecord.DeviceIndex = devInd Then
                    gpbDeviceComments.Text = "Counter " & tmpRecord.Address & " Name / Comment"
                    tmpRecord.Comments = txbDeviceComments.Text
                    tmpRecord.DeviceName = txbDeviceName.Text
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox("vdgvTelegrams_Click Function Error : " & ex.Message, MsgBoxStyle.Critical)
        Finally
        End Try

    End Sub

    Private Sub tsmCommunicationWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmCommunicationWindow.Click
        Try
            ' When shown again the panel gets at least 250 pixels, above the 75 at which
            ' SplitContainerBase_SplitterMoved collapses it. The new state is then stored through
            ' getViews.
            If tsmCommunicationWindow.Checked Then
                SplitContainerBase.Panel1Collapsed = False
                If SplitContainerBase.SplitterDistance < 250 Then SplitContainerBase.SplitterDistance = 250
            Else
                SplitContainerBase.Panel1Collapsed = True
            End If
            getViews()

        Catch ex As Exception
            MsgBox("tsmCommunicationWindow_Click Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub tsmDevicesComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmDevicesComments.Click
        ' The 45-pixel minimum keeps the reopened panel above the 30 at which
        ' SplitCountainerDevices_SplitterMoved collapses it.
        If tsmDevicesComments.Checked Then
            SplitCountainerDevices.Panel1Collapsed = False
            If SplitCountainerDevices.SplitterDistance < 45 Then SplitCountainerDevices.SplitterDistance = 45
        Else
            SplitCountainerDevices.Panel1Collapsed = True
        End If
        getViews()
    End Sub

    ''' <summary>
    ''' Encodes the two check states as a decimal string: 100 for the communication window, 10 for
    ''' the device comments, plus a constant 1. Both shown gives "111", only the comments "11", only
    ''' the communication window "101", neither "1".
    ''' </summary>
    Private Sub getViews()

        Dim views As Integer = 0

        If tsmCommunicationWindow.Checked Then views = 100
        If tsmDevicesComments.Checked Then views += 10
        views += 1
        Scanner.Views = views.ToString()

    End Sub

    ''' <summary>
    ''' Reads back the digits getViews stores; an empty value defaults to "111", which shows both
    ''' panels.
    ''' </summary>
    Private Sub setViews()

        Dim viewChecklist As Integer

        Try
            If Scanner.Views.Length = 0 Then Scanner.Views = "111"
            viewChecklist = CInt(Val(Scanner.Views))

            ' The string is divided directly: "101" \ 100 = 1, nonzero, so the window shows, while
            ' "11" \ 100 = 0 collapses it. Text that is not a number makes this conversion throw,
            ' ending in the message box.
            If Scanner.Views \ 100 Then
                tsmCommunicationWindow.Checked = True
                SplitContainerBase.Panel1Collapsed = False
            Else
                tsmCommunicationWindow.Checked = False
                SplitContainerBase.Panel1Collapsed = True
            End If

            ' Dropping the hundreds leaves the tens digit. 111 Mod 100 = 11 and 11 \ 10 = 1 shows
            ' the device comments, while 101 gives 1 \ 10 = 0 and collapses them.
            viewChecklist = viewChecklist Mod 100

            If viewChecklist \ 10 Then
                tsmDevicesComments.Checked = True
                SplitCountainerDevices.Panel1Collapsed = False
            Else
                tsmDevicesComments.Checked = False
                SplitCountainerDevices.Panel1Collapsed = True
            End If

        Catch ex As Exception
            MsgBox("setViews Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub SplitCountainerDevices_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitCountainerDevices.SplitterMoved
        Try
            ' Dragging the splitter under 30 pixels collapses the panel and unchecks its menu item
            ' so the two stay in step; Scanner.Views is not rewritten here.
            If SplitCountainerDevices.SplitterDistance < 30 Then
                SplitCountainerDevices.Panel1Collapsed = True
                tsmDevicesComments.Checked = False
            End If

        Catch ex As Exception
            MsgBox("SplitterMoved Function Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub SplitContainerBase_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainerBase.SplitterMoved
        Try
            ' Same rule for the base panel at 75 pixels, with errors ignored.
            If SplitContainerBase.SplitterDistance < 75 Then
                SplitContainerBase.Panel1Collapsed = True
                tsmCommunicationWindow.Checked = False
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub frmScanner_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        SplitContainerTop.SplitterWidth = 10
        ' The comments group stays disabled until a device row is clicked in vdgvTelegrams.
        gpbDeviceComments.Enabled = False
        rbtAddrRange.Checked = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' closing command
        Try
            ' Closing is refused while AppMain reports a running scan.
            If (AppMain.scanRunning) Then
                MsgBox("A scan is still running; please first stop the scan", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ' After closing, the selected tab of AppMain.tbcMain is removed and the tab count
            ' lowered, so this relies on this form's tab being the selected one.
            Me.Close()
            AppMain.tbcMain.TabPages.Remove(AppMain.tbcMain.SelectedTab)
            AppMain.iTabPages -= 1

        Catch ex As Exception
        End Try
    End Sub

    Private Sub FromFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromFileToolStripMenuItem.Click

        Dim FileName As String
        Dim openFile As New OpenFileDialog() ' New Common Dialog file open

        Try
            openFile.Title = "Imports M-Bus Counter from NG-MScan File"
            openFile.FileName = ""
            openFile.InitialDirectory = ImportsDir
            openFile.ValidateNames = True
            ' Filter indices count from 1: 1 is the current data extension, 2 the older one, 3 all
            ' files. ImportsExt keeps the last chosen index, and a value of 0 leaves the dialog's
            ' default.
            openFile.Filter = "NG-MScan 2 Data File (*." & DataFileExt & ") |*." & DataFileExt & "|NG-MScan 1 File (*." & OldExt & ") |*." & OldExt & "|All Files (*.*)|*.*"
            openFile.CheckFileExists = True
            If ImportsExt Then
                openFile.FilterIndex = ImportsExt
            End If

            If openFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                FileName = openFile.FileName
                ' The folder and filter are remembered for the next dialog before importsFromFile
                ' reads the file.
                ImportsDir = System.IO.Path.GetDirectoryName(FileName)
                ImportsExt = openFile.FilterIndex()
                importsFromFile(FileName)
            End If

        Catch ex As Exception
            MsgBox("Import From File Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub TelegramToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TelegramToolStripMenuItem.Click
        Dim DevId As Integer = 0
        Dim Add As Integer = 0
        Dim tmpRecord As MBusRecord

        Try
            ' Both values are reset before the import form runs, so an empty ImpTelegram
            ' afterwards means nothing was loaded.
            ImpTelegram = ""
            ImpCounters = New Dictionary(Of Integer, String())

            If Not IsNothing(importsCounters) Then importsCounters = Nothing
            importsCounters = New frmImports(Records)
            importsCounters.ImportsMBusTelegram()
            ' exit if not data is loaded 
            If ImpTelegram.Length = 0 Then Exit Sub
            mBusCTRL.APPInterpretTelegramHex(ImpTelegram)
            ' Only a receive test result of 3 is accepted; any other value rejects the telegram
            ' before Records is touched.
            If mBusCTRL.APPReceiveTest <> 3 Then
                MsgBox("Invalid Import Telegram !", MsgBoxStyle.Exclamation)
                Exit Sub 'Exit if invalid telegram is selected
            End If

            DevId = mBusCTRL.APPDeviceID
            Add = mBusCTRL.APPAField
            For Each tmpRecord In Records
                ' Clear existing records if same address exist
                If tmpRecord.Address = Add AndAlso tmpRecord.Bytes.Length Then       ' Address already exists
                    If MsgBox("A counter with address " & Add & " already exist in the current view!" & vbCrLf & _
                              "Importing this counter will clear all existing counter information." & vbCrLf & vbCrLf & _
                              "Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, _
                              "Import Telegram") = MsgBoxResult.No Then Exit Sub
                    Records.Clear()
                    vdgvTelegrams.DataBind()
                    vdgvTelegrams.Refresh()
                    Application.DoEvents()
                End If
            Next

            ' A telegram with no data records only warns; devInd is still advanced and the grid
            ' refreshed.
            If mBusCTRL.APPDataRecordNumber = 0 Then
                MsgBox("No values found in this telegram from Device ID " & DevId & " and Device address " & Add & "!", MsgBoxStyle.Exclamation)
            End If
            ' Each data record of the telegram becomes one MBusRecord under the current devInd,
            ' with Records.Count passed as its position, added under its DataKey.
            For i As Integer = 1 To mBusCTRL.APPDataRecordNumber
                Rec = New MBusRecord(devInd, Records.Count, i, 1, 1, "", -1, mBusCTRL)
                Records.Add(Rec, Rec.DataKey)
            Next
            ' devInd is not declared in this method, unlike the local of the same name in the
            ' click handlers. Advancing it gives the next imported telegram its own device index,
            ' which vdgvTelegrams_Click and StoreDevComment match on.
            devInd += 1
            refreshDataGrid()

        Catch ex As Exception
            MsgBox("Import Telegram Error : " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


End Class
