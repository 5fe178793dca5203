Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO
Imports System.Text


''' <summary>
''' Encrypts and decrypts text with two chained Rijndael passes. Text2Encrypt takes its secret from
''' PasswordKey, or from the whole content of the key file once PathToKeyFile is set. It encrypts
''' the UTF-8 text with that secret, then encrypts the Base64 result again with a 32-character
''' string that CreateIGP derives from the same secret. Text2Decrypt undoes the two passes in
''' reverse order. EncryptString and DecryptString pad or cut each key to 32 ASCII characters and
''' share one fixed IV. Most failures return Nothing and leave the message in ErrorCode, optionally
''' also in the Application event log, while success leaves ErrorCode at "0".
''' </summary>
Public Class IvyEn
    Implements IDisposable
    ''' <summary>
    ''' Holds the message of the last failure, or "0" after a call that succeeded; every helper
    ''' overwrites it, so read it right after the call of interest.
    ''' </summary>
    Private mError As String = String.Empty
    ''' <summary>
    ''' Emptied by Text2Decrypt after each successful decryption, so the password must be set again
    ''' before every decryption, but not before every encryption.
    ''' </summary>
    Private mPassword As String = String.Empty
    Private mWriteErrorsToApplicationEventLog As Boolean = False
    ''' <summary>
    ''' Kept in step with PathToKeyFile by its setter: True exactly when a non-empty path was last
    ''' assigned.
    ''' </summary>
    Private mUseKeyFile As Boolean = False
    Private mPathToKeyFile As String = String.Empty

    ''' <summary>
    ''' Only suppresses finalization; the instance owns no field that needs releasing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            GC.SuppressFinalize(Me) ' We have cleaned up after ourselves, 
            '  so there is no need for the system to call the finalizer 
            '  method. 
        Catch xcp As Exception ' We are done anyway... 
        End Try
    End Sub 'Dispose

    ''' <summary>
    ''' Gets its result from the character codes of str. It sums the codes, multiplies the sum by
    ''' 32, then adds each code times 3 × length, giving sum × (32 + 3 × length). For "ab": codes 97
    ''' and 98 sum to 195, and 195 × 38 = 7410. It then multiplies by Integer.MaxValue, giving
    ''' 15912853824270. That number followed by its reverse is 28 characters, so four "~" pad it to
    ''' 32.
    ''' </summary>
    Private Function CreateIGP(ByVal str As String) As String
        Dim pos As Integer
        Dim pw As ArrayList = New ArrayList()
        pos = 0
        Dim nn As Integer = 0
        Dim s As String

        Dim avgValue As Double = 0
        Dim FixLen As Integer = 0
        Dim result As Decimal ' for a long key file the product passes the Int64 range

        Dim token As String = String.Empty

        ' This exception is not caught here; Text2Encrypt and Text2Decrypt catch it and put its
        ' message in ErrorCode.
        If str Is Nothing OrElse str.Length = 0 Then
            Throw New Exception("Null Value Error w341469")
        End If
        Try
            For nn = 0 To str.Length - 1
                token = String.Empty

                token = Mid$(str.ToString, nn + 1, 1).ToString
                ' AscW gives the UTF-16 code, so characters outside ASCII count with their full
                ' value.
                pw.Add(AscW(token)) 'Adds the ASCII value of each Char
            Next

            For pos = 0 To pw.Count - 1
                avgValue += CDbl(pw(pos)) 'Adds the ASCII value of each Char
            Next

            ' Ceiling and Round leave the whole-number product unchanged, but CLng throws
            ' OverflowException when the value passes the Long range.
            avgValue = Convert.ToDouble(Math.Round(CLng(Math.Ceiling(32 * avgValue)), 0))

            'Here's where the fun starts!
            For pos = 0 To pw.Count - 1
                ' Math.Ceiling of a whole number changes nothing, so each code is weighted by
                ' exactly 3 × length; CInt overflows here for very long inputs.
                avgValue += CInt(pw(pos)) * CInt(Math.Ceiling(str.Length * 3))
            Next

            ' Decimal keeps every digit of the product, so the string form has no exponent; a
            ' product beyond Decimal's range also throws OverflowException.
            result = CDec(avgValue) * Integer.MaxValue
            Dim rev As String = ReverseText(result.ToString).ToString() 'Get to IGP result
            Dim tmpString2Return As String = result.ToString

            tmpString2Return = tmpString2Return & rev.ToString

            ' Results of 32 characters or more are cut by Left to 32, so the output is always 32
            ' characters long.
            FixLen = 32 - tmpString2Return.Length
            If FixLen < 0 Then
                FixLen = 0
            End If
            Dim tilde As String = StrDup(FixLen, "~")
            s = Left(tmpString2Return.ToString & tilde.ToString, 32)

            pw.Clear()
            pw = Nothing
            token = String.Empty
            Return s
        Catch ovrFl As System.OverflowException
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("GetSetAluder:" & ovrFl.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ovrFl.Message.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns Base64 text, or Nothing on any failure, with the reason in ErrorCode.
    ''' </summary>
    Public Function Text2Encrypt(ByVal sText As String, Optional ByVal f As Short = 0) As String
        Try
            ErrorCode = "0"
            If sText Is Nothing OrElse sText.Length = 0 Then
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("Null value for Ivy.Text2Encrypt:sText.", "Ivy", EventLogEntryType.Error, "Application")
                End If
                ErrorCode = "Null value for Ivy.Text2Encrypt:sText"
                Return Nothing
            End If

            ' Key-file mode needs no password, and a password set alongside a key file is ignored.
            If mPassword.Length = 0 AndAlso Not mUseKeyFile Then
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("Null value for property PasswordKey. You must provide a password", _
                                    "Ivy", EventLogEntryType.Error, "Application")
                End If
                ErrorCode = "Null value for property PasswordKey. You must provide a password"
                Return Nothing
            End If

            Dim Hold As String
            Dim IvyOut2 As String = String.Empty
            Hold = String.Empty
            Hold = sText.ToString()

            ' The key file is reread on every call, so a changed file changes the key from the
            ' next call on.
            If mPathToKeyFile.Length > 0 AndAlso mUseKeyFile Then
                Dim tmp As String = ReadKeyFile(mPathToKeyFile.ToString)
                IvyOut2 = EncryptString(Hold.ToString, tmp.ToString)
                ' The second pass must use the key derived from the same secret as the first,
                ' because Text2Decrypt removes this layer first.
                IvyOut2 = EncryptString(IvyOut2.ToString, CreateIGP(tmp.ToString).ToString)
                tmp = String.Empty
                tmp = Nothing
            Else
                IvyOut2 = EncryptString(Hold.ToString, mPassword.ToString)
                IvyOut2 = EncryptString(IvyOut2.ToString, CreateIGP(mPassword.ToString).ToString)
            End If

            Hold = String.Empty
            Hold = Nothing

            Text2Encrypt = IvyOut2.ToString()
        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("Text2Encrypt:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try

    End Function

    ''' <summary>
    ''' Expects the Base64 output of Text2Encrypt made with the same secret and the same mode,
    ''' password or key file.
    ''' </summary>
    Public Function Text2Decrypt(ByVal sText As String) As String
        Try
            ErrorCode = "0"
            If sText Is Nothing OrElse sText.Length = 0 Then
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("Null value for Ivy.Text2Decrypt:sText.", "Ivy", EventLogEntryType.Error, "Application")
                End If
                ErrorCode = "Null value for Ivy.Text2Decrypt:sText."
                Return Nothing
            End If
            If mPassword.Length = 0 AndAlso Not mUseKeyFile Then
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("Null value for property PasswordKey. You must provide a password", _
                                    "Ivy", EventLogEntryType.Error, "Application")
                End If
                ErrorCode = "Null value for property PasswordKey. You must provide a password"
                Return Nothing
            End If
            Dim IvyOut1 As String = String.Empty
            If mPathToKeyFile.Length > 0 AndAlso mUseKeyFile Then
                Dim tmp As String = ReadKeyFile(mPathToKeyFile.ToString)
                ' Removes the CreateIGP layer first, reversing the order used by Text2Encrypt.
                IvyOut1 = DecryptString(sText.ToString, CreateIGP(tmp.ToString).ToString)
                IvyOut1 = DecryptString(IvyOut1.ToString, tmp.ToString)
                tmp = String.Empty
                tmp = Nothing
            Else
                IvyOut1 = DecryptString(sText.ToString, CreateIGP(mPassword.ToString).ToString)
                IvyOut1 = DecryptString(IvyOut1.ToString, mPassword.ToString)
            End If

            ' Reached only on success; if decryption throws first, the password stays set.
            mPassword = String.Empty
            Text2Decrypt = IvyOut1.ToString

        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("Text2Decrypt:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try
    End Function
    Public Function ReverseText(ByVal stringtext As String) As String
        Try
            ' Unlike the other public methods, this one leaves ErrorCode untouched until the input
            ' has passed this check.
            If stringtext Is Nothing OrElse stringtext.Length = 0 Then
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("Null value for Ivy.ReverseText:stringtext.", "Ivy", EventLogEntryType.Error, "Application")
                End If
                ErrorCode = "Null value for Ivy.ReverseText:stringtext"
                Return Nothing
            End If

            ErrorCode = "0"
            ReverseText = StrReverse(stringtext.ToString)

        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("ReverseText:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try
    End Function
    ''' <summary>
    ''' Returns the whole file as text, or Nothing when the file is missing or an IOException
    ''' occurs; any other exception, such as a denied access, propagates to the caller.
    ''' </summary>
    Private Function ReadKeyFile(ByVal PathToKeyFile As String) As String
        Try
            If File.Exists(PathToKeyFile.ToString) Then
                Dim sr As StreamReader = New StreamReader(PathToKeyFile.ToString)
                ReadKeyFile = sr.ReadToEnd.ToString
                sr.Close()
                sr = Nothing
            Else
                ' The function's value was never assigned on this path, so it returns Nothing and
                ' Text2Encrypt or Text2Decrypt then fails on tmp.ToString.
                ErrorCode = "Key File not found"
                If mWriteErrorsToApplicationEventLog Then
                    WriteToEventLog("ReadKeyFile:Key File not found", "Ivy", EventLogEntryType.Error, "Application")
                End If

            End If
            ' Clears only the local ByVal copy; the field mPathToKeyFile keeps the path.
            PathToKeyFile = String.Empty
            Return ReadKeyFile

        Catch ex As System.IO.IOException
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("ReadKeyFile:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try
    End Function
    Public Function MakeGUID() As String
        Try
            ErrorCode = "0"
            ' Wraps the GUID in braces, giving 38 characters, for example "{" plus 36
            ' hex-and-hyphen characters plus "}".
            MakeGUID = "{" & System.Guid.NewGuid.ToString & "}".ToString
        Catch xcp As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("Embed Code Injection L1:" & xcp.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = xcp.Message.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns IGPlength characters drawn from one random Base64 string; with zType 1 it returns
    ''' the leading IGPlength characters of that string encrypted with key.
    ''' </summary>
    Public Function GenerateRandomPassword(ByVal IGPlength As Integer, Optional ByVal zType As Short = 0, _
                                           Optional ByVal key As String = "default") As String

        ' This check sits outside the Try, so a zero or negative length throws to the caller
        ' instead of setting ErrorCode.
        If IGPlength <= 0 Then
            Throw New Exception("Value for GenerateIGP can not be <=0")
        End If

        Try
            Dim HolderKey As String = String.Empty
            ' A VB upper bound of 4096 gives 4097 bytes, which encode to 5464 Base64 characters.
            Dim bin(4096) As Byte
            Dim result As String = String.Empty

            Dim strlen As Integer = 0
            Dim n As Integer = 0

            Dim rng As New RNGCryptoServiceProvider()
            rng.GetBytes(bin)
            HolderKey = System.Convert.ToBase64String(bin).ToString
            Dim idx(3) As Byte

            strlen = IGPlength
            ' n never changes; the loop stops because IGPlength counts down, so it runs the
            ' original length of times, and strlen keeps that original value.
            While n < IGPlength
                rng.GetBytes(idx)
                ' Masking the sign bit and taking mod 4096 gives 0 to 4095, so b is 2 to 4097 and
                ' Mid starts at 1 to 4096. The trailing "=" at position 5464 is never picked,
                ' leaving only letters, digits, "+" and "/".
                Dim b As Integer = ((BitConverter.ToInt32(idx, 0) And &H7FFFFFFF) Mod 4096) + 2

                If b <= 1 Then
                    b = 2
                End If
                result = result + Mid(HolderKey, b - 1, 1).ToString
                IGPlength -= 1
            End While

            ' The encrypted text is longer than the input, for example 16 characters become 44
            ' Base64 characters, so the Left below cuts it back to strlen.
            If zType = 1 Then
                result = EncryptString(result.ToString, key.ToString)
            End If

            Array.Clear(bin, 0, bin.Length)
            bin = Nothing
            HolderKey = String.Empty

            GenerateRandomPassword = Left(result.ToString, strlen)
            result = String.Empty
            Return GenerateRandomPassword
        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("GenerateRandomPassword:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns the Base64 ciphertext, or Nothing with ErrorCode set, because every failure is
    ''' caught here.
    ''' </summary>
    Private Function EncryptString(ByVal sText As String, ByVal HGP As String) As String


        Dim encrypted() As Byte
        ' DecryptString must use the same 16 bytes, or ciphertext from here cannot be decrypted.
        Dim bIV() As Byte = {&H72, &HEA, &HB, &H2, &H84, &H45, &HB, _
            &H27, &HE9, &H58, &HFF, &H4E, &H17, &HD3, &H16, &HB}
        Dim results As String
        Dim key() As Byte
        Dim inputBytes() As Byte
        Dim lenHGP As Integer = 0
        Dim lenBuffer As Integer = 0

        Dim AddCrap As String = String.Empty
        '-- create a MemoryStream so that the process can be done without I/O files
        Dim ms As MemoryStream = New MemoryStream
        Try
            ErrorCode = "0"

            ' Text from the first null character onward is dropped before encrypting, so it never
            ' survives a round trip.
            sText = StripNullCharacters(sText).ToString

            inputBytes = System.Text.Encoding.UTF8.GetBytes(sText.ToCharArray)

            lenHGP = HGP.Length
            sText = String.Empty
            sText = Nothing

            ' Keys are always 32 characters, giving 32 key bytes: longer ones are cut, shorter
            ' ones get "w" appended, so an empty key becomes 32 "w".
            If lenHGP >= 32 Then
                HGP = Left(HGP, 32)
            Else
                lenHGP = HGP.Length
                lenBuffer = 32 - lenHGP
                If lenBuffer <= 0 Then
                    Throw New Exception("Value can not be <=0")
                End If

                AddCrap = StrDup(lenBuffer, "w")
                HGP = HGP & AddCrap.ToString()
            End If

            ' ASCII encoding turns each non-ASCII character into "?", so keys that differ only in
            ' such characters produce the same bytes.
            key = System.Text.Encoding.ASCII.GetBytes(HGP.ToCharArray)

            ' A failure inside this block is swallowed and leaves encrypted as Nothing;
            ' ToBase64String then throws, and the outer Catch records that message instead.
            Try
                '-- create objects/variables to be used in the encryption process
                Dim objAlg As New System.Security.Cryptography.RijndaelManaged()

                Dim objCrypto As New System.Security.Cryptography.CryptoStream(ms, objAlg.CreateEncryptor(key, bIV), _
                        System.Security.Cryptography.CryptoStreamMode.Write)

                '-- write the encrypted bytes to the MemoryStream using the Write method on the CryptoStream class
                objCrypto.Write(inputBytes, 0, inputBytes.Length)
                ' Writes the padded last block; without it the stream would lack the final block
                ' and decryption would fail.
                objCrypto.FlushFinalBlock()

                '-- create a byte array and copy the encrypted bytes to it
                encrypted = ms.ToArray

                ms.Close()
                objCrypto.Close()

            Catch ex As Exception
            End Try

            AddCrap = String.Empty
            AddCrap = Nothing

            ' Base64 keeps the binary ciphertext usable as a string for the second pass and for
            ' callers.
            results = Convert.ToBase64String(encrypted).ToString

            EncryptString = results


        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("EncryptString:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        Finally
            ms = Nothing
            encrypted = Nothing
            inputBytes = Nothing
            key = Nothing
            bIV = Nothing
            HGP = String.Empty
            HGP = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses EncryptString given the same key and IV; returns Nothing with ErrorCode set on
    ''' invalid Base64, a wrong key or corrupt data.
    ''' </summary>
    Private Function DecryptString(ByVal dText As String, ByVal HGP As String) As String

        Dim key() As Byte
        Dim IV() As Byte = {&H72, &HEA, &HB, &H2, &H84, &H45, &HB, _
            &H27, &HE9, &H58, &HFF, &H4E, &H17, &HD3, &H16, &HB}
        Dim inputBytes() As Byte
        Dim outputBytes() As Byte

        Dim ms As MemoryStream

        Dim cs As CryptoStream

        '-- create the Rijndael algorithm class
        Dim objAlg As New System.Security.Cryptography.RijndaelManaged()
        Dim lenHGP As Integer = 0
        Dim lenBuffer As Integer = 0

        Dim AddCrap As String = String.Empty

        Try

            lenHGP = HGP.Length
            lenBuffer = 32 - lenHGP

            ' Text that is not valid Base64 throws FormatException here, which is reported through
            ' ErrorCode.
            inputBytes = System.Convert.FromBase64String(dText.ToString)
            dText = String.Empty
            dText = Nothing


            If lenHGP >= 32 Then
                HGP = Left(HGP, 32)
            Else
                lenHGP = HGP.Length
                lenBuffer = 32 - lenHGP
                If lenBuffer <= 0 Then
                    Throw New Exception("Value can not be <=0")
                End If
                AddCrap = StrDup(lenBuffer, "w")
                HGP = HGP & AddCrap.ToString
            End If

            key = System.Text.Encoding.ASCII.GetBytes(HGP.ToCharArray)

            ' ReDim's upper bound gives one byte more than the ciphertext. The plaintext is
            ' shorter still once padding is removed, so the unused tail stays zero, decodes to
            ' null characters, and is cut off by StripNullCharacters below.
            ReDim outputBytes(inputBytes.Length)


            Try
                ms = New MemoryStream(inputBytes)

                '-- create a CryptoStream object
                cs = New CryptoStream(ms, objAlg.CreateDecryptor(key, IV), CryptoStreamMode.Read)

                '-- read the decrypted bytes from the CryptoStream class
                '--  and put them into the ouputBytes array
                cs.Read(outputBytes, 0, outputBytes.Length)
                cs.FlushFinalBlock()

                ms.Close()
                cs.Close()

            Catch ex As NotSupportedException
                ' Read has already transformed the final block, so FlushFinalBlock on this read-mode
                ' stream throws this. A wrong key or corrupt data throws another exception, which
                ' the outer Catch reports.
            End Try


            AddCrap = String.Empty
            AddCrap = Nothing
            ' StripNullCharacters also resets ErrorCode to "0", which is why a successful
            ' Text2Decrypt ends with "0".
            DecryptString = StripNullCharacters(System.Text.Encoding.UTF8.GetString(outputBytes))

        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("DecryptString: " & ex.Message.ToString, "Ivy", EventLogEntryType.Warning, "Application")
            End If
            ErrorCode = ex.Message.ToString
        Finally

            objAlg = Nothing

            inputBytes = Nothing
            outputBytes = Nothing
            IV = Nothing
            key = Nothing
            HGP = String.Empty
            HGP = Nothing
        End Try


    End Function
    ''' <summary>
    ''' The loop searches the unchanged original, so it finds the first null at position p again
    ''' each time and deletes the character at p until fewer than p remain. For "ab" &amp; Chr(0)
    ''' &amp; "cd" it removes three characters and returns "ab"; text without nulls comes back
    ''' unchanged.
    ''' </summary>
    Private Function StripNullCharacters(ByVal vstrStringWithNulls As String) As String
        ' ************************************************************************************
        ' Purpose       : Formats a string by Removing "null"(character 0) characters as well
        '               : as anything to the right of them.
        ' Inputs        : vstrStringWithNulls: String to remove nulls from
        ' Returns       : String without any trailing null characters.
        ' Source/Notes  : Null characters denote the end of strings in C/C++ and many other
        '               : languagues; however, in VB/VBA, they are allowed to be embedded within
        '               : Strings and normally don't denote "end-of-string". When passing a
        '               : VB/VBA string to a 'C' routine this function should be used to
        '               : make sure the result is acceptable.
        '               : Visual Basic's Left$() function and others do not clip strings at
        '               : nulls. This must be done manually.
        '               : To avoid this subtlety, this function also "Lefts" the string
        ' ************************************************************************************
        ' Examples      : "Hello World" = StripNullCharacters("Hello World" & chr$(0) & "abc")
        ' ************************************************************************************
        Dim intLoc As Integer = 1

        Try
            ErrorCode = "0"
            Dim strTemp As String = vstrStringWithNulls.ToString

            'While there are nuls in the string...
            Do While intLoc > 0

                'Find location of null character
                intLoc = InStr(intLoc, vstrStringWithNulls.ToString, vbNullChar)

                ' InStr returns 0 when no null is found, which also ends the Do While.
                If intLoc > 0 Then
                    'Remove null character and all to the right
                    strTemp = Left$(strTemp.ToString, intLoc - 1) & _
                       Right$(strTemp.ToString, strTemp.Length - intLoc)
                End If

                ' Stops once p is past the shortened text, which leaves exactly the p − 1
                ' characters before the first null.
                If intLoc > strTemp.Length Then
                    Exit Do
                End If
            Loop

            StripNullCharacters = strTemp.ToString
        Catch ex As Exception
            If mWriteErrorsToApplicationEventLog Then
                WriteToEventLog("Remove Nulls:" & ex.Message.ToString, "Ivy", EventLogEntryType.Error, "Application")
            End If
            ErrorCode = ex.Message.ToString
        End Try

    End Function
    ''' <summary>
    ''' Callers invoke this before assigning their own message, so their message replaces the fixed
    ''' text this sets when logging fails.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Entry As String, _
                              Optional ByVal AppName As String = "Ivy Encryption Engine", _
                              Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, _
                              Optional ByVal LogName As String = "Application")
        Dim objEventLog As New EventLog
        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(AppName) Then
                ' Creating an event source usually needs administrative rights; without them this
                ' throws, and the Catch only sets ErrorCode.
                EventLog.CreateEventSource(AppName, LogName)
            End If

            objEventLog.Source = AppName

            'WriteEntry is overloaded; this is one
            'of the simpler versions
            objEventLog.WriteEntry(Entry, EventType)
        Catch Ex As Exception
            ErrorCode = "Unable to write to event log"
        Finally
            objEventLog = Nothing
        End Try
    End Sub

    Public Property PathToKeyFile() As String
        Get
            Return mPathToKeyFile
        End Get
        Set(ByVal value As String)
            mPathToKeyFile = value
            ' Assigning an empty string or Nothing switches back to password mode, because Len
            ' returns 0 for both.
            mUseKeyFile = Len(value) > 0
        End Set
    End Property

    Public Property ErrorsToEventLog() As Boolean
        Get
            Return mWriteErrorsToApplicationEventLog
        End Get
        Set(ByVal value As Boolean)
            mWriteErrorsToApplicationEventLog = value
        End Set
    End Property

    ''' <summary>
    ''' Public so that callers can read or reset it; the class sets "0" at the start of most calls
    ''' and a message on failure.
    ''' </summary>
    Public Property ErrorCode() As String
        Get
            Return mError

        End Get
        Set(ByVal value As String)
            mError = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only so the password cannot be read back; Text2Decrypt clears it after each successful
    ''' decryption.
    ''' </summary>
    WriteOnly Property PasswordKey() As String
        Set(ByVal value As String)
            mPassword = value
        End Set
    End Property

End Class
