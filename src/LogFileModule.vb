' Writes timestamped, typed lines to a text log file and wraps the Win32 ANSI profile functions
' for reading and writing INI keys and sections. setLogFile must run before any newLogEvent,
' because it stores the log and backup paths and creates the single-count semaphore that lets only
' one writer in at a time. Each newLogEvent call opens, appends to and closes the file, and moves
' it to the backup path once it grows past the size limit. The INI helpers do not use the log
' state, and they turn exceptions into fixed return values.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Module LogFileModule

    Private LogFileName As String
    Private LogFileBack As String
    Private LogSemaphore As Semaphore
    ''' <summary>
    ''' Size limit in thousands of bytes. newLogEvent compares the file length with LogFileSize *
    ''' 1000, so with 1000 the file rotates once it exceeds 1,000,000 bytes.
    ''' </summary>
    Private LogFileSize As Integer = 1000 'KB

    ''' <summary>
    ''' LogType.ToString writes the member name into each line, so renaming a member changes the log
    ''' text.
    ''' </summary>
    Public Enum LogTypes
        SYST
        EROR
        WARN
        INFO
        COMM
        TRCE
    End Enum

    Public Sub setLogFile(logFile As String, logBack As String)

        LogFileName = logFile
        LogFileBack = logBack
        ' A semaphore with an initial and maximum count of 1 lets only one caller append at a
        ' time. Calling setLogFile again replaces it with a new one.
        LogSemaphore = New Semaphore(1, 1)

    End Sub

    Public Sub newLogEvent(ByVal LogType As LogTypes, ByVal LogText As String, Optional ByVal sTime As String = "")
        ' The wait happens before the Try, so the Finally only releases a slot this call holds.
        ' Any error inside the Try is swallowed and never reaches the caller.
        LogSemaphore.WaitOne()
        Dim NewFile As StreamWriter
        Dim FirstEvent As Boolean

        Try
            Dim Timestamp As String
            If sTime.Length = 0 Then
                Timestamp = Format(DateTime.Now, "dd.MM.yy HH:mm:ss.fff")
            Else
                Timestamp = sTime
            End If
            ' An empty path falls back to a fixed file name, resolved against the current
            ' directory.
            If LogFileName.Length = 0 Then LogFileName = "UnknownLogFile.txt"
            If File.Exists(LogFileName) Then
                Dim LogInfos As FileInfo
                LogInfos = New FileInfo(LogFileName)
                ' Rotation copies the current file over the backup and deletes it. FirstEvent then
                ' makes the new file start with a header, just as when no file existed.
                If LogInfos.Length > (LogFileSize * 1000) Then
                    LogInfos.CopyTo(LogFileBack, True)
                    LogInfos.Delete()
                    FirstEvent = True
                End If
            Else
                FirstEvent = True
            End If
            NewFile = New StreamWriter(LogFileName, True)
            Dim LogMsg As String = ""
            If FirstEvent Then
                NewFile.WriteLine("* * * * * * * * * * * * * * * * * * * *")
                NewFile.WriteLine("* Belrarex " & Application.ProductName & " version " & Application.ProductVersion & " Log File")
                NewFile.WriteLine("* * * * * * * * * * * * * * * * * * * *")
                ' An empty text on a first event writes only the header. Exit Try still runs the
                ' Finally, so the semaphore is released.
                If LogText.Length = 0 Then
                    NewFile.Close()
                    Exit Try
                End If
            End If
            LogMsg = Timestamp & " " & LogType.ToString & " " & LogText
            ' Each line break in the text gets 20 spaces after it, so continuation lines are
            ' indented under the timestamped line.
            LogMsg = LogMsg.Replace(vbCrLf, vbCrLf & "                    ")
            NewFile.WriteLine(LogMsg)
            NewFile.Close()
        Catch ex As Exception
        Finally
            Try
                If NewFile IsNot Nothing Then NewFile.Dispose()
                ' The release sits in its own Try, so a SemaphoreFullException, raised when the
                ' count is already at its maximum of 1, cannot escape the logger.
                LogSemaphore.Release()
            Catch lsex As SemaphoreFullException

            End Try
        End Try


    End Sub

#Region "IniFiles"
    'IniFile management (Declarations block)
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedBuffer As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lplFilename As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ' strIniFile : ini file name
    ' SectionName : section name of the key parameter
    ' KeyName : key parameter name
    ' sDefVlaue : default value if key is abscent
    Friend Function ReadIniFile(ByVal strIniFile As String, ByVal SectionName As String, ByVal KeyName As String, Optional ByVal sDefValue As String = "") As String
        Dim strBuf As IntPtr
        Dim StWritten As Integer
        ReadIniFile = ""
        Try
            ' 1024 null characters give GetPrivateProfileString a 1024-byte ANSI buffer, and the
            ' same size is passed as nSize. Both branches below free the buffer.
            strBuf = Marshal.StringToHGlobalAnsi(New String(vbNullChar, 1024))
            StWritten = GetPrivateProfileString(SectionName, KeyName, "", strBuf, 1024, strIniFile)
            ' A nonzero count means the key was found, and that many characters are copied out.
            ' Zero returns the default and, if the default is not empty, writes it into the file.
            ' For example, a missing key read with default "5" returns "5" and stores key=5 for
            ' later reads.
            If StWritten Then
                ReadIniFile = Marshal.PtrToStringAnsi(strBuf, StWritten)
                Marshal.FreeHGlobal(strBuf)
            Else
                Marshal.FreeHGlobal(strBuf)
                ReadIniFile = sDefValue
                If sDefValue.Length Then
                    WritePrivateProfileString(SectionName, KeyName, sDefValue, strIniFile)
                End If
            End If
        Catch ex As Exception
            ReadIniFile = ""
        End Try
    End Function

    ' strInifile : ini file name 
    ' strSection : section name of the key parameter
    ' strKey : key parameter name
    ' strValue : value to write
    Friend Function WriteIniFile(ByVal strIniFile As String, ByVal strSection As String, ByVal strKey As String, ByVal strValue As String) As Integer
        Try
            WriteIniFile = WritePrivateProfileString(strSection, strKey, strValue, strIniFile)
        Catch ex As Exception
            ' An exception from the call returns 1 instead of propagating.
            WriteIniFile = 1
        End Try
    End Function

    ' strInifile : ini file name
    ' strSection : section name of the key parameter
    Friend Function WriteIniSection(ByVal strIniFile As String, ByVal strSection As String, Optional ByVal strValue As String = "") As Integer
        Try
            ' The Win32 call replaces the section's existing entries with strValue. The function
            ' returns the API result, or 1 when the call throws.
            WriteIniSection = WritePrivateProfileSection(strSection, strValue, strIniFile)
        Catch ex As Exception
            WriteIniSection = 1
        End Try
    End Function
#End Region

End Module
