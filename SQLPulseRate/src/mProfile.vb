' Saves and loads connection profiles as a text file with one encrypted line per MDI child window.
' SaveProfile rebuilds the file from the open child windows and writes each line through
' WriteConnectionInfo, which encrypts it with EncryptPwd. ReadConnectionInfo decrypts each line
' with DecryptPwd into the shared ProfileArray. Errors go to ErrHandler.
Option Strict Off
Option Explicit On
Imports IvyEN.IvyEncrypt
Imports System.Environment
Imports System.IO

Module mProfile

    ''' <summary>
    ''' Holds the decrypted profile lines in file order, ready for other code to read.
    ''' </summary>
    Friend ProfileArray As New System.Collections.ArrayList

    Friend Sub WriteConnectionInfo(ByVal profilename As String, ByVal connInfo As String)
        Try

            ' File.AppendText creates the file if it is missing, so each call adds one encrypted
            ' line to the end.
            Dim sw As StreamWriter = File.AppendText(profilename)
            sw.WriteLine(EncryptPwd(connInfo))
            sw.Close()
            sw = Nothing
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

    Friend Sub ReadConnectionInfo(ByVal profilename As String)
        Try
            Dim connInfo As String
            ' If the file is missing, ProfileArray keeps whatever it held before.
            If (IO.File.Exists(profilename)) Then

                If Not ProfileArray Is Nothing Then
                    ProfileArray.Clear()
                End If
                Dim fs As StreamReader = New StreamReader(profilename)
                Do
                    Cursor.Current = Cursors.WaitCursor
                    connInfo = DecryptPwd(fs.ReadLine)
                    ' Reading stops at the first line that decrypts to nothing. At end of file
                    ' ReadLine returns Nothing and DecryptPwd turns that into "", so any lines
                    ' after an empty one are never loaded.
                    If connInfo Is Nothing OrElse connInfo.Length = 0 Then Exit Do
                    ProfileArray.Add(connInfo)
                Loop While connInfo IsNot Nothing
                If Not fs Is Nothing Then
                    fs.Close()
                    fs = Nothing
                End If
            End If
        Catch ex As Exception
            ' Error 91 is dropped here without a message or log entry.
            If Err.Number AndAlso Err.Number <> 91 Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

    Friend Sub SaveProfile(ByVal xParentForm As Form, ByVal profilename As String)
        Try
            Dim connInfo As String = String.Empty
            Dim usent As String = String.Empty
            Dim login As String = String.Empty
            Dim pwd As String = String.Empty
            Dim server As String = String.Empty
            Dim ct As Control
            Dim cb As CheckBox

            ' The old file is deleted first, because WriteConnectionInfo only appends.
            If (IO.File.Exists(profilename)) Then
                Kill(profilename)
            End If

            Dim iChildForm As Form
            For Each iChildForm In xParentForm.MdiChildren
                connInfo = String.Empty
                server = String.Empty
                usent = String.Empty
                login = String.Empty
                pwd = String.Empty
                ' Only controls directly inside the first control of each child form are searched.
                For Each ct In iChildForm.Controls(0).Controls
                    If ct.Tag Is "srv" Then
                        server = ct.Text & "~"
                    End If
                    If ct.Tag Is "usent" Then
                        cb = CType(ct, CheckBox)
                        usent = cb.CheckState.ToString & "~"
                    End If
                    If ct.Tag Is "login" Then
                        login = ct.Text & "~"
                    End If
                    If ct.Tag Is "pwd" Then
                        pwd = ct.Text & "~"
                    End If
                Next ct
                ' For example "SRV1~Checked~sa~secret~". A field whose control is absent is left
                ' out along with its "~", so the later fields shift position.
                connInfo = server & usent & login & pwd
                If connInfo.Length > 0 Then
                    Call WriteConnectionInfo(profilename, connInfo)
                End If
            Next
            If Err.Number = 0 Then
                MsgBox("Profile Saved", MsgBoxStyle.Information, "Infomation Message")
            End If

        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, ex.ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try
    End Sub

End Module
