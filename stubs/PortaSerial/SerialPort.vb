' Stand-in (not the real thing) for System.IO.Ports.SerialPort: Mono's own leaves the setter of
' ReceivedBytesThreshold unimplemented and fails to open a pseudo-terminal (TIOCMGET), the serial
' side of the modem stand-in (stubs/Modem). Compiled into Ralbeza.Generico off Windows, with only
' the members that SMS calls: the port is opened as a tty with libc, read without blocking and
' written as bytes; the line settings (speed, bits, parity ...) are kept, not applied.
Namespace Global.System.IO.Ports
    Public Class SerialPort
        <Global.System.Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
        Private Shared Function open(ByVal path As String, ByVal flags As Integer) As Integer
        End Function
        <Global.System.Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
        Private Shared Function read(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
        End Function
        <Global.System.Runtime.InteropServices.DllImport("libc", SetLastError:=True)>
        Private Shared Function write(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
        End Function

        Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100, O_NONBLOCK As Integer = &H800
        Private Descritor As Integer = -1

        Public Shared Function GetPortNames() As String()
            Return GetType(Parity).Assembly.GetType("System.IO.Ports.SerialPort").GetMethod("GetPortNames").Invoke(Nothing, Nothing)
        End Function

        Public Property PortName As String = "COM1"
        Public Property BaudRate As Integer = 9600
        Public Property DataBits As Integer = 8
        Public Property StopBits As StopBits = StopBits.One
        Public Property Parity As Parity = Parity.None
        Public Property Handshake As Handshake = Handshake.None
        Public Property Encoding As Global.System.Text.Encoding = Global.System.Text.Encoding.ASCII
        Public Property ReadTimeout As Integer = -1
        Public Property ReceivedBytesThreshold As Integer = 1

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return Descritor >= 0
            End Get
        End Property

        Public Sub Open()
            Descritor = open(PortName, O_RDWR Or O_NOCTTY Or O_NONBLOCK)
            If Descritor < 0 Then Throw New Global.System.IO.IOException("Não foi possível abrir a porta " & PortName)
        End Sub

        Public Function ReadExisting() As String
            Dim Buffer(4095) As Byte, Lidos As New Global.System.IO.MemoryStream
            Do
                Dim N As Integer = read(Descritor, Buffer, New IntPtr(Buffer.Length)).ToInt32()
                If N <= 0 Then Exit Do
                Lidos.Write(Buffer, 0, N)
            Loop
            Return Encoding.GetString(Lidos.ToArray())
        End Function

        Public Sub Write(ByVal Texto As String)
            Dim Bytes As Byte() = Encoding.GetBytes(Texto)
            write(Descritor, Bytes, New IntPtr(Bytes.Length))
        End Sub
    End Class
End Namespace
