' Shared helpers for the whole program: the version string, a check for active visual styles,
' turning a second count into a duration string, encrypting and decrypting profile text with one
' fixed key, and central error handling. Callers catch an exception and pass Err.Number to
' ErrHandler. ErrHandler picks by number whether to show a message box, append to the error log,
' or only record ErrCode. ErrHandler and WriteToErrorLog call each other, and the check on
' fromWhere at the end of ErrHandler keeps a failing log write from looping. The log lives in
' sAppPAth, the folder of the running assembly.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings
Imports IvyEN.IvyEncrypt
Imports System.IO
Imports System.Environment
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Security

Module SPRCommon

    Friend appname As String = "SQL Pulse Rate"
    ''' <summary>
    ''' Built once, when the module is first used, as major.minor.build of the executing assembly's
    ''' file version, for example "2.1.340". The revision part is left out.
    ''' </summary>
    Friend mVersion As String = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart.ToString & "." & _
                          FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart.ToString & "." & _
                          FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart.ToString

    ''' <summary>
    ''' EncryptPwd and DecryptPwd both use this as the key, so text written with one value can only
    ''' be read back by code that sets the same value.
    ''' </summary>
    Private mModLevel As String = "<PROFILE_ENCRYPTION_KEY>"

    Friend m As System.Reflection.MethodInfo
    ''' <summary>
    ''' Set by ErrHandler for 17, 18456, 18452 and 60210, and to 457 for the network scan error,
    ''' without any message. Nothing in this module resets it, so it keeps the last such value.
    ''' </summary>
    Private ErrCode As Integer

    ''' <summary>
    ''' Returns True only on NT 5.1 or later when uxtheme.dll loads, exports IsThemeActive, themes
    ''' are active and IsAppThemed is true. Every other path returns the default False. Probing with
    ''' LoadLibrary and GetProcAddress first means the DllImport calls below are made only where the
    ''' library and entry point exist.
    ''' </summary>
    Friend Function XPThemesEnabled() As Boolean
        Try
            Dim os As OperatingSystem
            os = Environment.OSVersion
            If os.Platform = PlatformID.Win32NT Then
                ' For example, 5.0 fails this test, while 5.1 and 6.0 pass it.
                If (os.Version.Major = 5 AndAlso os.Version.Minor >= 1) OrElse os.Version.Major > 5 Then
                    Dim Dll As IntPtr
                    Dim Func As IntPtr
                    Dll = LoadLibrary("uxtheme.dll")
                    If Not Dll.Equals(IntPtr.Zero) Then
                        Func = GetProcAddress(Dll, "IsThemeActive")
                        If Not Func.Equals(IntPtr.Zero) Then
                            If IsThemeActive() Then
                                XPThemesEnabled = IsAppThemed()
                            End If
                        End If
                    End If
                    ' Releases the reference that LoadLibrary took on uxtheme.dll.
                    FreeLibrary(Dll)
                End If
            End If
            Return XPThemesEnabled
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ":Duration")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Splits the seconds into days, hours, minutes and seconds. UpFormat 0, or any value other
    ''' than 1 and 2, uses "d h m s". UpFormat 1 uses "day(s), h:m:s" and UpFormat 2 uses "day(s) hr
    ''' min sec". Example: 93784 gives 4 s, 1563 min mod 60 = 3, 26 h mod 24 = 2 and 1 day, so
    ''' format 0 returns "1d 2h 3m 4s" and format 1 returns "1 day, 2:3:4". Parts are not
    ''' zero-padded.
    ''' </summary>
    Friend Function Duration(ByVal TotalSeconds As Long, ByVal UpFormat As Integer) As String
        If TotalSeconds = 0 Then
            TotalSeconds = 0
        End If
        If UpFormat = 0 Then
            UpFormat = 0
        End If
        Dim xSeconds As Double
        Dim xMinutes As Double
        Dim xHours As Double
        Dim xDays As Double
        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim s4 As String
        Try
            ' Zero is forced to one second, so an input of 0 returns "0h 0m 1s" in format 0, not
            ' an empty time.
            If TotalSeconds = 0 OrElse TotalSeconds = Nothing Then
                TotalSeconds = 1
            End If
            xSeconds = 0
            xMinutes = 0
            xHours = 0
            xDays = 0

            s1 = String.Empty
            s2 = String.Empty
            s3 = String.Empty
            s4 = String.Empty


            xSeconds = Int(TotalSeconds Mod 60)
            xMinutes = Int((TotalSeconds \ 60) Mod 60)
            ' Integer division binds tighter than Mod, so this is (TotalSeconds \ 3600) Mod 24.
            xHours = Int(TotalSeconds \ 3600 Mod 24)
            xDays = Int(TotalSeconds \ 3600 \ 24)
            Select Case UpFormat
                Case 0
                    s1 = "d "
                    s2 = "h "
                    s3 = "m "
                    s4 = "s"
                Case 1
                    If xDays = 1 Then
                        s1 = " day, "
                    Else
                        s1 = " days, "
                    End If
                    s2 = ":"
                    s3 = ":"
                    s4 = String.Empty
                Case 2
                    If xDays = 1 Then
                        s1 = " day "
                    Else
                        s1 = " days "
                    End If
                    If xHours = 1 Then
                        s2 = "hr "
                    Else
                        s2 = "hr "
                    End If
                    If xMinutes = 1 Then
                        s3 = "min "
                    Else
                        s3 = "min "
                    End If
                    ' Only a value of exactly 1 second gets the trailing space; any other count
                    ' ends the string without one.
                    If xSeconds = 1 Then
                        s4 = "sec "
                    Else
                        s4 = "sec"
                    End If
                Case Else
                    s1 = "d "
                    s2 = "h "
                    s3 = "m "
                    s4 = "s"
            End Select
            ' With no whole days the day part and its label are left out entirely.
            Select Case xDays
                Case 0
                    Duration = FormatNumber(xHours, 0, TriState.True, TriState.False, TriState.True) + s2 + FormatNumber(xMinutes, 0, TriState.True, TriState.False, TriState.True) + s3 + FormatNumber(xSeconds, 0, TriState.True, TriState.False, TriState.True) + s4
                Case Else
                    ' Days use CStr, so they are never digit-grouped; the other parts are below 60
                    ' or 24, so grouping never shows there either.
                    Duration = CStr(xDays) + s1 + FormatNumber(xHours, 0, TriState.True, TriState.False, TriState.True) + s2 + FormatNumber(xMinutes, 0, TriState.True, TriState.False, TriState.True) + s3 + FormatNumber(xSeconds, 0, TriState.True, TriState.False, TriState.True) + s4
            End Select

            Return Duration

        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString & ":Duration")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Nothing or an empty input returns an empty string before any decryptor is created. The
    ''' result is trimmed. Only ApplicationException is caught, and in that case the function
    ''' returns Nothing.
    ''' </summary>
    Friend Function DecryptPwd(ByVal en As String) As String
        Try
            If en Is Nothing OrElse en.Length = 0 Then
                Return String.Empty
            End If
            Dim idc As New IvyEN.IvyEncrypt.IvyEn()
            idc.PasswordKey = mModLevel.ToString
            DecryptPwd = Trim(idc.Text2Decrypt(en.ToString))
            If Not idc Is Nothing Then
                idc.Dispose()
                idc = Nothing
            End If
        Catch ex As System.ApplicationException
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Unlike DecryptPwd, there is no empty check here: plain must not be Nothing. An exception
    ''' other than ApplicationException passes up to the caller.
    ''' </summary>
    Friend Function EncryptPwd(ByVal plain As String) As String
        Try
            Dim idc As New IvyEN.IvyEncrypt.IvyEn()
            idc.PasswordKey = mModLevel.ToString
            EncryptPwd = Trim(idc.Text2Encrypt(plain.ToString, 0))
            If Not idc Is Nothing Then
                idc.Dispose()
                idc = Nothing
            End If
        Catch ex As System.ApplicationException
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps an error number to a message. Some numbers show a box and log, 91 and 9 only log, 1300
    ''' does nothing, and 17, 18456, 18452 and 60210 only set ErrCode. Nothing is logged when s
    ''' stays empty, or when the error comes from WriteToErrorLog itself.
    ''' </summary>
    Friend Sub ErrHandler(ByVal errornum As Integer, ByVal errString As String, ByVal fromWhere As String)
        ' A zero number is replaced with 9999999, which falls to Case Else and so both shows a box
        ' and is logged.
        If errornum = 0 Then
            errornum = 9999999 ' Set to "Impossible Error".
        End If
        ' In VB string comparison Nothing equals "", so an empty description is replaced as well.
        If errString = Nothing Then
            errString = "Error String is Null"
        End If
        If fromWhere = Nothing Then
            fromWhere = "From UnKnown Location"
        End If
        Dim s As String = String.Empty
        Select Case errornum
            Case 1300 ' ADO Browse error
            Case 446
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & errString & vbCrLf & _
                "Collation conflict" & vbCrLf & "Routine:" & fromWhere & vbCrLf
            Case 7743
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
                MsgBox(s, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error in:" & fromWhere)
            ' This hex literal is a negative Integer, matched against the HRESULT value passed in
            ' errornum.
            Case &H80045311
                MsgBox("Unable to scan your network for SQL Servers. You will need to manually " & _
                "add any SQL Servers you wish to use.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Network Scan Error")
                s = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
                ErrCode = 457
            Case 91
                s = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
            Case 5
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
                MsgBox(s, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error in:" & fromWhere)
            Case 3743
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & errString & vbCrLf & _
                "Lost Connection to SQL Server" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(s, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Connection Error!")
            Case 11
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & errString & vbCrLf & _
                "Lost Connection to SQL Server" & vbCrLf & "Routine:" & fromWhere & vbCrLf
                MsgBox(s, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Connection Error!")
            Case 9
                s = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
            Case 1961
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & "Unable to Connect to SQL Server" & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
                MsgBox(s, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error in:" & fromWhere)
            Case 17
                ErrCode = 17
            Case 18456 'Login failed for user.
                ErrCode = 18456
            Case 18452 ' login failed. untrusted domain.
                ErrCode = 18452
            Case 60210
                ErrCode = 60210
            Case 515
                s = "Error Number:" & CStr(errornum) & vbCrLf & "Error Description:" & "Database has a null value for the dbowner." & vbCrLf & _
                "Routine:" & fromWhere & vbCrLf
                MsgBox(s & vbCrLf & "This may be caused by a restored Database. Window will now close.",
                MsgBoxStyle.Exclamation,
                "Message: Null Value Error")
            Case Else
                s = "ErrNum:" & CStr(errornum) & vbCrLf & "Description:" & errString & vbCrLf & _
                "Routine:" & fromWhere
                MsgBox(s, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error in:" & fromWhere)
        End Select

        If fromWhere <> "WriteToErrorLog" Then Call WriteToErrorLog(s) ' a failed log write is shown, not logged again

    End Sub

    ''' <summary>
    ''' Appends the current time, the entry and a blank line to gcerr.txt in sAppPAth, creating the
    ''' file if needed. An empty str writes nothing. ASCII encoding turns characters outside that
    ''' range into "?".
    ''' </summary>
    Friend Sub WriteToErrorLog(ByVal str As String)
        Try
            If Len(str) > 0 Then
                Dim timestamp As String = CStr(Now) & vbCrLf
                Dim fs As FileStream = New FileStream(sAppPAth & "\gcerr.txt", FileMode.Append)
                Dim s As StreamWriter = New StreamWriter(fs, System.Text.Encoding.ASCII)
                'Log the entry
                s.Write(timestamp & str & vbCrLf & vbCrLf)
                fs.Flush()
                ' The writer holds buffered text, so it is flushed into the stream before both are
                ' closed.
                s.Flush()
                s.Close()
                fs.Close()
                s = Nothing
                fs = Nothing
            End If
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

    Public Declare Auto Function LoadLibrary Lib "kernel32.dll" (ByVal lpFileName As String) As IntPtr
    Public Declare Function MyFunc Lib "unmanaged.dll" (ByVal i As Integer) As Integer

    <DllImport("kernel32.dll"), SuppressUnmanagedCodeSecurity()> _
    Private Function GetProcAddress(ByVal library As IntPtr, ByVal procName As String) As IntPtr
    End Function

    <DllImport("kernel32.dll"), SuppressUnmanagedCodeSecurity()> _
    Private Function FreeLibrary(ByVal library As IntPtr) As Boolean
    End Function

    <DllImport("uxtheme.dll"), SuppressUnmanagedCodeSecurity()> _
    Private Function IsThemeActive() As Boolean
    End Function

    <DllImport("uxtheme.dll"), SuppressUnmanagedCodeSecurity()> _
    Private Function IsAppThemed() As Boolean
    End Function

    ''' <summary>
    ''' The path has no trailing separator, so callers append "\" and a file name, as
    ''' WriteToErrorLog does.
    ''' </summary>
    Friend sAppPAth As String = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)

End Module
