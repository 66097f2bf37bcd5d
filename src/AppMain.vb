' Runs the main window: it turns command-line arguments and two INI-style files into scanner,
' viewer and simulator windows, and writes that state back on exit. At load, setFiles fixes paths,
' logging and the PG5 globals. ReadBaseSettings and ApplyWindowPosition then restore the frame and
' the recent-file list, and ReadSettings decides how many windows the read*Settings functions
' build. Each window is an MBus_Scanner record whose form is docked inside a tab of tbcMain. The
' counters ScannerNb, ViewerNb and SimulatorNb, the Scanners, Viewers and Simulators slots, and
' iTabPages are shared state that the creators, closeChildren and rewriteSettings must keep in
' step. Files opened by hand pass through readDataFile and WriteLastOpenFile.
Imports System.IO

''' <summary>
''' Most methods here catch every exception and either log it, show it in a message box or drop it
''' silently, returning False or doing nothing, so a failure usually shows up only in the log file.
''' </summary>
Public Class AppMain
    ''' <summary>
    ''' Frame geometry in pixels, filled by ReadBaseSettings from the WindowLocation and WindowSize
    ''' keys and applied once by ApplyWindowPosition; the fields start at zero, and a zero location
    ''' makes ApplyWindowPosition center the form.
    ''' </summary>
    Private SizeX As Integer
    Private SizeY As Integer
    Private LocationX As Integer
    Private LocationY As Integer
    ''' <summary>
    ''' MdiLayout value read from the Layout key by ReadSettings, changed by the Cascade and Tile
    ''' menu handlers, and written back as Layout= by rewriteSettings.
    ''' </summary>
    Private LayoutType As Integer
    ''' <summary>
    ''' Per-machine data folder built in setFiles; ReadSettings uses it as the base of the default
    ''' SaveDir.
    ''' </summary>
    Private DataDir As String
    Private importsTelegram As frmImports
    ''' <summary>
    ''' Set from outside this class; while it is True and at least one scanner is counted,
    ''' FormClosing cancels the close.
    ''' </summary>
    Public scanRunning As Boolean

    ''' <summary>
    ''' Number of tab pages added by this class; each window creator adds a page, increments this,
    ''' and hosts the new form on page iTabPages - 1, so it must equal the page count for that index
    ''' to point at the page just added.
    ''' </summary>
    Public iTabPages As Integer = 0
    '
    ' Is called when the Main window was requested for close
    '
    Public Sub AppMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs for every close of the main form, including the one raised by Application.Exit in
        ' ExitToolStripMenuItem_Click; only the running-scan path sets e.Cancel, so any exception
        ' is logged and the close still goes on.
        Try
            Dim winTyp As String
            Call LogFileModule.newLogEvent(LogTypes.SYST, "Closing application", "")
            ' Write window position in base file
            Call WriteWindowPosition()
            ' Geometry was already written above, so even a close cancelled here stores the
            ' current position; with no scanner counted, scanRunning is not consulted.
            If (ScannerNb > 0) Then
                If (scanRunning) Then
                    e.Cancel = True
                    Return
                End If
            End If
            ' Each tab page is expected to hold its hosted form as first control; the test is on
            ' the runtime type name, so viewers, which are also hosted as frmScanner, get the same
            ' treatment as scanners.
            For Each win As Object In Me.tbcMain.TabPages              ' Look for scanner form
                winTyp = win.Controls(0).GetType.ToString
                If winTyp.Contains("frmScanner") Then
                    ' If a scanner window is open and the user was asked to save file 
                    ' ask him if he want to save the file oe not
                    Dim scanWin As frmScanner
                    scanWin = CType(win.Controls(0), frmScanner)
                    ' ClosePG5 runs before PromptForSaveDataFile on every matching page; nothing
                    ' returned by the prompt is used here, so it cannot stop the close.
                    scanWin.ClosePG5()
                    Call scanWin.PromptForSaveDataFile()
                End If
            Next

            Call LogFileModule.newLogEvent(LogTypes.SYST, "Good bye", "")
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "AppMain_FormClosing error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub closeTimer_Tick(sender As Object, e As EventArgs) Handles closeTimer.Tick
    End Sub
    ' 
    ' Form load routine
    ' Read the setup files and set default settings for empty setup file
    '
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Order matters: setFiles must run first because it sets the file paths, the log file and
        ' the PG5 globals that every later step reads.
        Try
            Dim ReadFine As Boolean = False

            ' initialize vars
            Call setFiles()

            ' DisplayVersion comes from setFiles with a three-digit build, so the title reads like
            ' 'Name (1.4.007)'.
            Me.Text = DisplayName & " (" & DisplayVersion & ")"
            ' PG5MainVers holds the two characters after 'PG5='; an argument PG5=22150 gives '22',
            ' logged as 2.2 together with sPG5Version '2.2.150'. An empty value means no PG5=
            ' argument was given.
            If PG5MainVers.Length > 1 Then
                Call LogFileModule.newLogEvent(LogTypes.INFO, "Launched as Add-on for PG5 " & PG5MainVers.Substring(0, 1) & "." & PG5MainVers.Substring(1, 1) & " (" & sPG5Version & ")", "")
            Else
                Call LogFileModule.newLogEvent(LogTypes.INFO, "Launched stand-alone", "")
            End If
            ' Counters start at zero so both the settings path and the fallback paths below count
            ' from a known base.
            ScannerNb = 0
            ViewerNb = 0
            SimulatorNb = 0


            ' ReadBaseSettings returns True both when it reads the file and when it creates a
            ' default one, so the frame position and recent menus are set up unless an exception
            ' occurred; the shared Gateway is created after this and before any scanner is read.
            If ReadBaseSettings() Then
                Call LogFileModule.newLogEvent(LogTypes.INFO, "Base settings successfully read", "")
                If ApplyWindowPosition() Then
                    Call LogFileModule.newLogEvent(LogTypes.INFO, "Applied window position", "")
                End If
                If EnableOpenRecentMenus() Then
                End If
            End If

            ' create gateway
            Gateway = New MBus_Gateway

            'Read the Application settings file (without starting FormScanner)
            If ReadSettings() Then
                ' ReadSettings returns True only for an existing, non-empty settings file read
                ' without error; its default branch and any exception both lead to the else branch
                ' below.
                ReadFine = True
                Call LogFileModule.newLogEvent(LogTypes.INFO, "Read settings OK", "")
            Else
                Call LogFileModule.newLogEvent(LogTypes.INFO, "Empty Settings file detected, init To Default", "")
            End If
            ' looking for the settings to open
            Me.LayoutMdi(LayoutType)

            ' Each counted tool is rebuilt from its own section, the loop index matching the
            ' Scanner_I, Reader_I and Simulator_I section names; a failed window is only logged
            ' and the loop goes on, and readScannerSettings reports success even when it decides
            ' not to show a window.
            If ReadFine Then
                ' Settings files was successfully read
                For I = 1 To ScannerNb
                    ' openWindow is left False here, so each reader decides visibility from the
                    ' settings file itself.
                    If readScannerSettings(I, "") Then
                        Call LogFileModule.newLogEvent(LogTypes.INFO, "Scanner " & I & " added To MDI", "")
                    Else
                        Call LogFileModule.newLogEvent(LogTypes.WARN, "Failed To add Scanner " & I & " added To MDI", "")
                    End If
                Next

                For I = 1 To ViewerNb
                    If readReaderSettings(I, "") Then
                        Call LogFileModule.newLogEvent(LogTypes.INFO, "Viewer " & I & " added To MDI", "")
                    Else
                        Call LogFileModule.newLogEvent(LogTypes.WARN, "Failed To add Viewer " & I & " added To MDI", "")
                    End If
                Next

                For I = 1 To SimulatorNb
                    If readSimulatorSettings(I, "") Then
                        Call LogFileModule.newLogEvent(LogTypes.INFO, "Simulator " & I & " added To MDI", "")
                    Else
                        Call LogFileModule.newLogEvent(LogTypes.WARN, "Failed To add Simulator " & I & " added To MDI", "")
                    End If
                Next
            Else
                ' in this case normally open a new scanner Window
                If DataFile.Length > 0 Then
                    ' A data file named on the command line opens as a viewer; readDataFile raises
                    ' ViewerNb from 0 to 1, which is why the counters are cleared first.
                    ScannerNb = 0
                    ViewerNb = 0
                    SimulatorNb = 0
                    Call readDataFile(DataFile, WindowType.Viewer)
                Else
                    ' With neither settings nor a data file, one scanner is built from defaults
                    ' and shown (openWindow True), then rewriteSettings writes a settings file so
                    ' the next start takes the settings branch.
                    ScannerNb = 1
                    ViewerNb = 0
                    SimulatorNb = 0
                    Call readScannerSettings(1, "", True)
                    Call rewriteSettings()
                End If
            End If
        Catch ex As Exception
            ' A failure during load is only logged; the form still opens with whatever windows
            ' were created before the exception.
            Call LogFileModule.newLogEvent(LogTypes.EROR, "frmMain_Load Error: " & ex.Message, "")
        End Try

    End Sub
    Private Function ApplyWindowPosition() As Boolean
        Try
            ' Location must be strictly positive and the right and bottom edges strictly inside
            ' the primary screen's working area. Example: X=100 and width 800 on a working area
            ' ending at 1920 gives 900 < 1920 and is kept; X=0, or a position outside the primary
            ' working area such as one on another monitor, centers the form at its current size
            ' instead.
            Dim locationOK As Boolean = ((LocationX > 0) And (LocationY > 0))
            Dim sizeOK As Boolean = ((LocationX + SizeX < Screen.PrimaryScreen.WorkingArea.Right) And (LocationY + SizeY < Screen.PrimaryScreen.WorkingArea.Bottom))
            If locationOK And sizeOK Then
                Me.Location = New Point(LocationX, LocationY)
                Me.Size = New Size(SizeX, SizeY)
            Else
                Me.CenterToScreen()
            End If
            ' True on both paths; False only when an exception was logged.
            ApplyWindowPosition = True
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "SetWindowPosition error: " & ex.Message, "")
            ApplyWindowPosition = False
        End Try
    End Function
    Private Function EnableOpenRecentMenus() As Boolean
        Try
            ' Two menus, one opening as viewer and one as simulator, mirror the same ten
            ' RecentFiles slots. Slot 1 stays visible and is only disabled when its file is
            ' missing, while slots 2 to 10 are hidden. File.Exists is False for an empty path, so
            ' unused slots count as missing. Keys 1 to 10 must exist in RecentFiles, or the lookup
            ' throws and the remaining items keep their previous state.
            With Me.RecentViewer01
                If System.IO.File.Exists(RecentFiles(1)) Then
                    .Enabled = True
                    ' Only the file name is shown, after the slot number, so 'C:\data\run7.x'
                    ' appears as '1: run7.x'; the full path goes into the tooltip.
                    .Text = "1: " & System.IO.Path.GetFileName(RecentFiles(1))
                    .ToolTipText = RecentFiles(1)
                Else
                    .Enabled = False
                    .Text = "1: "
                End If
            End With
            With Me.RecentViewer02
                If System.IO.File.Exists(RecentFiles(2)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "2: " & System.IO.Path.GetFileName(RecentFiles(2))
                    .ToolTipText = RecentFiles(2)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "2: "
                End If
            End With
            With Me.RecentViewer03
                If System.IO.File.Exists(RecentFiles(3)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "3: " & System.IO.Path.GetFileName(RecentFiles(3))
                    .ToolTipText = RecentFiles(3)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "3: "
                End If
            End With
            With Me.RecentViewer04
                If System.IO.File.Exists(RecentFiles(4)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "4: " & System.IO.Path.GetFileName(RecentFiles(4))
                    .ToolTipText = RecentFiles(4)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "4: "
                End If
            End With
            With Me.RecentViewer05
                If System.IO.File.Exists(RecentFiles(5)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "5: " & System.IO.Path.GetFileName(RecentFiles(5))
                    .ToolTipText = RecentFiles(5)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "5: "
                End If
            End With
            With Me.RecentViewer06
                If System.IO.File.Exists(RecentFiles(6)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "6: " & System.IO.Path.GetFileName(RecentFiles(6))
                    .ToolTipText = RecentFiles(6)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "6: "
                End If
            End With
            With Me.RecentViewer07
                If System.IO.File.Exists(RecentFiles(7)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "7: " & System.IO.Path.GetFileName(RecentFiles(7))
                    .ToolTipText = RecentFiles(7)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "7: "
                End If
            End With
            With Me.RecentViewer08
                If System.IO.File.Exists(RecentFiles(8)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "8: " & System.IO.Path.GetFileName(RecentFiles(8))
                    .ToolTipText = RecentFiles(8)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "8: "
                End If
            End With
            With Me.RecentViewer09
                If System.IO.File.Exists(RecentFiles(9)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "9: " & System.IO.Path.GetFileName(RecentFiles(9))
                    .ToolTipText = RecentFiles(9)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "9: "
                End If
            End With
            With Me.RecentViewer10
                If System.IO.File.Exists(RecentFiles(10)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "10: " & System.IO.Path.GetFileName(RecentFiles(10))
                    .ToolTipText = RecentFiles(10)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "10: "
                End If
            End With
            ' Same rule as the viewer items, so both lists show the same files in the same order.
            With Me.RecentAsSimulator01
                If System.IO.File.Exists(RecentFiles(1)) Then
                    .Enabled = True
                    .Text = "1: " & System.IO.Path.GetFileName(RecentFiles(1))
                    .ToolTipText = RecentFiles(1)
                Else
                    .Enabled = False
                    .Text = "1: "
                End If
            End With
            With Me.RecentAsSimulator02
                If System.IO.File.Exists(RecentFiles(2)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "2: " & System.IO.Path.GetFileName(RecentFiles(2))
                    .ToolTipText = RecentFiles(2)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "2: "
                End If
            End With
            With Me.RecentAsSimulator03
                If System.IO.File.Exists(RecentFiles(3)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "3: " & System.IO.Path.GetFileName(RecentFiles(3))
                    .ToolTipText = RecentFiles(3)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "3: "
                End If
            End With
            With Me.RecentAsSimulator04
                If System.IO.File.Exists(RecentFiles(4)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "4: " & System.IO.Path.GetFileName(RecentFiles(4))
                    .ToolTipText = RecentFiles(4)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "4: "
                End If
            End With
            With Me.RecentAsSimulator05
                If System.IO.File.Exists(RecentFiles(5)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "5: " & System.IO.Path.GetFileName(RecentFiles(5))
                    .ToolTipText = RecentFiles(5)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "5: "
                End If
            End With
            With Me.RecentAsSimulator06
                If System.IO.File.Exists(RecentFiles(6)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "6: " & System.IO.Path.GetFileName(RecentFiles(6))
                    .ToolTipText = RecentFiles(6)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "6: "
                End If
            End With
            With Me.RecentAsSimulator07
                If System.IO.File.Exists(RecentFiles(7)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "7: " & System.IO.Path.GetFileName(RecentFiles(7))
                    .ToolTipText = RecentFiles(7)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "7: "
                End If
            End With
            With Me.RecentAsSimulator08
                If System.IO.File.Exists(RecentFiles(8)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "8: " & System.IO.Path.GetFileName(RecentFiles(8))
                    .ToolTipText = RecentFiles(8)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "8: "
                End If
            End With
            With Me.RecentAsSimulator09
                If System.IO.File.Exists(RecentFiles(9)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "9: " & System.IO.Path.GetFileName(RecentFiles(9))
                    .ToolTipText = RecentFiles(9)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "9: "
                End If
            End With
            With Me.RecentAsSimulator10
                If System.IO.File.Exists(RecentFiles(10)) Then
                    .Visible = True
                    .Enabled = True
                    .Text = "10: " & System.IO.Path.GetFileName(RecentFiles(10))
                    .ToolTipText = RecentFiles(10)
                Else
                    .Visible = False
                    .Enabled = False
                    .Text = "10: "
                End If
            End With
            EnableOpenRecentMenus = True
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "EnableOpenRecentMenus error: " & ex.Message, "")
            EnableOpenRecentMenus = False
        End Try
    End Function
    '
    ' set application name, configuration files directory and settings file name
    '
    Private Sub setFiles()
        ' Fills the shared path, version and PG5 globals before anything else runs; the final
        ' Catch is empty, so an exception ends the rest of this method without a log entry and
        ' leaves later globals at their earlier values.
        Try
            Dim sParam As String
            Dim subDirs() As String
            ' Folder name used for the PG5 paths when no PG5= argument replaces it.
            Dim sPG5 As String = "PG5_21"
            Dim sFile As String
            Dim sDataFile As String
            Dim hDrive As String

            DisplayName = My.Application.Info.Title
            ' The build is padded to three digits, so assembly version 1.4.7 becomes '1.4.007'.
            DisplayVersion = String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)

            ' Only the first word of CompanyName becomes a folder: 'Foo Bar' gives
            ' CommonApplicationData\Foo\<AssemblyName>.
            subDirs = Split(Application.CompanyName, " ")
            DataDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), subDirs(0))
            DataDir = Path.Combine(DataDir, My.Application.Info.AssemblyName)

            ' create config directory if not present
            If Not Directory.Exists(DataDir) Then
                ' Created here because the settings, base settings and log files set below all
                ' live in this folder.
                Directory.CreateDirectory(DataDir)
            End If
            ' set files
            DefSettingsFile = Path.Combine(DataDir, "NGMScan." & SettingExt)

            ' The base settings file holds window geometry and the recent list; SettingsFile holds
            ' the tool layout and may be replaced by a command-line argument below.
            BaseSettingsFile = Path.Combine(DataDir, "Settings." & BaseSettingExt)
            LogFileName = Path.Combine(DataDir, "MBusLog.txt")
            LogFileBack = Path.Combine(DataDir, "MBusLog.bac")

            SettingsFile = DefSettingsFile
            '
            RecentFiles = New Dictionary(Of Integer, String)
            ' Every slot from 1 to RECENT_FILE_NBR gets an empty entry, so later code can read or
            ' assign RecentFiles(n) without a missing key.
            For I = 1 To RECENT_FILE_NBR
                RecentFiles.Add(I, "")
            Next
            DataFile = ""


            ' The PG5 globals start empty. They are filled only when a PG5= argument is parsed or
            ' the PG5 ini file is found.
            PG5MainVers = ""
            sPG5Version = ""
            Dim iPG5 As Integer = 0
            PG5AppsDir = ""
            PG5User = ""
            '
            PG5AddOn = False
            ' Setup log envivronment
            Call setLogFile(LogFileName, LogFileBack)
            ' setLogFile has to run before the first newLogEvent, so the startup banner and all
            ' argument warnings go to the file chosen here.
            Call newLogEvent(LogTypes.SYST, "****************", "")
            Call newLogEvent(LogTypes.SYST, "Starting " & DisplayName & " version " & DisplayVersion, "")

            ' Arguments are matched in order: settings extension, then the PG5= prefix, then data
            ' extension, each without regard to case. A later argument of the same kind overrides
            ' an earlier one. Because a data-file argument clears PG5AddOn, a PG5= argument
            ' followed by a data file ends outside add-on mode, while the reverse order ends
            ' inside it.
            For Each sParam In My.Application.CommandLineArgs
                If sParam.EndsWith("." & SettingExt, StringComparison.OrdinalIgnoreCase) Then
                    ' a setting file was passed, ckeck, if it exist
                    sFile = sParam
                    ' A missing file keeps the previous SettingsFile, which is the default unless
                    ' an earlier argument replaced it.
                    If File.Exists(sFile) Then
                        ' use es settings file
                        SettingsFile = sFile
                        Call newLogEvent(LogTypes.INFO, "Using passed settings file '" & sFile & "'", "")
                    Else
                        ' ignore the settings passed file
                        Call newLogEvent(LogTypes.WARN, "Could not find passed settings file '" & sFile & "', fallback to '" & SettingsFile & "'", "")
                    End If
                ElseIf sParam.StartsWith("PG5=", StringComparison.OrdinalIgnoreCase) Then
                    ' PG5 call
                    sPG5 = getPG5Folder(sParam)
                    ' The helpers need at least five characters after 'PG5=' and fall back to
                    ' 'PG5_21', 0 and '' otherwise, while Substring(4, 2) needs at least two.
                    ' Example: PG5=22150 gives folder 'PG5 V2.2.1xx', iPG5 22150, sPG5Version
                    ' '2.2.150' and PG5MainVers '22'.
                    iPG5 = getiPG5Vers(sParam)
                    sPG5Version = getsPG5Vers(sParam)
                    PG5MainVers = sParam.Substring(4, 2)
                    Call newLogEvent(LogTypes.INFO, "Using passed PG5 version '" & iPG5 & "'", "")
                    PG5AddOn = True
                ElseIf sParam.EndsWith("." & DataFileExt, StringComparison.OrdinalIgnoreCase) Then
                    ' the file name of the data file 
                    sDataFile = sParam
                    ' DataFile is only set when the file exists; frmMain_Load opens it as a viewer
                    ' when the settings file could not be read.
                    If File.Exists(sDataFile) Then
                        ' use DataFile
                        Call newLogEvent(LogTypes.INFO, "Using passed data file '" & sDataFile & "'", "")
                        DataFile = sDataFile
                    Else
                        ' ignore the data file
                        Call newLogEvent(LogTypes.WARN, "Could not find passed data file '" & sDataFile & "'", "")
                    End If
                    ' Cleared whether or not the data file was found.
                    PG5AddOn = False
                Else
                    ' ignore further parameters
                    Call newLogEvent(LogTypes.WARN, "Argument '" & sParam & "' is not recognized", "")
                End If
            Next

            Dim sPublic, sUserKeyFile As String

            sPublic = ""
            sUserKeyFile = ""

            ' Finds the shared public folder. On OS major version 5 the last segment of
            ' CommonDocuments is dropped: 'C:\A\B\Docs' splits into four parts and the loop over
            ' indexes 0 to 2 rebuilds 'C:\A\B'. On later versions the Public environment variable
            ' is used.
            If Environment.OSVersion.Version.Major = 5 Then
                Dim myCommonDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
                Dim splitDoc() As String = myCommonDocuments.Split("\")
                For I = 0 To splitDoc.Length - 2
                    If I > 0 Then
                        sPublic = sPublic & "\" & splitDoc(I)
                    Else
                        sPublic = sPublic & splitDoc(I)
                    End If
                Next
            Else
                sPublic = Environment.GetEnvironmentVariable("Public")
            End If
            ' iPG5 selects where PG5Global.ini and USER.KEY are looked for: below 21266 one
            ' subfolder of the public folder, from 21266 up to 22999 another one (the two middle
            ' branches build identical paths), and from 23000 the user profile folder. Without a
            ' PG5= argument iPG5 is 0, so the first layout with 'PG5_21' applies.
            If iPG5 < 21266 Then
                sUserKeyFile = IO.Path.Combine(sPublic, "Saia-Burgess\" & sPG5 & "\LocalDir\USER.KEY")
                sPublic = IO.Path.Combine(sPublic, "Saia-Burgess\" & sPG5 & "\LocalDir\PG5Global.ini")

            ElseIf iPG5 < 22000 Then  ' PG5Global folder start with summer 2013 version
                sUserKeyFile = System.IO.Path.Combine(sPublic, "SBC\" & sPG5 & "\LocalDir\USER.KEY")
                sPublic = System.IO.Path.Combine(sPublic, "SBC\" & sPG5 & "\LocalDir\PG5Global.ini")
            ElseIf iPG5 < 23000 Then  ' PG5Global folder start with summer 2013 version
                sUserKeyFile = System.IO.Path.Combine(sPublic, "SBC\" & sPG5 & "\LocalDir\USER.KEY")
                sPublic = System.IO.Path.Combine(sPublic, "SBC\" & sPG5 & "\LocalDir\PG5Global.ini")
            Else
                hDrive = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                sUserKeyFile = System.IO.Path.Combine(hDrive, "SBC", sPG5, "LocalDir", "USER.KEY")
                sPublic = System.IO.Path.Combine(hDrive, "SBC", sPG5, "LocalDir", "PG5Global.ini")
            End If
            ' AppsDir and the user name are read only when PG5Global.ini exists; USER.KEY is read
            ' without its own existence check.
            If File.Exists(sPublic) Then
                ' yes, so we have a PG5 installiert
                PG5AppsDir = LogFileModule.ReadIniFile(sPublic, "Global", "AppsDir", "")
                PG5User = LogFileModule.ReadIniFile(sUserKeyFile, "User", "UserName", "")
            End If
        Catch ex As Exception
        End Try

    End Sub
    '
    ' get PG5 directory based on the parameter on the startupsettings
    '
    Private Function getPG5Folder(sInput As String) As String
        ' Maps the PG5= argument to a folder name. The text after 'PG5=' must be numeric and the
        ' whole argument at least nine characters, otherwise 'PG5_21' is kept. Below 22000 the
        ' first two digits form 'PG5_xx', so PG5=21300 gives 'PG5_21'. From 22000 the first three
        ' digits form 'PG5 Vx.y.zxx', so PG5=23100 gives 'PG5 V2.3.1xx'. An exception also returns
        ' 'PG5_21'.
        Try
            Dim sFolder As String = "PG5_21"
            Dim iVersion As Integer
            Dim sVersion As String

            If sInput.Length >= 9 Then
                sVersion = sInput.Substring(4)
                If IsNumeric(sVersion) Then
                    iVersion = CInt(sVersion)
                    If iVersion < 22000 Then
                        If sVersion.Length < 2 Then
                            sFolder = "PG5_20"
                        Else
                            sFolder = "PG5_" & sVersion.Substring(0, 2)
                        End If
                    Else
                        If sVersion.Length < 3 Then
                            sFolder = "PG5 V2.2.1xx"
                        Else
                            sFolder = "PG5 V" & sVersion.Substring(0, 1) & "." & sVersion.Substring(1, 1) & "." & sVersion.Substring(2, 1) & "xx"
                        End If
                    End If
                End If
            End If
            getPG5Folder = sFolder
        Catch ex As Exception
            getPG5Folder = "PG5_21"
        End Try
    End Function
    '
    ' get iPG5 PG5 Version value from parameter on the startupsettings
    '
    Private Function getiPG5Vers(sInput As String) As Integer
        ' Same length and numeric rules as getPG5Folder; any other input returns 0, which setFiles
        ' treats as the first folder layout.
        Try
            Dim iVersion As Integer = 0
            Dim sVersion As String

            If sInput.Length >= 9 Then
                sVersion = sInput.Substring(4)
                If IsNumeric(sVersion) Then
                    iVersion = CInt(sVersion)
                End If
            End If
            getiPG5Vers = iVersion
        Catch ex As Exception
            getiPG5Vers = 0
        End Try
    End Function
    '
    ' get sPG5 PG5 Version value from parameter on the startupsettings
    '
    Private Function getsPG5Vers(ByVal sInput As String) As String
        ' Splits the number with integer arithmetic: 22150 \ 10000 = 2, (22150 \ 1000) Mod 10 = 2
        ' and 22150 Mod 1000 = 150, giving '2.2.150'. Val yields 0 for non-numeric text, giving
        ' '0.0.000', and inputs shorter than nine characters give ''.
        Try
            Dim sVersion As String
            Dim iVersion As Integer
            Dim iMajor, iMinor, iPoint As Integer
            Dim spVers As String = ""

            If sInput.Length >= 9 Then
                sVersion = sInput.Substring(4)
                iVersion = Val(sVersion)
                iPoint = iVersion Mod 1000
                iMajor = iVersion \ 10000
                iMinor = (iVersion \ 1000) Mod 10
                spVers = iMajor & "." & iMinor & "." & iPoint.ToString("D3")
            End If
            getsPG5Vers = spVers
        Catch ex As Exception
            getsPG5Vers = ""
        End Try
    End Function

    '
    ' Process the menu item "New Scanner" (replaced by open scanner stuff)
    '
    Private Sub OpenScannerToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Uses slot 1 rather than the next free one, so it rebuilds the Scanner_1 section and
        ' shows it because openWindow is True.
        If ScannerNb < MaxScanner Then
            ScannerNb = 1
            ' Ceate a scanner Form
            If readScannerSettings(ScannerNb, "", True) Then
            End If
        End If

    End Sub
    '
    ' Process the menu item "New Scanner" (not used anymore)
    '
    Private Sub NewScannerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewScannerToolStripMenuItem.Click
    End Sub
    ' Process the menu item "New Simulator" (is not used anymore)
    '
    Private Sub NewSimulatorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSimulatorToolStripMenuItem.Click
    End Sub
    ' Process the menu item "Cascade"
    '
    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CascadeToolStripMenuItem.Click
        ' The chosen layout is stored so rewriteSettings writes it as the Layout key and the next
        ' load applies it again; the two tile handlers below follow the same pattern.
        Me.LayoutMdi(MdiLayout.Cascade)
        LayoutType = MdiLayout.Cascade
    End Sub
    ' Process the menu item "Tile Verticale"
    '
    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileVerticalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
        LayoutType = MdiLayout.TileVertical
    End Sub
    ' Process the Menu item "Tile Horizontale"
    '
    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
        LayoutType = MdiLayout.TileHorizontal
    End Sub
    ' Process the menu item "close all windows"
    '
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllToolStripMenuItem.Click
        ' MdiChildren returns a new array on each call, so closing forms while looping over it
        ' does not disturb the iteration.
        Dim ChildForm As System.Windows.Forms.Form
        ' Use the For Each...Next construct to loop through each of the child forms.
        For Each ChildForm In Me.MdiChildren
            ' Use the Close method inside the loop to close the current form.
            ChildForm.Close()
        Next ChildForm
        ' Only the scanner counter is reset here; ViewerNb and SimulatorNb keep their values.
        ScannerNb = 0
    End Sub
    ' Process the menu Item "Arange Icon"
    '
    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    '
    ' read base settings file (once implemented, the main form was resized after it)
    '
    Private Function ReadBaseSettings() As Boolean
        ' Returns True both when it reads an existing base file and when it writes a fresh one,
        ' and False only on an exception; either way the geometry fields are set before
        ' ApplyWindowPosition runs.
        Try
            Dim iFile As Integer
            Dim sTmp As String
            Dim sParts() As String

            If File.Exists(BaseSettingsFile) Then
                sTmp = LogFileModule.ReadIniFile(BaseSettingsFile, "NG-MScan", "WindowLocation", "100, 100")
                ' The value is split on the comma and each part parsed with Val, which skips the
                ' space, so '100, 100' gives 100 and 100. Three characters or fewer fall back to
                ' 100,100; a longer value without exactly one comma leaves the fields at 0, which
                ' ApplyWindowPosition answers by centering.
                If sTmp.Length > 3 Then
                    sParts = sTmp.Split(",")
                    If sParts.Length = 2 Then
                        LocationX = Val(sParts(0))
                        LocationY = Val(sParts(1))
                    End If
                Else
                    LocationX = 100
                    LocationY = 100
                End If
                sTmp = LogFileModule.ReadIniFile(BaseSettingsFile, "NG-MScan", "WindowSize", "")
                ' An empty or short size keeps the form's current size.
                If sTmp.Length > 3 Then
                    sParts = sTmp.Split(",")
                    If sParts.Length = 2 Then
                        SizeX = Val(sParts(0))
                        SizeY = Val(sParts(1))
                    End If
                Else
                    SizeX = Me.Size.Width
                    SizeY = Me.Size.Height
                End If

                ' Keys are zero-padded by D2 (File01, File02 and so on), the same names
                ' WriteLastOpenFile writes.
                For iFile = 1 To RECENT_FILE_NBR
                    RecentFiles(iFile) = LogFileModule.ReadIniFile(BaseSettingsFile, "RecentFiles", "File" & iFile.ToString("D2"), "")
                Next iFile

                ReadBaseSettings = True
                Exit Function
            Else
                ' create empty settings file with some mandatory layout settings
                Call newLogEvent(LogTypes.INFO, "No BaseSettings file present, init To Default", "")
                ' With no base file, defaults are used and a skeleton file is written, because
                ' WriteWindowPosition and WriteLastOpenFile only update a file that already
                ' exists.
                SizeX = Me.Size.Width
                SizeY = Me.Size.Height
                LocationX = 100
                LocationY = 100
                Dim BaseSettings As StreamWriter
                ' Open settings file Scanner (appname = scanner name)
                BaseSettings = New StreamWriter(BaseSettingsFile, False, System.Text.Encoding.Default)
                BaseSettings.WriteLine(";;NG-MScan basic settings file")
                BaseSettings.WriteLine("[NG-MScan]")
                BaseSettings.WriteLine("WindowLocation=" & LocationX & ", " & LocationY & "")
                BaseSettings.WriteLine("WindowSize=" & SizeX & ", " & SizeY)
                BaseSettings.WriteLine("LastDataFile=")
                BaseSettings.WriteLine("[RecentFiles]")
                For iFile = 1 To RECENT_FILE_NBR
                    BaseSettings.WriteLine("File" & iFile.ToString("D2") & "=")
                Next iFile
                BaseSettings.WriteLine("")
                BaseSettings.Close()
                ReadBaseSettings = True
            End If

        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "ReadBaseSettings error: " & " " & ex.Message, "")
            ReadBaseSettings = False
        End Try
    End Function
    '
    ' write the window position into the base settings file
    '
    Private Sub WriteWindowPosition()
        Try
            ' Does nothing if the base file is missing. Values are written as 'x,y' without a
            ' space, which ReadBaseSettings parses the same way. A minimized window reports
            ' negative coordinates, which ApplyWindowPosition rejects at the next start by
            ' centering the form.
            If File.Exists(BaseSettingsFile) Then
                WriteIniFile(BaseSettingsFile, "NG-MScan", "WindowLocation", Me.Location.X & "," & Me.Location.Y)
                WriteIniFile(BaseSettingsFile, "NG-MScan", "WindowSize", Me.Size.Width & "," & Me.Size.Height)
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "WriteWindowPosition error: " & ex.Message, "")
        End Try
    End Sub
    '
    ' write last open file with enw one 
    '
    Friend Sub WriteLastOpenFile(sFileName As String, fileType As WindowType)
        Try
            ' LastDataFile is always updated. The recent list changes only for a path not already
            ' in it, compared as an exact string, and a listed file opened again is not moved to
            ' the top. Example: with slots A, B, C, opening D gives D, A, B, C, while opening B
            ' leaves A, B, C.
            If File.Exists(BaseSettingsFile) Then
                WriteIniFile(BaseSettingsFile, "NG-MScan", "LastDataFile", sFileName)
                'We had to manage the Recent file]
                ' Its mean first to insert the file and shift the other one +1. 

                ' Data file in recent list ...: not add
                If Not RecentFiles.ContainsValue(sFileName) Then
                    ' the daafile is not in the recent list => add
                    Call newLogEvent(LogTypes.INFO, "Adding file '" & sFileName & "' to recent file list", "")
                    AddRecentFile(sFileName)
                    ' update settings file
                    For iFile = 1 To RECENT_FILE_NBR
                        ' Every slot is rewritten after the shift so the base file matches
                        ' RecentFiles, then both recent menus are refreshed.
                        WriteIniFile(BaseSettingsFile, "RecentFiles", "File" & iFile.ToString("D2"), RecentFiles(iFile))
                    Next iFile
                    EnableOpenRecentMenus()
                Else
                    ' the daafile is already in the recent list => don't add second time
                    Call newLogEvent(LogTypes.INFO, "Not adding file '" & sFileName & "' to recent file list (already present)", "")
                End If
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "WriteLastOpenFile error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub AddRecentFile(sFileName As String)
        Try
            ' Shifts from the bottom up: each slot N takes N-1 down to slot 2, then slot 1
            ' receives the new path and the old last entry is dropped. Walking upward instead
            ' would copy slot 1 into every slot. With three slots A, B, C and new D, slot 3 gets
            ' B, slot 2 gets A and slot 1 gets D, giving D, A, B.
            For I As Integer = RECENT_FILE_NBR To 2 Step -1
                RecentFiles(I) = RecentFiles.Item(I - 1)
            Next
            RecentFiles.Item(1) = sFileName

        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "AddRecentFile error: " & ex.Message, "")
        End Try
    End Sub
    '
    ' read application settings file to get number and type of tools to run
    ' see rewriteSettings for settings file content
    '
    Private Function ReadSettings() As Boolean
        ' ReadFine tells frmMain_Load whether the counts came from a real file; it starts True and
        ' is cleared only in the default branch.
        Dim ReadFine As Boolean = True
        Dim FileThere As Boolean = False
        Try
            ' initialize vars
            FileThere = False
            ' The file counts only when it exists and is longer than zero bytes; an empty file is
            ' treated like a missing one.
            If File.Exists(SettingsFile) Then
                ' file exist, check if content 
                Dim SettingsF As FileInfo
                SettingsF = New FileInfo(SettingsFile)
                If SettingsF.Exists Then
                    If SettingsF.Length > 0 Then
                        FileThere = True
                    End If
                End If
            End If
            ' Counts, layout and folders come from the AppName section, while rewriteSettings
            ' writes them under the literal NG-MScan section, so both names have to agree for the
            ' values to round-trip. An empty SaveDir falls back to DataDir\ScannerFiles.
            If FileThere Then
                ' read from file if file was (succesfully) opened
                ScannerNb = Val(LogFileModule.ReadIniFile(SettingsFile, AppName, "Scanner", 0))
                ViewerNb = Val(LogFileModule.ReadIniFile(SettingsFile, AppName, "Viewer", 0))
                SimulatorNb = Val(LogFileModule.ReadIniFile(SettingsFile, AppName, "Simulator", 0))
                LayoutType = Val(LogFileModule.ReadIniFile(SettingsFile, AppName, "Layout", 0))
                SaveDir = LogFileModule.ReadIniFile(SettingsFile, AppName, "SaveDir", "")
                If SaveDir.Length = 0 Then
                    SaveDir = Path.Combine(DataDir, "ScannerFiles")
                End If
                ImportsDir = LogFileModule.ReadIniFile(SettingsFile, AppName, "ImportsDir", "")
                ImportsExt = Val(LogFileModule.ReadIniFile(SettingsFile, AppName, "ImportsExt", 1))
            Else
                ' File was not found:
                ScannerNb = 1
                ' Defaults are one scanner, no viewer or simulator and cascade layout; ImportsDir
                ' and ImportsExt keep their earlier values.
                ViewerNb = 0
                SimulatorNb = 0
                LayoutType = MdiLayout.Cascade
                SaveDir = Path.Combine(DataDir, "ScannerFiles")
                ReadFine = False
            End If

            ' Created on both paths because the open dialog starts in SaveDir.
            If Not Directory.Exists(SaveDir) Then
                Directory.CreateDirectory(SaveDir)
            End If

            ' only one scanner for the moment
            If ScannerNb > MaxScanner Then ScannerNb = MaxScanner
            ' Only upper limits are enforced: with MaxViewer 4, Viewer=7 becomes 4 and the windows
            ' beyond the limit are not rebuilt.
            If ViewerNb > MaxViewer Then ViewerNb = MaxViewer
            If SimulatorNb > MaxSimulator Then SimulatorNb = MaxSimulator

            ReadSettings = ReadFine
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "ReadSettings error: " & ex.Message, "")
            ReadSettings = False
        End Try
    End Function
    '
    ' Get settings and open a scanner window (can be interactive).
    '
    Private Function readScannerSettings(ByVal scanNum As Integer, ByVal sFile As String, Optional ByVal openWindow As Boolean = False) As Boolean
        ' Builds one MBus_Scanner record for slot scanNum and, when it is to be shown, hosts it in
        ' a new tab. Returns True even when no window is created, and False only after an
        ' exception, which is also shown in a message box.
        Dim ReadScan As MBus_Scanner
        Dim FileThere As Boolean
        Try
            ReadScan = New MBus_Scanner
            ' Section names come from the slot number: slot 2 reads Scanner_2 for port and scan
            ' keys and Gateway_2 for the PG5 keys.
            With ReadScan
                .WinType = WindowType.Scanner
                .Name = "Scanner_" & scanNum
                .GatewayName = "Gateway_" & scanNum
                .ScanAdd = ""       ' Only used when importing a file with Scan adress
                .ImportTelegram = "" ' Only used when importing telegrams 
                .Views = "111"

                ' FileThere uses the same non-empty rule as ReadSettings and is checked again here
                ' because this function also runs when no settings were read.
                If File.Exists(SettingsFile) Then
                    Dim SettingsF As FileInfo
                    SettingsF = New FileInfo(SettingsFile)
                    If SettingsF.Length > 0 Then FileThere = True
                End If

                ' sFile is the data file shown in the window; a path that does not exist,
                ' including the empty string passed at load, leaves File empty.
                If File.Exists(sFile) Then
                    .File = sFile
                Else
                    .File = ""
                End If

                If FileThere Then
                    ' Reading from the file always makes the window visible.
                    .Window.Visible = 1
                    .Window.Activated = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowActivated", 1))
                    .Window.State = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowState", 0))


                    .ConnectionType = CInt(Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "ConnectionType", 5)))
                    ' read (general) port settings
                    .Port.COM = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "COM", 1))
                    .Port.Name = "COM" & .Port.COM
                    .Port.Baudrate = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Baudrate", 2400))
                    ' Baudrates under 300, including the 0 that Val returns for text, fall back to
                    ' 2400.
                    If .Port.Baudrate < 300 Then .Port.Baudrate = 2400
                    ' Any non-zero value turns DLMS_ComPort on.
                    .Port.bDLMS = (Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "DLMS_ComPort", 0)) <> 0)
                    .Port.Timeout = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Timeout", 1))
                    .Port.Repetition = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Repetition", 1))
                    ' read Scanner settings
                    .SNDNKE = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "SND_NKE", 0))
                    .TelInterval = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "TelInterval", 250))
                    .GetAll = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "GetAll", 0))
                    .ShowAll = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "ShowAll", 1))
                    .ReadAdd = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "ReadAdd", 1))
                    .DLMSRequests = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "DLMS_Requests", 0))  ' 0=Default Scan (old), 2=Readout(ref-meter-bug in C/R1), 3=Get-Only (Qivicon)
                    .SendCFieldStartValue53 = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "SendCFieldStartValue53", 0))
                    ' read gateway settings
                    .PG5.Timeout = Val(LogFileModule.ReadIniFile(SettingsFile, .GatewayName, "Timeout", 2))
                    .PG5.Repetition = Val(LogFileModule.ReadIniFile(SettingsFile, .GatewayName, "Repetition", 1))
                    .PG5.KeepAlive = Val(LogFileModule.ReadIniFile(SettingsFile, .GatewayName, "KeepAlive", 1))
                Else
                    ' File was not found:
                    .Window.Visible = 1
                    ' Without a settings file the connection type follows PG5AddOn, and the window
                    ' stays hidden unless openWindow is True.
                    .Window.Activated = False
                    .Window.State = FormWindowState.Normal
                    If PG5AddOn Then
                        .ConnectionType = ConnectionType.PG5
                    Else
                        .ConnectionType = ConnectionType.COM
                    End If
                    .Port.COM = 1
                    .Port.Name = "COM" & .Port.COM
                    .Port.Baudrate = 2400
                    .Port.bDLMS = False
                    .Port.Timeout = 3
                    .Port.Repetition = 3
                    .PG5.Timeout = 1500
                    .PG5.Repetition = 1
                    .PG5.KeepAlive = False
                    .SNDNKE = 0
                    .TelInterval = 250
                    .GetAll = 0
                    .ShowAll = 1
                    .ReadAdd = 1
                    .DLMSRequests = 0
                    .SendCFieldStartValue53 = 0
                    If openWindow Then
                        .Window.Visible = 1
                        .Window.Activated = 1
                    Else
                        .Window.Visible = 0
                        .Window.Activated = False
                    End If
                End If

                ' some post readings checks and tweaks
                Gateway.Enabled = PG5AddOn
                ' Just above, the shared Gateway is switched on or off by PG5AddOn on every
                ' scanner read, which is why frmMain_Load creates it before the first read.
                ' PG5.Vers takes the number in PG5MainVers, so '22' gives 22 and an empty string
                ' gives 0.
                .PG5.Vers = Val(PG5MainVers)

                .Port.isOpen = False
                .DebugFile = LogFileName

                ' openWindow overrides whatever was read, so menu and file-open paths always get a
                ' visible window.
                If openWindow Then
                    .Window.Visible = 1
                    .Window.Activated = 1
                End If

                ' Only shown scanners are stored in Scanners(scanNum). The tab is added and
                ' selected first so page iTabPages - 1 can host the form. The form receives
                ' ScannerNb, the current count, rather than scanNum.
                If .Window.Visible <> 0 Then
                    ' store in array 
                    Scanners(scanNum) = ReadScan
                    ' Add to tabcontrol:
                    Me.tbcMain.TabPages.Add(.Name)
                    iTabPages = iTabPages + 1
                    tbcMain.SelectedIndex = (tbcMain.TabPages.Count - 1)
                    Dim childForm As New frmScanner(ReadScan, ScannerNb, iTabPages - 1)
                    childForm.FormBorderStyle = FormBorderStyle.None
                    ' TopLevel must be False before Parent is set, because a top-level form cannot
                    ' be placed inside another control; FromHandle on the page's handle returns
                    ' the page itself.
                    childForm.TopLevel = False
                    childForm.Parent = Control.FromHandle(tbcMain.TabPages.Item(iTabPages - 1).Handle)
                    childForm.Dock = DockStyle.Fill    ' set to fill parent (tab container)
                    childForm.Show()
                    ' disable menu item new scanner
                    Me.NewScannerToolStripMenuItem.Enabled = False
                Else
                    ' The New Scanner item is disabled once a scanner is shown and enabled when
                    ' none is shown; closeChildren enables it again when the count reaches zero.
                    Me.NewScannerToolStripMenuItem.Enabled = True
                End If
            End With
            readScannerSettings = True
        Catch ex As Exception
            MsgBox("ReadScannerSettings Function Failed : " & ex.Message)
            readScannerSettings = False
        End Try
    End Function
    '
    ' Get settings and open a reader/viewer window 
    '
    Private Function readReaderSettings(ByVal readNum As Integer, ByVal sFile As String, Optional ByVal openWindow As Boolean = False) As Boolean
        Dim ReadReader As MBus_Scanner
        Dim DefWinPos() As String
        ' Viewers are always shown, since Window.Visible is set to 1 unconditionally. When sFile
        ' is empty, the File key of the Reader_n section supplies the path. A non-empty name that
        ' does not exist, as mnuNewViewer passes, leaves File empty without consulting the
        ' settings.
        Try
            ReadReader = New MBus_Scanner
            With ReadReader
                .WinType = WindowType.Viewer
                .Name = "Reader_" & readNum
                .ScanAdd = ""
                .ImportTelegram = ""
                If sFile.Length = 0 Then
                    sFile = LogFileModule.ReadIniFile(SettingsFile, .Name, "File", "")
                End If
                If File.Exists(sFile) Then
                    .File = sFile
                Else
                    .File = ""
                End If
                .Window.Visible = 1
                .Window.Activated = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowActivated", 0))
                .Window.State = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowState", 0))
                ' Location and size are read as 'x,y' and converted implicitly to integers. A
                ' malformed value throws inside the inner Try and is ignored, keeping whatever
                ' Window already held. Missing keys give 0,0 and 750,450.
                DefWinPos = LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowLocation", "0,0").Split(",")
                Try
                    .Window.Location = New Point(DefWinPos(0), DefWinPos(1))
                Catch ex As Exception
                End Try
                DefWinPos = LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowSize", "750,450").Split(",")
                Try
                    .Window.Size = New Size(DefWinPos(0), DefWinPos(1))
                Catch ex As Exception
                End Try
                .Port.isOpen = False
                .DebugFile = LogFileName

                If openWindow Then
                    .Window.Visible = 1
                    .Window.Activated = 1
                End If

                ' Viewers are hosted in frmScanner as well, which is why Save, Save As and the
                ' closing prompt treat them like scanners.
                If .Window.Visible <> 0 Then
                    ' store in array 
                    Viewers(readNum) = ReadReader
                    ' Add to tabcontrol:
                    Me.tbcMain.TabPages.Add(.Name)
                    iTabPages = iTabPages + 1
                    tbcMain.SelectedIndex = (tbcMain.TabPages.Count - 1)
                    Dim childForm As New frmScanner(ReadReader, ScannerNb, iTabPages - 1)
                    childForm.FormBorderStyle = FormBorderStyle.None
                    childForm.TopLevel = False
                    childForm.Parent = Control.FromHandle(tbcMain.TabPages.Item(iTabPages - 1).Handle)
                    childForm.Dock = DockStyle.Fill    ' set to fill parent (tab container)
                    childForm.Show()
                End If
            End With
            readReaderSettings = True
        Catch ex As Exception
            ' Unlike the scanner and simulator readers, a failure here is neither logged nor
            ' shown.
            readReaderSettings = False
        End Try
    End Function
    '
    ' Get settings and open a simulator window 
    '
    Private Function readSimulatorSettings(ByVal simuNum As Integer, ByVal sFile As String, Optional ByVal openWindow As Boolean = False) As Boolean
        Dim ReadSimu As MBus_Scanner
        Dim DefWinPos() As String
        ' Same pattern as readReaderSettings, with serial port keys added; the simulator form
        ' takes only the record and its tab index. A missing ConnectionType gives 0, and Timeout
        ' and Repetition default to 3.
        Try
            ReadSimu = New MBus_Scanner
            With ReadSimu
                .Name = "Simulator_" & simuNum
                .WinType = WindowType.Simulator
                If sFile.Length = 0 Then
                    sFile = LogFileModule.ReadIniFile(SettingsFile, .Name, "File", "")
                End If
                If File.Exists(sFile) Then
                    .File = sFile
                Else
                    .File = ""
                End If
                .Window.Visible = 1
                .Window.Activated = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowActivated", 0))
                DefWinPos = LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowLocation", "0,0").Split(",")
                Try
                    .Window.Location = New Point(DefWinPos(0), DefWinPos(1))
                Catch ex As Exception
                End Try
                DefWinPos = LogFileModule.ReadIniFile(SettingsFile, .Name, "WindowSize", "750,450").Split(",")
                Try
                    .Window.Size = New Size(DefWinPos(0), DefWinPos(1))
                Catch ex As Exception
                End Try

                .ConnectionType = CInt(Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "ConnectionType", 0)))
                .Port.COM = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "COM", 1))
                .Port.Name = "COM" & .Port.COM
                .Port.Baudrate = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Baudrate", 2400))
                .Port.Timeout = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Timeout", 3))
                .Port.Repetition = Val(LogFileModule.ReadIniFile(SettingsFile, .Name, "Repetition", 3))

                .Port.isOpen = False
                .DebugFile = LogFileName

                If openWindow Then
                    .Window.Visible = 1
                    .Window.Activated = 1
                End If

                ' Every simulator reaches here with Visible 1, so each call adds a tab and
                ' replaces Simulators(simuNum).
                If .Window.Visible <> 0 Then
                    ' store in array and open
                    Simulators(simuNum) = ReadSimu
                    ' Add to tabcontrol:
                    Me.tbcMain.TabPages.Add(.Name)
                    iTabPages = iTabPages + 1
                    tbcMain.SelectedIndex = (tbcMain.TabPages.Count - 1)
                    Dim childForm As New frmSimulator(ReadSimu, iTabPages - 1)
                    childForm.FormBorderStyle = FormBorderStyle.None
                    childForm.TopLevel = False
                    childForm.Parent = Control.FromHandle(tbcMain.TabPages.Item(iTabPages - 1).Handle)
                    childForm.Dock = DockStyle.Fill    ' set to fill parent (tab container)
                    childForm.Show()
                End If
            End With
            readSimulatorSettings = True
        Catch ex As Exception
            MsgBox("Simulator reading Error : " & ex.Message)
            readSimulatorSettings = False
        End Try
    End Function


    Friend Sub updateScanner(scanNum)
    End Sub

    '
    ' rewriting the application settings
    '
    Private Sub rewriteSettings()
        ' Rewrites the whole settings file from memory: first the NG-MScan section with layout,
        ' counts and folders, then one section per scanner with its Gateway_n section, per
        ' simulator and per viewer, for slots 1 up to each count.
        Try
            ' Append False truncates the file, so any section not written here is lost; the Using
            ' block must end before WriteIniFile edits the same file below.
            Using ApplSettings As New StreamWriter(SettingsFile, False)
            ' write NG-MScan section with layout data
            ApplSettings.WriteLine("[NG-MScan]")
            ApplSettings.WriteLine("Layout=" & LayoutType)
            ApplSettings.WriteLine("Scanner=" & ScannerNb)
            ApplSettings.WriteLine("Viewer=" & ViewerNb)
            ApplSettings.WriteLine("Simulator=" & SimulatorNb)
            ApplSettings.WriteLine("SaveDir=" & SaveDir)
            ApplSettings.WriteLine("ImportsDir=" & ImportsDir)
            ApplSettings.WriteLine("ImportsExt=" & ImportsExt)
            ApplSettings.WriteLine("")

            ' write settings for scanner
            For I = 1 To ScannerNb
                ' Name.Length acts as a Boolean: any non-zero length writes the section and an
                ' empty name skips it. Every slot up to the count must hold a record, or the
                ' lookup throws, the catch logs it and the file keeps only what was written so
                ' far.
                If Scanners(I).Name.Length Then
                    ApplSettings.WriteLine("[" & Scanners(I).Name & "]")
                    ' Every written section says WindowVisible=1. Scanners get no WindowActivated
                    ' or WindowState line, so readScannerSettings falls back to 1 and 0 for them.
                    ApplSettings.WriteLine("WindowVisible=1")
                    ApplSettings.WriteLine("File=" & Scanners(I).File)
                    ApplSettings.WriteLine("ConnectionType=" & CInt(Scanners(I).ConnectionType))
                    ' write (general) port settings
                    ApplSettings.WriteLine("COM=" & Scanners(I).Port.COM)
                    ApplSettings.WriteLine("Baudrate=" & Scanners(I).Port.Baudrate)
                    If Scanners(I).Port.bDLMS Then
                        ApplSettings.WriteLine("DLMS_ComPort=1")
                    Else
                        ApplSettings.WriteLine("DLMS_ComPort=0")
                    End If

                    ApplSettings.WriteLine("DLMS_Requests=" & Scanners(I).DLMSRequests)
                    ApplSettings.WriteLine("SendCFieldStartValue53=" & Scanners(I).SendCFieldStartValue53)
                    ApplSettings.WriteLine("Timeout=" & Scanners(I).Port.Timeout)
                    ApplSettings.WriteLine("Repetition=" & Scanners(I).Port.Repetition)
                    ' write Scanner settings
                    ApplSettings.WriteLine("SND_NKE=" & Scanners(I).SNDNKE)
                    ApplSettings.WriteLine("TelInterval=" & Scanners(I).TelInterval)
                    ApplSettings.WriteLine("GetAll=" & Scanners(I).GetAll)
                    ApplSettings.WriteLine("ShowAll=" & Scanners(I).ShowAll)
                    ApplSettings.WriteLine("ReadAdd=" & Scanners(I).ReadAdd)
                    ApplSettings.WriteLine("")
                    ' This section holds the PG5 values that readScannerSettings reads back
                    ' through GatewayName.
                    ApplSettings.WriteLine("[" & Scanners(I).GatewayName & "]")
                    ApplSettings.WriteLine("PG5=" & Scanners(I).PG5.Vers)
                    ApplSettings.WriteLine("Timeout=" & Scanners(I).PG5.Timeout)
                    ApplSettings.WriteLine("Repetition=" & Scanners(I).PG5.Repetition)
                    ApplSettings.WriteLine("KeepAlive=" & Scanners(I).PG5.KeepAlive)
                    ApplSettings.WriteLine("")
                End If
            Next
            ' write settings for simulator
            For I = 1 To SimulatorNb
                If Simulators(I).Name.Length Then
                    ApplSettings.WriteLine("[" & Simulators(I).Name & "]")
                    ApplSettings.WriteLine("WindowVisible=1")
                    ApplSettings.WriteLine("WindowActivated=0")
                    ApplSettings.WriteLine("File=" & Simulators(I).File)
                    ApplSettings.WriteLine("COM=" & Simulators(I).Port.COM)
                    ApplSettings.WriteLine("Baudrate=" & Simulators(I).Port.Baudrate)
                    ApplSettings.WriteLine("Timeout=" & Simulators(I).Port.Timeout)
                    ApplSettings.WriteLine("Repetition=" & Simulators(I).Port.Repetition)
                    ApplSettings.WriteLine("")
                End If
            Next
            ' write settings for viewer
            For I = 1 To ViewerNb
                If Viewers(I).Name.Length Then
                    ApplSettings.WriteLine("[" & Viewers(I).Name & "]")
                    ApplSettings.WriteLine("WindowVisible=1")
                    ApplSettings.WriteLine("WindowActivated=0")
                    ApplSettings.WriteLine("File=" & Viewers(I).File)
                    ApplSettings.WriteLine("")
                End If
            Next
            End Using

            ' write window state
            Dim childName As String
            ' After the file is closed, WriteIniFile marks each MDI child visible under its form
            ' name and marks the active child activated.
            For I = 0 To MdiChildren.Length - 1
                childName = MdiChildren(I).Name
                WriteIniFile(SettingsFile, childName, "WindowVisible", 1)
                If ActiveMdiChild.Name = childName Then
                    WriteIniFile(SettingsFile, childName, "WindowActivated", 1)
                End If
            Next


        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "rewriteSettings error: " & ex.Message, "")

        End Try
    End Sub

    '
    ' Process the menu item "Exit"
    '
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Settings are written before any window closes so the counts and sections describe the
        ' windows still open. Children close in reverse index order, then Application.Exit raises
        ' FormClosing on this form, which saves the geometry and prompts for scanner files; if it
        ' cancels because a scan is running, the application stays open. Exceptions are dropped
        ' silently.
        Try
            Dim X As Integer
            ' Close all child forms of the parent.
            ' get and write the settings and close all MDI Childs
            Call rewriteSettings()
            ' close al the windows
            For X = MdiChildren.Length - 1 To 0 Step -1
                MdiChildren(X).Close()
            Next
            Application.Exit()
        Catch ex As Exception
        End Try
    End Sub
    ' Process the menu item "open a telegram file as scanner"
    Private Sub OpenAsScannerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenAsScannerToolStripMenuItem.Click
        Call openScannedFile(WindowType.Scanner)
    End Sub

    Private Sub OpenAsReaderToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenAsReaderToolStripMenuItem.Click
        Call openScannedFile(WindowType.Viewer)
    End Sub
    Private Sub OpenAsSimulatorToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenAsSimulatorToolStripMenuItem.Click
        Call openScannedFile(WindowType.Simulator)
    End Sub
    '
    ' open a simulator with a scanned/saved file
    '
    Private Sub openScannedFile(fileType As WindowType)
        ' iNB holds the limit for the chosen type and appears in the message; the scanner case
        ' keeps the initial MaxScanner. Configurator passes without a limit check and reaches
        ' readDataFile, which takes no action for it.
        Dim iNB As Integer = MaxScanner
        ' check if we can still open a new scanner with a file
        Select Case fileType
            Case WindowType.Scanner
                If ScannerNb >= iNB Then
                    MsgBox("You cannot open a new Scanner : Max Scanner = " & iNB, vbCritical)
                    Return
                End If
            Case WindowType.Viewer
                iNB = MaxViewer
                If ViewerNb >= iNB Then
                    MsgBox("You cannot open a new Viewer : Max Viewer = " & iNB, vbCritical)
                    Return
                End If
            Case WindowType.Simulator
                iNB = MaxSimulator
                If SimulatorNb >= iNB Then
                    MsgBox("You cannot open a new Simulator : Max Simulator = " & iNB, vbCritical)
                    Return
                End If
            Case WindowType.Configurator
            Case Else
                MsgBox("Unknown fileType : " & fileType, vbCritical)
                Return
        End Select

        Try
            ' The dialog starts in SaveDir, filters on DataFileExt with an all-files fallback and
            ' requires an existing file. Cancel leaves everything unchanged, and exceptions are
            ' dropped without a log entry.
            Dim OpenFileDialog1 As New OpenFileDialog
            OpenFileDialog1.Title = "Read M-Bus Belrarex File"
            OpenFileDialog1.FileName = "" ' initialize with empty filename
            OpenFileDialog1.ValidateNames = True
            OpenFileDialog1.InitialDirectory = SaveDir
            OpenFileDialog1.DefaultExt = DataFileExt
            OpenFileDialog1.Filter = "NG-MScan Data File (*." & DataFileExt & ") |*." & DataFileExt & "|All Files (*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.CheckFileExists = True
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Return

            Call readDataFile(OpenFileDialog1.FileName, fileType)
        Catch ex As Exception
        End Try

    End Sub
    '
    ' open a scan/simulator file type
    '
    Private Sub readDataFile(sFileName As String, winTyp As WindowType)
        Dim sApp As String

        ' Called from the open dialog, the recent menus and the command-line data file; callers
        ' enforce the window limits. This method only checks that the file exists and that its
        ' Application section's Name value begins with ProductName, so ProductName followed by a
        ' version passes while an empty or different value is rejected.
        Try
            If Not File.Exists(sFileName) Then
                MsgBox("The selected file don't exists !", vbCritical)
                Return
            End If
            sApp = LogFileModule.ReadIniFile(sFileName, "Application", "Name", "")
            If Not sApp.StartsWith(Application.ProductName) Then
                MsgBox("The selected file was not created by " & Application.ProductName & " application", vbCritical)
                Return
            End If

            ' Scanners and viewers take the next slot by raising their counter before the window
            ' is built, and the file is then recorded for the recent list; simulators always use
            ' slot 1.
            Select Case winTyp
                Case WindowType.Scanner
                    ScannerNb = ScannerNb + 1
                    Call readScannerSettings(ScannerNb, sFileName, True)
                    Call WriteLastOpenFile(sFileName, WindowType.Scanner)
                Case WindowType.Viewer
                    ViewerNb = ViewerNb + 1
                    Call readReaderSettings(ViewerNb, sFileName, True)
                    Call WriteLastOpenFile(sFileName, WindowType.Viewer)
                Case WindowType.Simulator
                    SimulatorNb = 1
                    Call readSimulatorSettings(SimulatorNb, sFileName, True)
                    Call WriteLastOpenFile(sFileName, WindowType.Simulator)
                Case WindowType.Configurator
            End Select
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "readDataFile error: " & ex.Message, "")
        End Try

    End Sub
    '
    ' Close all interactive child windows
    '
    Friend Sub closeChildren(winTyp As WindowType)
        ' Lowers the counter for the given type without going below zero. When no scanner or no
        ' simulator remains, the matching New menu item is enabled again; viewer counts change
        ' without touching a menu item.
        Try
            Select Case winTyp
                Case WindowType.Scanner
                    If ScannerNb > 0 Then ScannerNb = ScannerNb - 1
                    If ScannerNb = 0 Then
                        Me.NewScannerToolStripMenuItem.Enabled = True
                    End If
                Case WindowType.Viewer
                    If ViewerNb > 0 Then ViewerNb = ViewerNb - 1
                Case WindowType.Simulator
                    If SimulatorNb > 0 Then SimulatorNb = SimulatorNb - 1
                    If SimulatorNb = 0 Then
                        Me.NewSimulatorToolStripMenuItem.Enabled = True
                    End If
                Case WindowType.Configurator
            End Select
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "closeChildren error: " & ex.Message, "")
        End Try
    End Sub
    '
    ' Process the menu item "About" (show about box)
    '
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            ' About_Box is recreated when it is Nothing or disposed; showing, raising to top level
            ' and activating then go through the frmAboutBox default instance.
            If IsNothing(About_Box) Then
                About_Box = New frmAboutBox
            ElseIf About_Box.IsDisposed() Then
                About_Box = New frmAboutBox
            End If
            frmAboutBox.Show()
            frmAboutBox.TopLevel = True
            frmAboutBox.Activate()
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "AboutToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub


    Private Sub NewViewerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NewViewerToolStripMenuItem.Click

    End Sub

    Private Sub AppMain_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
    End Sub
    Private Sub IndexToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles IndexToolStripMenuItem.Click
        Try
            ' Opens the compiled help file named after the assembly; failures are logged.
            Help.ShowHelp(Me, My.Application.Info.AssemblyName & ".chm")
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "IndexToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub mnuNewScanner_Click(sender As System.Object, e As System.EventArgs) Handles mnuNewScanner.Click
        Try

            ' Builds a scanner from fixed defaults instead of the settings file: no COM port, 2400
            ' baud, port timeout 2 and PG5 timeout 1500. The counter is raised first so Scanner_n
            ' and Gateway_n use the new number, while the record is stored in slot 1.
            If ScannerNb < MaxScanner Then
                ScannerNb = ScannerNb + 1
                ' Ceate a scanner Form
                Dim NewScan As MBus_Scanner = New MBus_Scanner
                With NewScan
                    .WinType = WindowType.Scanner
                    .Name = "Scanner_" & ScannerNb
                    .GatewayName = "Gateway_" & ScannerNb
                    .File = ""      ' Empty use current setting file
                    .ImportTelegram = ""      ' Empty use current setting file
                    .Window.Visible = 1
                    .Port.COM = 0
                    .Port.Name = ""
                    .Port.Baudrate = 2400
                    .Port.Timeout = 2
                    .Port.Repetition = 3
                    .Port.bDLMS = False
                    .Port.isOpen = False
                    .PG5.Vers = 20
                    .PG5.Timeout = 1500
                    .PG5.Repetition = 1
                    .PG5.KeepAlive = 0
                    .PG5.AppsDir = ""
                    .DLMSRequests = 0
                    .SendCFieldStartValue53 = 0
                    .DebugFile = LogFileName
                    Scanners(1) = NewScan
                    ' Add to tabcontrol:
                    Me.tbcMain.TabPages.Add(.Name)
                    iTabPages = iTabPages + 1
                    tbcMain.SelectedIndex = (tbcMain.TabPages.Count - 1)
                    Dim childForm As New frmScanner(NewScan, ScannerNb, iTabPages - 1)
                    childForm.FormBorderStyle = FormBorderStyle.None
                    childForm.TopLevel = False
                    childForm.Parent = Control.FromHandle(tbcMain.TabPages.Item(iTabPages - 1).Handle)
                    childForm.Dock = DockStyle.Fill    ' set to fill parent (tab container)
                    childForm.Show()
                End With
            Else
                MsgBox("You cannot create a new Scanner Window !" & vbNewLine & _
                       "Max Scanner = " & MaxScanner, MsgBoxStyle.Exclamation, "New Scanner")
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "mnuNewScanner_Click error: " & ex.Message, "")
        Finally
            ' Finally runs even after a logged error, so the New Scanner item is disabled as soon
            ' as the count reaches MaxScanner.
            If ScannerNb >= MaxScanner Then
                Me.NewScannerToolStripMenuItem.Enabled = False
            End If
        End Try
    End Sub

    Private Sub RecentViewer01_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer01.Click
        Try
            ' The file is checked again on click because it may have been removed since the menu
            ' was last refreshed. The listed path opens as a viewer, and the recent order stays
            ' unchanged because WriteLastOpenFile finds it already present.
            If System.IO.File.Exists(RecentFiles(1)) Then
                Call readDataFile(RecentFiles(1), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer01_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer02_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer02.Click
        Try
            If System.IO.File.Exists(RecentFiles(2)) Then
                Call readDataFile(RecentFiles(2), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer02_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer03_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer03.Click
        Try
            If System.IO.File.Exists(RecentFiles(3)) Then
                Call readDataFile(RecentFiles(3), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer03_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer04_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer04.Click
        Try
            If System.IO.File.Exists(RecentFiles(4)) Then
                Call readDataFile(RecentFiles(4), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer04_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer05_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer05.Click
        Try
            If System.IO.File.Exists(RecentFiles(5)) Then
                Call readDataFile(RecentFiles(5), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer05_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer06_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer06.Click
        Try
            If System.IO.File.Exists(RecentFiles(6)) Then
                Call readDataFile(RecentFiles(6), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer06_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer07_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer07.Click
        Try
            If System.IO.File.Exists(RecentFiles(7)) Then
                Call readDataFile(RecentFiles(7), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer07_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer08_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer08.Click
        Try
            If System.IO.File.Exists(RecentFiles(8)) Then
                Call readDataFile(RecentFiles(8), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer08_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer09_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer09.Click
        Try
            If System.IO.File.Exists(RecentFiles(9)) Then
                Call readDataFile(RecentFiles(9), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer09_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentViewer10_Click(sender As System.Object, e As System.EventArgs) Handles RecentViewer10.Click
        Try
            If System.IO.File.Exists(RecentFiles(10)) Then
                Call readDataFile(RecentFiles(10), WindowType.Viewer)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentViewer10_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator01_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator01.Click
        Try
            ' Same as the viewer items, but opens through the simulator path, which always uses
            ' slot 1.
            If System.IO.File.Exists(RecentFiles(1)) Then
                Call readDataFile(RecentFiles(1), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator01_Click error: " & ex.Message, "")
        End Try
    End Sub
    Private Sub RecentAsSimulator02_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator02.Click
        Try
            If System.IO.File.Exists(RecentFiles(2)) Then
                Call readDataFile(RecentFiles(2), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator02_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator03_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator03.Click
        Try
            If System.IO.File.Exists(RecentFiles(3)) Then
                Call readDataFile(RecentFiles(3), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator03_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator04_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator04.Click
        Try
            If System.IO.File.Exists(RecentFiles(4)) Then
                Call readDataFile(RecentFiles(4), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator04_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator05_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator05.Click
        Try
            If System.IO.File.Exists(RecentFiles(5)) Then
                Call readDataFile(RecentFiles(5), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator05_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator06_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator06.Click
        Try
            If System.IO.File.Exists(RecentFiles(6)) Then
                Call readDataFile(RecentFiles(6), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator06_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator07_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator07.Click
        Try
            If System.IO.File.Exists(RecentFiles(7)) Then
                Call readDataFile(RecentFiles(7), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator07_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator08_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator08.Click
        Try
            If System.IO.File.Exists(RecentFiles(8)) Then
                Call readDataFile(RecentFiles(8), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator08_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator09_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator09.Click
        Try
            If System.IO.File.Exists(RecentFiles(9)) Then
                Call readDataFile(RecentFiles(9), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator09_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub RecentAsSimulator10_Click(sender As System.Object, e As System.EventArgs) Handles RecentAsSimulator10.Click
        Try
            If System.IO.File.Exists(RecentFiles(10)) Then
                Call readDataFile(RecentFiles(10), WindowType.Simulator)
            End If
        Catch ex As Exception
            Call LogFileModule.newLogEvent(LogTypes.EROR, "RecentAsSimulator10_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub mnuNewViewer_Click(sender As System.Object, e As System.EventArgs) Handles mnuNewViewer.Click
        Try
            If ViewerNb < MaxViewer Then
                ViewerNb = ViewerNb + 1
                ' The placeholder name is non-empty and does not exist, so readReaderSettings
                ' neither reads the File key nor sets a file; the viewer opens empty in slot
                ' ViewerNb.
                Call readReaderSettings(ViewerNb, "My new file" & ViewerNb, True)
            Else
                MsgBox("You cannot create a new Viewer Window !" & vbNewLine & _
                   "Max Viewer = " & MaxViewer, MsgBoxStyle.Exclamation, "New Viewer")
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "mnuNewViewer_Click error: " & ex.Message, "")
        Finally
            If ViewerNb >= MaxViewer Then
                Me.NewViewerToolStripMenuItem.Enabled = False
            End If
        End Try
    End Sub

    Private Sub mnuNewSimulator_Click(sender As System.Object, e As System.EventArgs) Handles mnuNewSimulator.Click
        Try
            ' Like mnuNewScanner, but the record is stored in Simulators at the new count, so
            ' Simulator_n and the slot agree; Finally disables the New Simulator item once the
            ' limit is reached.
            If SimulatorNb < MaxSimulator Then
                SimulatorNb = SimulatorNb + 1
                ' Create a simulator Form
                Dim NewSimu As MBus_Scanner = New MBus_Scanner
                Dim childForm As frmSimulator
                With NewSimu
                    .WinType = WindowType.Simulator
                    .Name = "Simulator_" & SimulatorNb
                    .File = ""      ' Empty use current setting file
                    .ImportTelegram = ""      ' Empty use current setting file
                    .Window.Visible = 1
                    .Port.COM = 0
                    .Port.Name = ""
                    .Port.Baudrate = 2400
                    .Port.Timeout = 2
                    .Port.Repetition = 3
                    .Port.isOpen = False
                    .PG5.Vers = 20
                    .PG5.Timeout = 1500
                    .PG5.Repetition = 1
                    .PG5.KeepAlive = 0
                    .PG5.AppsDir = ""
                    .DebugFile = LogFileName
                    Simulators(SimulatorNb) = NewSimu
                    ' Add to tabcontrol:
                    Me.tbcMain.TabPages.Add(.Name)
                    iTabPages = iTabPages + 1
                    tbcMain.SelectedIndex = (tbcMain.TabPages.Count - 1)
                    childForm = New frmSimulator(NewSimu, iTabPages - 1)
                    childForm.FormBorderStyle = FormBorderStyle.None
                    childForm.TopLevel = False
                    childForm.Parent = Control.FromHandle(tbcMain.TabPages.Item(iTabPages - 1).Handle)
                    childForm.Dock = DockStyle.Fill    ' set to fill parent (tab container)
                    childForm.Show()
                End With
            Else
                MsgBox("You cannot create a new Simulator Window !" & vbNewLine & _
                       "Max Simulator = " & MaxSimulator, MsgBoxStyle.Exclamation, "New Simulator")
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "mnuNewSimulator_Click error: " & ex.Message, "")
        Finally
            If SimulatorNb >= MaxSimulator Then
                Me.NewSimulatorToolStripMenuItem.Enabled = False
            End If
        End Try
    End Sub

    Private Sub mnuSave_Click(sender As System.Object, e As System.EventArgs) Handles mnuSave.Click
        Try
            Dim winTyp As String
            ' Dispatches on the runtime type name of the selected tab's first control, testing
            ' frmScanner first; viewers are frmScanner too and go through SaveScannerFile. With no
            ' selected tab the lookup throws and the error is logged.
            winTyp = tbcMain.SelectedTab.Controls.Item(0).GetType.ToString
            If winTyp.Contains("frmScanner") Then
                CType(tbcMain.SelectedTab.Controls.Item(0), frmScanner).SaveScannerFile(False)
            ElseIf winTyp.Contains("frmSimulator") Then
                CType(tbcMain.SelectedTab.Controls.Item(0), frmSimulator).SaveSimulatorFile(False)
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "mnuSave_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub mnuSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles mnuSaveAs.Click
        Try
            Dim winTyp As String
            ' Same dispatch as mnuSave, passing True instead of False to the same save methods.
            winTyp = tbcMain.SelectedTab.Controls.Item(0).GetType.ToString
            If winTyp.Contains("frmScanner") Then
                CType(tbcMain.SelectedTab.Controls.Item(0), frmScanner).SaveScannerFile(True)
            ElseIf winTyp.Contains("frmSimulator") Then
                CType(tbcMain.SelectedTab.Controls.Item(0), frmSimulator).SaveSimulatorFile(True)
            End If

        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "mnuSaveAs_Click error: " & ex.Message, "")
        End Try
    End Sub
End Class
