''' <summary>
''' A modal dialog that imports meter counters in one of two modes, chosen by calling
''' ImportsCountersFromFile or ImportsMBusTelegram, which set fromFile before ShowDialog. The Load
''' handler reads that flag to show either a grid of the pending ImpCounters entries or a text box
''' for a typed telegram. In grid mode, OK writes each row's tick into element 0 and its comment
''' into element 7 of the matching ImpCounters array. It refuses an address already used by a
''' counter in the caller's collection. In telegram mode, OK cleans the hex text into ImpTelegram
''' and can wrap it in a frame header and checksum; Cancel empties both shared values.
''' </summary>
Public Class frmImports

    Private fromFile As Boolean     ' Form is launch from File or MBusTelegram menu
    Private localCounters As Collection ' Use for test if already exists

    Friend Sub New(ByRef MyCounters As Collection)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        localCounters = MyCounters
    End Sub
    ''' <summary>
    ''' Opens the dialog in grid mode; any exception from ShowDialog is swallowed, so the caller
    ''' only sees the effect on ImpCounters.
    ''' </summary>
    Friend Sub ImportsCountersFromFile()

        Try
            fromFile = True
            Me.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the dialog in telegram mode; the caller reads the result from ImpTelegram after the
    ''' dialog closes.
    ''' </summary>
    Friend Sub ImportsMBusTelegram()

        Try
            fromFile = False
            Me.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    ' =======================================================================================
    '   Form Event
    ' =======================================================================================
    Private Sub frmImports_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            If fromFile Then
                ' From File, so don't see the telegram
                Me.Size = New Size(700, 250)
                Me.Text = "Imports Counter from NG-MScan File"
                Me.dgwImports.Visible = True
                Me.lblImportTelegram.Visible = False
                Me.txbImportTelegram.Visible = False
                Me.ckbAddHeader.Visible = False

                Me.dgwImports.Rows.Clear()
                ' Each value array becomes one grid row, its elements filling the columns in
                ' order.
                For Each pair As KeyValuePair(Of Integer, String()) In ImpCounters
                    ' Add row in dgvImports
                    Me.dgwImports.Rows.Add(pair.Value)
                Next
            Else
                ' From MBusTelegram menu, so only enter telegram
                Me.Size = New Size(700, 200)
                Me.Text = "Imports Counter Telegram"
                Me.dgwImports.Visible = False
                Me.lblImportTelegram.Visible = True
                Me.txbImportTelegram.Visible = True
                Me.ckbAddHeader.Visible = True

                ' Starting empty means that closing by Escape or the window box leaves no telegram
                ' for the caller.
                ImpTelegram = "" ' CLear last telegram importation
                ' Selects any text already in the box, so the first keystroke replaces it.
                Me.txbImportTelegram.SelectAll()
            End If

        Catch ex As Exception
            MsgBox("Imports Function Error : " + ex.Message, MsgBoxStyle.Exclamation, "M-Bus Import")
        End Try
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Dim x, y, iByte, iLen, crc As Integer
        Dim strLen As String
        Dim counterItem As Object
        Dim localcnt As MBusRecord

        Try
            If fromFile Then
                For x = 0 To dgwImports.Rows.Count - 1
                    dgwImports.Rows(x).Cells(0).Selected = False
                    dgwImports.Rows(x).Cells(0).Selected = True
                    ' Column 0 holds the import tick box; unticked rows are flagged "False" below.
                    If dgwImports.Rows(x).Cells(0).Value = True Then
                        ' The import is selected, and we test if the direct can be :

                        ' Test id & address already exists
                        Dim ID As Integer = CInt(dgwImports.Rows(x).Cells("DeviceId").Value)
                        Dim AD As Integer = CInt(dgwImports.Rows(x).Cells("DeviceAdd").Value)

                        ' The edited comment is stored before the address check, so it is kept
                        ' even when the import is refused.
                        ImpCounters(x + 1).SetValue(dgwImports.Rows(x).Cells("Comments").Value.ToString, 7)

                        For Each counterItem In localCounters
                            localcnt = CType(counterItem, MBusRecord)
                            ' Only an existing counter with the same address and a non-empty Bytes
                            ' array blocks the import.
                            If localcnt.Address = AD Then
                                If localcnt.Bytes.Length Then
                                    MsgBox("This counter Address " & AD & " already exist in your file !" & vbCrLf & vbCrLf & _
                                    "You cannot import this counter !", MsgBoxStyle.Exclamation, "Import Telegram")
                                    ' Leaves the dialog open; rows after this one keep whatever
                                    ' flag they had before.
                                    Exit Sub
                                End If
                            End If
                        Next

                        ' To be Import ...
                        ImpCounters(x + 1).SetValue("True", 0)
                    Else
                        ImpCounters(x + 1).SetValue("False", 0)
                    End If
                Next

                ' Closes when ImpCounters has any entries, whether or not any row was ticked.
                If (ImpCounters.Count) Then
                    Me.Close()
                Else
                    MsgBox("No counter to imports !", MsgBoxStyle.Exclamation, "Import from NG-MScan file")
                End If
            Else
                ' telegram manual entry
                ImpTelegram = Me.txbImportTelegram.Text.Trim()
                ' Spaces, CR-LF pairs, line feeds and tabs are removed so only hex digit pairs
                ' remain.
                ImpTelegram = ImpTelegram.Replace(" ", "")
                ImpTelegram = ImpTelegram.Replace(vbCrLf, "")
                ImpTelegram = ImpTelegram.Replace(vbLf, "")
                ImpTelegram = ImpTelegram.Replace(vbTab, "")

                If Me.ckbAddHeader.Checked Then
                    iLen = ImpTelegram.Length  ' Count number of characters
                    ' A non-zero remainder converts to True, so any odd count of hex characters is
                    ' rejected.
                    If iLen Mod 2 Then
                        MsgBox("Invalid telegram : length is odd !", MsgBoxStyle.Exclamation, "M-Bus Import")
                        Exit Sub
                    End If
                    ' The length field counts body bytes. For example, 20 hex characters give 10
                    ' bytes, written "0A" twice in the header; it holds at most 255.
                    iLen = iLen \ 2
                    If iLen > 255 Then
                        MsgBox("Invalid telegram : longer than 255 bytes !", MsgBoxStyle.Exclamation, "M-Bus Import")
                        Exit Sub
                    End If
                    strLen = iLen.ToString("X2")
                    crc = 0
                    ' The checksum is the byte sum modulo 256; for the body FF02, 255 + 2 = 257
                    ' gives 1, written "01".
                    For y = 0 To iLen - 1
                        ' A pair that is not hexadecimal throws here and is reported by the outer
                        ' handler.
                        iByte = System.Convert.ToByte(ImpTelegram.Substring(y * 2, 2), 16)
                        crc += iByte
                        crc = crc Mod 256
                    Next

                    ' Add M-Bus telegram header, and CRC
                    ImpTelegram = "68" & strLen & strLen & "68" & ImpTelegram & crc.ToString("X2") & "16"
                End If

                Me.Close()
            End If
        Catch ex As Exception
            MsgBox("Imports Function Error : " + ex.Message, MsgBoxStyle.Exclamation, "M-Bus Import")
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            ' Clearing both shared values tells the caller that nothing is to be imported.
            ImpTelegram = ""
            ImpCounters.Clear()
        Catch ex As Exception

        Finally
            ' Runs even if the clearing fails, so Cancel always closes the dialog.
            Me.Close()
        End Try
    End Sub
    Private Sub FormImports_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Unlike Cancel, Escape closes without clearing ImpCounters or ImpTelegram.
            If e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
