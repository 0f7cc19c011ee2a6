' Stand-in (not the real thing) for the two servers TelefoneNormaliza calls: the operator lookup
' (consulta_numero.php, over HTTP) and the SMS gateway (enviasms.aspx, over HTTPS). It listens on
' 127.0.0.1 as the HTTP proxy that Mono's WebRequest is pointed at (http_proxy), so the code's
' addresses stay as they are and nothing goes to the network. For HTTPS it accepts the CONNECT
' and serves TLS with the certificate that prepara.sh made from a local test CA.
' Usage: mono ServidorTelefonia.exe --porta 8088 --dados operadoras.txt --certificado servidor.pfx
'        --credencial <credential> --token <token> [--log sms.log]
Module ServidorTelefonia
    Private Faixas As New List(Of Long())
    Private Portados As New Dictionary(Of Long, String)
    Private Certificado As Security.Cryptography.X509Certificates.X509Certificate2
    Private Credencial As String = "", Token As String = "", Log As String = "sms.log"

    Sub Main(ByVal Args As String())
        Dim Porta As Integer = 8088
        For i As Integer = 0 To Args.Length - 2 Step 2
            Select Case Args(i)
                Case "--porta" : Porta = CInt(Args(i + 1))
                Case "--dados" : LeDados(Args(i + 1))
                Case "--certificado" : Certificado = New Security.Cryptography.X509Certificates.X509Certificate2(Args(i + 1), "")
                Case "--credencial" : Credencial = Args(i + 1)
                Case "--token" : Token = Args(i + 1)
                Case "--log" : Log = Args(i + 1)
            End Select
        Next
        Dim Ouvinte As New TcpListener(IPAddress.Loopback, Porta)
        Ouvinte.Start()
        Console.WriteLine("Ouvindo em 127.0.0.1:" & Porta)
        Console.Out.Flush()
        Do
            Using Cliente As TcpClient = Ouvinte.AcceptTcpClient()
                Try
                    Atende(Cliente.GetStream())
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub LeDados(ByVal Arquivo As String)
        For Each Linha As String In File.ReadAllLines(Arquivo)
            Dim Partes() As String = Linha.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If Partes.Length = 4 AndAlso Partes(0) = "faixa" Then Faixas.Add({CLng(Partes(1)), CLng(Partes(2)), CLng(Partes(3))})
            If Partes.Length = 3 AndAlso Partes(0) = "portado" Then Portados(CLng(Partes(1))) = Partes(2)
        Next
    End Sub

    Private Sub Atende(ByVal Fluxo As Stream)
        Dim Pedido As String = LeCabecalho(Fluxo)
        Dim Alvo As String = Pedido.Split(" "c)(1)
        If Pedido.StartsWith("CONNECT ") Then
            Dim Aceite As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            Fluxo.Write(Aceite, 0, Aceite.Length)
            Dim Seguro As New Security.SslStream(Fluxo)
            Seguro.AuthenticateAsServer(Certificado)
            Fluxo = Seguro
            Alvo = LeCabecalho(Fluxo).Split(" "c)(1)
        End If
        Dim Caminho As String = New Uri(New Uri("https://localhost"), Alvo).AbsolutePath
        Dim Campos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If Alvo.Contains("?") Then
            For Each Par As String In Alvo.Substring(Alvo.IndexOf("?"c) + 1).Split("&"c)
                Dim Igual As Integer = Par.IndexOf("="c)
                If Igual < 0 Then Campos(Par) = "" Else Campos(Par.Substring(0, Igual)) = Uri.UnescapeDataString(Par.Substring(Igual + 1).Replace("+", " "))
            Next
        End If
        Dim Resposta As String = "404"
        If Caminho.EndsWith("/consulta_numero.php") Then Resposta = ConsultaNumero(If(Campos.ContainsKey("numero"), Campos("numero"), ""))
        If Caminho.EndsWith("/enviasms.aspx") Then Resposta = EnviaSMS(Campos)
        Dim Corpo As Byte() = Encoding.UTF8.GetBytes(Resposta)
        Dim Cabecalho As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & Corpo.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        Fluxo.Write(Cabecalho, 0, Cabecalho.Length)
        Fluxo.Write(Corpo, 0, Corpo.Length)
        Fluxo.Flush()
        Fluxo.Close()
    End Sub

    ''' <summary>Reads an HTTP request head and returns its first line.</summary>
    Private Function LeCabecalho(ByVal Fluxo As Stream) As String
        Dim Texto As New StringBuilder
        Do Until Texto.ToString().EndsWith(vbCrLf & vbCrLf)
            Dim B As Integer = Fluxo.ReadByte()
            If B < 0 Then Exit Do
            Texto.Append(ChrW(B))
        Loop
        Return Texto.ToString().Split({vbCrLf}, StringSplitOptions.None)(0)
    End Function

    ''' <summary>"1#code" for a ported number, "0#code" otherwise; 99 for a number in no range.</summary>
    Private Function ConsultaNumero(ByVal Numero As String) As String
        Dim Valor As Long = 0
        Long.TryParse(Numero, Valor)
        If Portados.ContainsKey(Valor) Then Return "1#" & Portados(Valor) & "#"
        For Each Faixa As Long() In Faixas
            If Valor >= Faixa(0) AndAlso Valor <= Faixa(1) Then Return "0#" & Faixa(2) & "#"
        Next
        Return "0#99#"
    End Function

    ''' <summary>Checks a request as the gateway's table of replies describes; a good one goes to the log.</summary>
    Private Function EnviaSMS(ByVal Campos As Dictionary(Of String, String)) As String
        Dim Campo = Function(Nome As String) If(Campos.ContainsKey(Nome), Campos(Nome), "")
        Dim Celular As String = Campo("MOBILE")
        If Campo("CREDENCIAL") <> Credencial OrElse Campo("TOKEN") <> Token Then Return "001"
        If Not (Celular.Length = 12 OrElse Celular.Length = 13) OrElse Not Celular.All(AddressOf Char.IsDigit) Then Return "005"
        If Campo("SEND_PROJECT") <> "S" AndAlso Campo("SEND_PROJECT") <> "N" Then Return "007"
        If Campo("MESSAGE") = "" Then Return "013"
        If Campo("MESSAGE").Length > 142 Then Return "008"
        File.AppendAllText(Log, Celular & vbTab & Campo("MESSAGE") & vbLf)
        Return "000"
    End Function
End Module
