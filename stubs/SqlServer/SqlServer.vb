' Stand-in for SQL Server, which can't be had here. A console program, run under Mono, that
' speaks just as much TDS as SQL Pulse Rate's monitor window uses: the pre-login, a SQL login
' (accepted or refused with error 18456), and the monitor's query, answered from this
' machine's own CPU counters in /proc/stat. Any other statement gets an error.
' Usage: mono SqlServer.exe [port] [login:password ...]   (port 1433 by default, on 127.0.0.1)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module SqlServer

	Private Const MonitorQuery As String = "SELECT @@CPU_BUSY, @@IO_BUSY, @@IDLE"
	Private Logins As New Dictionary(Of String, String)

	Sub Main(ByVal args() As String)
		Dim port As Integer = 1433
		For Each arg As String In args
			Dim colon As Integer = arg.IndexOf(":"c)
			If colon > 0 Then
				Logins(arg.Substring(0, colon)) = arg.Substring(colon + 1)
			Else
				port = Integer.Parse(arg)
			End If
		Next
		Dim listener As New TcpListener(IPAddress.Loopback, port)
		listener.Start()
		Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port)
		Do
			Dim client As TcpClient = listener.AcceptTcpClient()
			Dim worker As New Thread(Sub() Serve(client))
			worker.IsBackground = True
			worker.Start()
		Loop
	End Sub

	Private Sub Serve(ByVal client As TcpClient)
		Using client
			Dim stream As NetworkStream = client.GetStream()
			Try
				Do
					Dim type As Byte
					Dim message() As Byte = ReadMessage(stream, type)
					If message Is Nothing Then Exit Do
					Select Case type
						Case &H12
							Send(stream, PreLoginAnswer())
						Case &H10
							Send(stream, LoginAnswer(message))
						Case &H1
							Send(stream, BatchAnswer(message))
						Case Else
							Send(stream, ErrorAnswer(50000, "The stand-in does not take TDS message type " & type & "."))
					End Select
				Loop
			Catch ex As IOException
			End Try
		End Using
	End Sub

	' One TDS message: the bodies of its packets up to the one whose status marks the end.
	Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
		Dim message As New MemoryStream
		Dim header(7) As Byte
		Do
			If Not ReadFully(stream, header) Then Return Nothing
			type = header(0)
			Dim body(header(2) * 256 + header(3) - 9) As Byte
			If Not ReadFully(stream, body) Then Return Nothing
			message.Write(body, 0, body.Length)
			If (header(1) And 1) = 1 Then Return message.ToArray()
		Loop
	End Function

	Private Function ReadFully(ByVal stream As Stream, ByVal buffer() As Byte) As Boolean
		Dim done As Integer = 0
		While done < buffer.Length
			Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
			If n = 0 Then Return False
			done += n
		End While
		Return True
	End Function

	' Every answer is one packet of type 4 (tabular result) with the end-of-message status.
	Private Sub Send(ByVal stream As Stream, ByVal body() As Byte)
		Dim length As Integer = body.Length + 8
		Dim header() As Byte = {4, 1, CByte(length >> 8), CByte(length And &HFF), 0, 0, 1, 0}
		stream.Write(header, 0, 8)
		stream.Write(body, 0, body.Length)
	End Sub

	Private Function PreLoginAnswer() As Byte()
		Dim ms As New MemoryStream
		Dim w As New BinaryWriter(ms)
		' Option headers (token, offset and length big-endian) for VERSION, ENCRYPTION,
		' INSTOPT, THREADID and MARS, then 0xFF, then their data from offset 26.
		Dim lengths() As Integer = {6, 1, 1, 4, 1}
		Dim offset As Integer = 5 * lengths.Length + 1
		For token As Integer = 0 To lengths.Length - 1
			w.Write(New Byte() {CByte(token), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(lengths(token))})
			offset += lengths(token)
		Next
		w.Write(CByte(&HFF))
		w.Write(New Byte() {15, 0, 0, 0, 0, 0})
		w.Write(CByte(2)) ' encryption not supported: no TLS follows
		w.Write(CByte(0))
		w.Write(Thread.CurrentThread.ManagedThreadId)
		w.Write(CByte(0))
		Return ms.ToArray()
	End Function

	Private Function LoginAnswer(ByVal login() As Byte) As Byte()
		Dim user As String = LoginField(login, 40, False)
		Dim password As String = LoginField(login, 44, True)
		If Not Logins.ContainsKey(user) OrElse Logins(user) <> password Then
			Return ErrorAnswer(18456, "Login failed for user '" & user & "'.", 14)
		End If
		Dim ms As New MemoryStream
		Dim w As New BinaryWriter(ms)
		Dim env As New MemoryStream
		Dim ew As New BinaryWriter(env)
		ew.Write(CByte(1)) ' database
		BVarChar(ew, "master")
		BVarChar(ew, "master")
		Token(w, &HE3, env.ToArray())
		Dim ack As New MemoryStream
		Dim aw As New BinaryWriter(ack)
		aw.Write(CByte(1))
		aw.Write(New Byte() {&H74, 0, 0, 4})
		BVarChar(aw, "SQL Server stand-in")
		aw.Write(New Byte() {15, 0, 0, 0})
		Token(w, &HAD, ack.ToArray())
		Done(w, 0, 0, 0)
		Return ms.ToArray()
	End Function

	' A user name or password of LOGIN7: offset and length in characters at the given place.
	' Each password byte is XOR 0xA5 with its nibbles swapped.
	Private Function LoginField(ByVal login() As Byte, ByVal at As Integer, ByVal password As Boolean) As String
		Dim offset As Integer = BitConverter.ToUInt16(login, at)
		Dim chars() As Byte = New Byte(2 * BitConverter.ToUInt16(login, at + 2) - 1) {}
		Array.Copy(login, offset, chars, 0, chars.Length)
		If password Then
			For i As Integer = 0 To chars.Length - 1
				Dim b As Byte = chars(i) Xor CByte(&HA5)
				chars(i) = (b << 4) Or (b >> 4)
			Next
		End If
		Return Encoding.Unicode.GetString(chars)
	End Function

	' A SQL batch: ALL_HEADERS, whose total length comes first, then the statement.
	Private Function BatchAnswer(ByVal batch() As Byte) As Byte()
		Dim headers As Integer = BitConverter.ToInt32(batch, 0)
		Dim sql As String = Encoding.Unicode.GetString(batch, headers, batch.Length - headers)
		Dim words() As String = sql.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
		If String.Join(" ", words).ToUpperInvariant() <> MonitorQuery Then
			Return ErrorAnswer(50000, "The stand-in answers only " & MonitorQuery & ".")
		End If
		Dim counters() As Integer = CpuCounters()
		Dim ms As New MemoryStream
		Dim w As New BinaryWriter(ms)
		w.Write(CByte(&H81))
		w.Write(CUShort(counters.Length))
		For Each counter As Integer In counters
			w.Write(0) ' user type
			w.Write(CUShort(1)) ' nullable
			w.Write(New Byte() {&H26, 4}) ' INTN of 4 bytes
			BVarChar(w, "")
		Next
		w.Write(CByte(&HD1))
		For Each counter As Integer In counters
			w.Write(CByte(4))
			w.Write(counter)
		Next
		Done(w, &H10, &HC1, 1)
		Return ms.ToArray()
	End Function

	' busy = user + nice + system + irq + softirq, io = iowait, idle = idle; each wrapped to a
	' non-negative int as the server's own counters are.
	Private Function CpuCounters() As Integer()
		Dim f() As String = File.ReadAllLines("/proc/stat")(0).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
		Dim busy As Long = CLng(f(1)) + CLng(f(2)) + CLng(f(3)) + CLng(f(6)) + CLng(f(7))
		Return New Integer() {Wrap(busy), Wrap(CLng(f(5))), Wrap(CLng(f(4)))}
	End Function

	Private Function Wrap(ByVal counter As Long) As Integer
		Return CInt(counter Mod (CLng(Integer.MaxValue) + 1))
	End Function

	Private Function ErrorAnswer(ByVal number As Integer, ByVal text As String, Optional ByVal severity As Byte = 16) As Byte()
		Dim ms As New MemoryStream
		Dim w As New BinaryWriter(ms)
		Dim err As New MemoryStream
		Dim ew As New BinaryWriter(err)
		ew.Write(number)
		ew.Write(CByte(1)) ' state
		ew.Write(severity)
		ew.Write(CUShort(text.Length))
		ew.Write(Encoding.Unicode.GetBytes(text))
		BVarChar(ew, Dns.GetHostName())
		BVarChar(ew, "")
		ew.Write(1) ' line
		Token(w, &HAA, err.ToArray())
		Done(w, 2, 0, 0)
		Return ms.ToArray()
	End Function

	Private Sub Token(ByVal w As BinaryWriter, ByVal type As Byte, ByVal body() As Byte)
		w.Write(type)
		w.Write(CUShort(body.Length))
		w.Write(body)
	End Sub

	Private Sub Done(ByVal w As BinaryWriter, ByVal status As UShort, ByVal command As UShort, ByVal rows As Long)
		w.Write(CByte(&HFD))
		w.Write(status)
		w.Write(command)
		w.Write(rows)
	End Sub

	Private Sub BVarChar(ByVal w As BinaryWriter, ByVal text As String)
		w.Write(CByte(text.Length))
		w.Write(Encoding.Unicode.GetBytes(text))
	End Sub

End Module
