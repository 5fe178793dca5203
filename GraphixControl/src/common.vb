Imports System.IO
Imports System.Reflection

''' <summary>
''' Central error reporting for the program. ErrHandler turns an error number, description and
''' routine name into a message, shows a message box for some numbers, sets ErrCode for others, and
''' hands the message to WriteToErrorLog. WriteToErrorLog appends each non-empty message, stamped
''' with the current time, to gcerrlog.txt next to the running assembly. ErrCode is module-wide
''' state that ErrHandler sets for a few numbers and never clears, so it keeps the last such code.
''' </summary>
Module common
    Friend m As MethodInfo
    ''' <summary>
    ''' Resolved from the executing assembly's location, so the log goes next to the program file
    ''' rather than into the current working directory.
    ''' </summary>
    Friend sAppPAth As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
    ''' <summary>
    ''' Only the cases for 17, 18456, 18452, 60210 and the network-scan case change it; the
    ''' network-scan case stores 457 rather than the incoming number.
    ''' </summary>
    Friend ErrCode As Integer

    Sub ErrHandler(ByVal errornum As Integer, ByVal errString As String, ByVal fromWhere As String) 'Subroutine to handle the actual errors.
'Paramters:
'   errornum -- Error Number for Err.Num.
'   errString -- Error String, Usually direct from Err.Description property
'   fromWhere -- Name of the routine the error came from
        Dim ErrMsg As String
        ' A zero number is replaced so it falls to Case Else; for example, 0 becomes 9999999 and
        ' gets the generic box and log entry.
        If errornum = 0 Then errornum = 9999999
        ' VB string equality treats Nothing and "" as equal, so an empty description is replaced
        ' here as well.
        If errString = Nothing Then errString = "Error String is Null"
        If fromWhere = Nothing Then fromWhere = "From UnKnown Location"
        ' Starting empty matters because the cases that only set ErrCode never build a message,
        ' and WriteToErrorLog skips empty text, so those errors are neither shown nor logged.
        ErrMsg = String.Empty
        Select Case errornum
            ''''''''''''''''''''''''''''SQL Errors'''''''''''''''''''''''''''''
            Case 446
                ErrMsg = "Error Number:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Error Description:" & errString & vbNewLine
                ErrMsg = ErrMsg & "Collation conflict" & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
            Case 7743
                    ErrMsg = "Error Number:" & errornum & vbNewLine
                    ErrMsg = ErrMsg & "Error Description:" & errString & vbNewLine
                    ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                    MsgBox(ErrMsg, vbOKOnly + vbExclamation, "Error in:" & fromWhere)
                    ''''''''''''''''''''''''''''''Network errors
            Case &H80045311
                MsgBox("Unable to scan your network for SQL Servers. You will need to manually add any SQL Servers you wish to use.", vbOKOnly + vbCritical, "Network Scan Error")
                ErrMsg = "ErrNum:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Description:" & errString & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                ErrCode = 457
            ' Numbers 91 and 9 build a message for the log only, with no message box.
            Case 91
                ErrMsg = "ErrNum:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Description:" & errString & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine

            Case 5
                ErrMsg = "Error Number:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Error Description:" & errString & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                Call MsgBox(ErrMsg, vbOKOnly + vbCritical, "Error in:" & fromWhere)
            Case 3743
                    ErrMsg = "Error Number:" & errornum & vbNewLine
                    ErrMsg = ErrMsg & "Error Description:" & errString & vbNewLine
                    ErrMsg = ErrMsg & "Lost Connection to SQL Server" & vbNewLine
                    ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                    MsgBox(ErrMsg, vbOKOnly + vbCritical, "Connection Error!")
            Case 11
                    ErrMsg = "Error Number:" & errornum & vbNewLine
                    ErrMsg = ErrMsg & "Error Description:" & errString & vbNewLine
                    ErrMsg = ErrMsg & "Lost Connection to SQL Server" & vbNewLine
                    ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                    MsgBox(ErrMsg, vbOKOnly + vbCritical, "Connection Error!")
            Case 9
                ErrMsg = "ErrNum:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Description:" & errString & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
            ' The incoming description is not used here; a fixed text replaces it, as in case 515.
            Case 1961
                ErrMsg = "Error Number:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Error Description:" & "Unable to Connect to SQL Server" & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                MsgBox(ErrMsg, vbOKOnly + vbExclamation, "Error in:" & fromWhere)
            ' These four numbers copy themselves into ErrCode and leave ErrMsg empty, so nothing
            ' is shown or logged.
            Case 17
                ErrCode = 17
            Case 18456
                ErrCode = 18456
            Case 18452
                ErrCode = 18452
            Case 60210
                ErrCode = 60210
            Case 515
                ErrMsg = "Error Number:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Error Description:" & "Database has a null value for the dbowner." & vbNewLine
                ErrMsg = ErrMsg & "Routine:" & fromWhere & vbNewLine
                MsgBox(ErrMsg & vbNewLine & "This may be caused by a restored Database. Window will now close.", vbOKOnly + vbExclamation, "Message: Null Value Error")
            Case Else
                ErrMsg = "ErrNum:" & errornum & vbNewLine
                ErrMsg = ErrMsg & "Description:" & errString & vbNewLine
                ' Unlike the other cases, this last line has no trailing newline.
                ErrMsg = ErrMsg & "Routine:" & fromWhere
                MsgBox(ErrMsg, vbOKOnly + vbExclamation, "Error in:" & fromWhere)
        End Select
        ' WriteToErrorLog reports its own failures under the name "WriteToErrorLog", which this
        ' check matches; that stops an endless loop.
        If fromWhere <> "WriteToErrorLog" Then WriteToErrorLog(ErrMsg) 'A failed log write is shown, not logged again.
    End Sub
    Private Sub WriteToErrorLog(ByVal str As String) 'Subroutine writes all app errors to a text file.
        Try
            Dim Str2 As String
            Dim oStr As FileStream
            Dim oError As StreamWriter
            ' An empty message writes nothing, not even the timestamp line.
            If Len(str) > 0 Then
                Str2 = CStr(Now) & vbNewLine
                ' FileMode.Append creates the file if it does not exist and always writes at its
                ' end.
                oStr = New FileStream(sAppPAth & "\gcerrlog.txt", FileMode.Append)
                ' Characters outside ASCII are replaced when written, so descriptions with such
                ' characters are not logged exactly.
                oError = New StreamWriter(oStr, System.Text.Encoding.ASCII)
                oError.Write(Str2 & str & vbNewLine & vbNewLine)
                ' Closing the writer also closes the underlying FileStream, which releases the
                ' file for the next call.
                oError.Close()
                oStr = Nothing
            End If
        Catch ex As Exception
            If Err.Number <> 0 Then
                ' The current method name passed here is "WriteToErrorLog", so ErrHandler shows
                ' the failure without trying to log it again.
                ErrHandler(Err.Number, Err.Description, MethodBase.GetCurrentMethod.Name.ToString)
            End If
        End Try

    End Sub


End Module
