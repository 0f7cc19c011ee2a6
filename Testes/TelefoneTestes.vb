''' <summary>
''' The phone servers' stand-in (stubs/Telefonia) on a free loopback port, as the proxy of this
''' process; its certificate comes from stubs/Telefonia/prepara.sh.
''' </summary>
Public Class ServidorTelefonia
    Inherits ProgramaStandIn
    ''' <summary>
    ''' Passed to the server at start, and used by the tests as the valid credential and token.
    ''' </summary>
    Public Const Credencial As String = "CREDENCIAL#TESTE", Token As String = "TOKEN-TESTE"

    Public Sub New()
        MyBase.New("ServidorTelefonia.exe", String.Format("--porta {0} --dados ""{1}"" --certificado ""{2}"" --credencial {3} --token {4}",
            PortaLivre(), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "operadoras.txt"), Certificado(), Credencial, Token))
        ' The last word of the server's first line is its address. Making it the default proxy
        ' sends this process's web requests there.
        WebRequest.DefaultWebProxy = New WebProxy("http://" & PrimeiraLinha.Substring(PrimeiraLinha.LastIndexOf(" "c) + 1))
    End Sub

    Private Shared Function PortaLivre() As Integer
        ' Port 0 lets the system pick a free port, which is read and then released for the server
        ' to bind.
        Dim Livre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Livre.Start()
        PortaLivre = CType(Livre.LocalEndpoint, IPEndPoint).Port
        Livre.Stop()
    End Function

    Private Shared Function Certificado() As String
        Dim Raiz As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the output directory until a folder holding stubs is found. Trimming the
        ' trailing slash makes GetDirectoryName move up one level.
        Do Until Directory.Exists(Path.Combine(Raiz, "stubs"))
            Raiz = Path.GetDirectoryName(Raiz.TrimEnd("/"c))
        Loop
        Return Path.Combine(Raiz, "stubs/Telefonia/certs/servidor.pfx")
    End Function
End Class

Public Class TelefoneTestes
    <Fact>
    Public Sub FormataComCadaMascaraENonoDigito()
        ' An eight-digit mobile number in area 21 gains a leading 9, so 8765 becomes prefix 98765
        ' and the number counts as mobile.
        Dim T As New TelefoneNormaliza("(21) 8765-4321")
        Assert.Equal("55", T.Pais)
        Assert.Equal("21", T.Area)
        Assert.Equal("98765", T.Prefixo)
        Assert.Equal("4321", T.Sufixo)
        Assert.True(T.ECelular)
        Assert.Equal("55 (21) 98765-4321", T.Formatado)
        Assert.Equal("55-21-98765-4321", T.Formatado(TelefoneNormaliza.FormatoNumero.AreaEntreTracos))
        Assert.Equal("55 21 98765-4321", T.Formatado(TelefoneNormaliza.FormatoNumero.AreaEntreEspacos))
        Assert.Equal("(21) 98765-4321", T.Formatado(TelefoneNormaliza.FormatoNumero.AreaEntreParentesesSemPais))
        Assert.Equal("21-98765-4321", T.Formatado(TelefoneNormaliza.FormatoNumero.AreaEntreTracosSemPais))
        Assert.Equal("21 98765-4321", T.Formatado(TelefoneNormaliza.FormatoNumero.AreaEntreEspacosSemPais))
        ' ECelular with an argument also replaces the stored number, as Prefixo shows. 2555 and
        ' 5123 stay eight-digit fixed numbers.
        Assert.False(T.ECelular("21 2555-1234"))
        Assert.Equal("2555", T.Prefixo)
        Assert.False(T.ECelular("(21) 5123-4567"))
        Assert.Equal("5123", T.Prefixo)
        ' A number without an area keeps the earlier country 55 and area 21. A foreign number
        ' keeps its own country and three-digit area, and ten bare digits split into area and
        ' number.
        T.Bruto = "3333-4444"
        Assert.Equal("55 (21) 3333-4444", T.Formatado)
        T.Bruto = "+1 212 555 1234"
        Assert.Equal("1 (212) 555-1234", T.Formatado)
        T.Bruto = "2133334444"
        Assert.Equal("55 (21) 3333-4444", T.Formatado)
        Assert.Equal("5511", New TelefoneNormaliza(55, 11) With {.Bruto = "91234-5678"}.SomenteNumeros.Substring(0, 4))
    End Sub

    <Fact>
    Public Sub OperadoraEGatewayDeSMS()
        Using S As New ServidorTelefonia()
            Dim T As New TelefoneNormaliza("21 96111-2222")
            ' Asking twice gives the same answer. The operator text keeps the server's trailing
            ' space or line break.
            Assert.Equal("TIM ", T.Operadora)
            Assert.Equal("TIM ", T.Operadora)
            T.Bruto = "(21) 97000-1111"
            Assert.Equal("Vivo ", T.Operadora)
            T.Bruto = "21 96123-4567"
            Assert.Equal("Claro / Americel (Portado)" & vbNewLine, T.Operadora)
            T.Bruto = "31 3333-4444"
            Assert.Equal("Número não encontrado ", T.Operadora)
            Assert.Equal("Mensagem enviada com sucesso.", T.EnviaSMSMobilePronto("21 98765-4321", "Bom dia", ServidorTelefonia.Credencial, "u", ServidorTelefonia.Token))
            Assert.Equal("5521987654321" & vbTab & "Bom dia", File.ReadAllText(S.Log).TrimEnd())
            ' Without the credential and token, the gateway's refusal text is returned. The same
            ' holds for its replies to an empty or a 143-character message.
            Assert.Equal("Credencial inválida.", T.EnviaSMSMobilePronto("21 98765-4321", "Bom dia"))
            Assert.Equal("Mensagem vazia ou corpo inválido.", T.EnviaSMSMobilePronto("21 98765-4321", "", ServidorTelefonia.Credencial, "u", ServidorTelefonia.Token))
            Assert.Equal("Mensagem maior que 142 posições.", T.EnviaSMSMobilePronto("21 98765-4321", New String("a"c, 143), ServidorTelefonia.Credencial, "u", ServidorTelefonia.Token))
        End Using
    End Sub

    <Fact>
    Public Sub GatewayRecebeAMensagemComoEscrita()
        Using S As New ServidorTelefonia()
            ' Characters such as &, #, + and : must reach the gateway unchanged, as the log shows.
            Assert.Equal("Mensagem enviada com sucesso.", New TelefoneNormaliza().EnviaSMSMobilePronto("21 98765-4321", "Pão & leite, pedido #42: 2+2=4", ServidorTelefonia.Credencial, "u", ServidorTelefonia.Token))
            Assert.Equal("5521987654321" & vbTab & "Pão & leite, pedido #42: 2+2=4", File.ReadAllText(S.Log).TrimEnd())
        End Using
    End Sub

    <Fact>
    Public Sub Area11TemNonoDigito()
        Dim T As New TelefoneNormaliza("(11) 8765-4321")
        Assert.True(T.ECelular)
        Assert.Equal("98765", T.Prefixo)
    End Sub
End Class
