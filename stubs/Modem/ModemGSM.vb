' Stand-in (not the real thing) for a GSM modem on a serial port, the device that SMS talks to.
' It opens a pseudo-terminal, prints the path of its serial side (give it to SMS.PortaSerial) and
' answers the AT commands SMS sends as a modem does: AT, AT+CMGD=1,4, AT+CMGF=1, AT+CSCA? and
' AT+CSCA="<number>",145, AT+CMGW="<phone>" with the text up to Ctrl-Z (stored from slot 1 on),
' AT+CMSS=<index>. A sent message goes, as one line "phone<TAB>SMSC<TAB>text", to the log file;
' nothing is sent anywhere.
' Usage: mono ModemGSM.exe [--ucs2] [--log <file>] [--smsc <number>]
' --ucs2 makes numbers and texts travel as 4 hex digits per character, as a modem in UCS2 does.
Module ModemGSM
    <DllImport("libc", SetLastError:=True)> Private Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc")> Private Function tcsetattr(ByVal fd As Integer, ByVal acao As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function read(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc", SetLastError:=True)> Private Function write(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function

    Private Const O_RDWR As Integer = 2, O_NOCTTY As Integer = &H100
    Private Ucs2 As Boolean = False
    Private Log As String = "modem.log"
    Private Smsc As String = "+552191105300"
    Private Memoria As New SortedDictionary(Of Integer, String())
    Private Referencia As Integer = 0
    Private Terminal As Integer

    Sub Main(ByVal Args As String())
        For i As Integer = 0 To Args.Length - 1
            Select Case Args(i)
                Case "--ucs2" : Ucs2 = True
                Case "--log" : i += 1 : Log = Args(i)
                Case "--smsc" : i += 1 : Smsc = Args(i)
            End Select
        Next
        Terminal = posix_openpt(O_RDWR Or O_NOCTTY)
        If Terminal < 0 OrElse grantpt(Terminal) <> 0 OrElse unlockpt(Terminal) <> 0 Then
            Console.Error.WriteLine("Não foi possível abrir um pseudoterminal")
            Environment.Exit(1)
        End If
        ' Raw line: no echo, no line editing, bytes pass as they are.
        Dim Termios(255) As Byte
        tcgetattr(Terminal, Termios)
        cfmakeraw(Termios)
        tcsetattr(Terminal, 0, Termios)
        Console.WriteLine(Marshal.PtrToStringAnsi(ptsname(Terminal)))
        Console.Out.Flush()

        Dim Buffer(1023) As Byte, Entrada As New StringBuilder, Telefone As String = Nothing
        Do
            Dim Lidos As Integer = read(Terminal, Buffer, New IntPtr(Buffer.Length)).ToInt32()
            If Lidos <= 0 Then
                ' No one has the serial side open yet (or any more).
                Threading.Thread.Sleep(50)
                Continue Do
            End If
            For Each Caracter As Char In Encoding.ASCII.GetChars(Buffer, 0, Lidos)
                If Caracter = ChrW(26) Then
                    If Telefone Is Nothing Then
                        Responde(vbCrLf & "ERROR" & vbCrLf)
                    Else
                        Dim Indice As Integer = 1
                        While Memoria.ContainsKey(Indice) : Indice += 1 : End While
                        Memoria(Indice) = {Telefone, Decodifica(Entrada.ToString())}
                        Responde(vbCrLf & "+CMGW: " & Indice & vbCrLf & vbCrLf & "OK" & vbCrLf)
                    End If
                    Telefone = Nothing
                    Entrada.Clear()
                ElseIf Caracter = vbCr AndAlso Telefone Is Nothing Then
                    Telefone = Comando(Entrada.ToString().Trim())
                    Entrada.Clear()
                ElseIf Caracter <> vbLf OrElse Entrada.Length > 0 Then
                    Entrada.Append(Caracter)
                End If
            Next
        Loop
    End Sub

    ''' <summary>Answers one command line; returns the phone when the modem waits for a message text.</summary>
    Private Function Comando(ByVal Linha As String) As String
        Dim Parametro As String = ""
        Dim Aspas As Integer = Linha.IndexOf(""""c)
        If Aspas >= 0 Then Parametro = Decodifica(Linha.Substring(Aspas + 1, Linha.IndexOf(""""c, Aspas + 1) - Aspas - 1))
        Select Case True
            Case Linha = ""
            Case Linha = "AT", Linha = "AT+CMGF=1"
                Responde(vbCrLf & "OK" & vbCrLf)
            Case Linha = "AT+CMGD=1,4"
                Memoria.Clear()
                Responde(vbCrLf & "OK" & vbCrLf)
            Case Linha = "AT+CSCA?"
                Responde(vbCrLf & "+CSCA: """ & Codifica(Smsc) & """,145" & vbCrLf & vbCrLf & "OK" & vbCrLf)
            Case Linha.StartsWith("AT+CSCA=") AndAlso Numero(Parametro)
                Smsc = Parametro
                Responde(vbCrLf & "OK" & vbCrLf)
            Case Linha.StartsWith("AT+CMGW=") AndAlso Numero(Parametro)
                Responde(vbCrLf & "> ")
                Return Parametro
            Case Linha.StartsWith("AT+CMGW=")
                Responde(vbCrLf & "+CMS ERROR: 304" & vbCrLf)
            Case Linha.StartsWith("AT+CMSS=")
                Dim Indice As Integer = CInt(Val(Linha.Substring(8)))
                If Memoria.ContainsKey(Indice) Then
                    File.AppendAllText(Log, Memoria(Indice)(0) & vbTab & Smsc & vbTab & Memoria(Indice)(1) & vbLf)
                    Referencia += 1
                    Responde(vbCrLf & "+CMSS: " & Referencia & vbCrLf & vbCrLf & "OK" & vbCrLf)
                Else
                    Responde(vbCrLf & "+CMS ERROR: 321" & vbCrLf)
                End If
            Case Else
                Responde(vbCrLf & "ERROR" & vbCrLf)
        End Select
        Return Nothing
    End Function

    Private Function Numero(ByVal Texto As String) As Boolean
        Return Texto.TrimStart("+"c).Length > 0 AndAlso Texto.TrimStart("+"c).All(AddressOf Char.IsDigit)
    End Function

    Private Function Codifica(ByVal Texto As String) As String
        If Not Ucs2 Then Return Texto
        Return String.Concat(Texto.Select(Function(C) AscW(C).ToString("X4")))
    End Function

    Private Function Decodifica(ByVal Texto As String) As String
        If Not Ucs2 Then Return Texto
        Dim Saida As New StringBuilder
        For i As Integer = 0 To Texto.Length - 4 Step 4
            Saida.Append(ChrW(Convert.ToInt32(Texto.Substring(i, 4), 16)))
        Next
        Return Saida.ToString()
    End Function

    Private Sub Responde(ByVal Texto As String)
        Dim Bytes As Byte() = Encoding.ASCII.GetBytes(Texto)
        write(Terminal, Bytes, New IntPtr(Bytes.Length))
    End Sub
End Module
