Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection

Class Sound
    Inherits Object

    <DllImport("winmm.dll"), System.Security.SuppressUnmanagedCodeSecurity()> _
    Private Shared Function PlaySound(ByVal pszSound As String, ByVal hmod As Integer, ByVal falgs As Integer) As Integer
    End Function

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
            Sound.PlaySound(wav, 0, &H22001)
        Catch ex As Exception
            If Err.Number Then
                Call ErrHandler(Err.Number, Err.Description, CType(System.Reflection.MethodBase.GetCurrentMethod(), System.Reflection.MemberInfo).Name.ToString)
            End If
        End Try

    End Sub

End Class
