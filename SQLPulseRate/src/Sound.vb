Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection

Class Sound
    Inherits Object

    <DllImport("winmm.dll"), System.Security.SuppressUnmanagedCodeSecurity()> _
    Private Shared Function PlaySound(ByVal pszSound As IntPtr, ByVal hmod As Integer, ByVal flags As Integer) As Integer
    End Function

    ' PlaySound plays asynchronously from memory, after the call returns, so the last sound stays
    ' pinned until the next one has replaced it.
    Private Shared mSound As GCHandle

    ''' <summary>
    ''' Looks up the embedded resource "SQLPulseRate." plus wav, e.g. "SQLPulseRate.alert.wav".
    ''' Returns silently when the resource is absent.
    ''' </summary>
    <STAThread()> Public Shared Sub PlayWavResource(ByVal wav As String)

        Try
            Dim s As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("SQLPulseRate." + wav)
            If s Is Nothing Then
                Exit Sub
            End If
            ' A VB array bound is the upper index, so this holds Length + 1 bytes.
            Dim b As Byte() = New Byte(CType(s.Length, Integer)) {}
            s.Read(b, 0, CType(s.Length, Integer))
            s.Close()
            Dim played As GCHandle = mSound
            mSound = GCHandle.Alloc(b, GCHandleType.Pinned)
            Sound.PlaySound(mSound.AddrOfPinnedObject, 0, &H2005) ' SND_MEMORY Or SND_NOWAIT Or SND_ASYNC
            If played.IsAllocated Then played.Free()
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
            End If
        End Try

    End Sub

End Class
