''' <summary>A stand-in program of stubs/ run by Mono for one test: its first line of output is read, and it is stopped at the end.</summary>
Public MustInherit Class ProgramaStandIn
    Implements IDisposable
    ''' <summary>
    ''' A temporary file passed to the program as --log. It receives what the program records, and
    ''' Dispose removes it.
    ''' </summary>
    Public ReadOnly Log As String = Path.GetTempFileName()
    Protected ReadOnly PrimeiraLinha As String
    Private Processo As Process

    Protected Sub New(ByVal Programa As String, ByVal Argumentos As String)
        Dim Inicio As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Programa) & """ --log """ & Log & """ " & Argumentos)
        Inicio.UseShellExecute = False
        Inicio.RedirectStandardOutput = True
        Processo = Process.Start(Inicio)
        ' Blocks until the program prints its first line, so the constructor returns only after
        ' that line exists.
        PrimeiraLinha = Processo.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting for the exit after Kill lets the log file be deleted once the program has
        ' stopped.
        Processo.Kill()
        Processo.WaitForExit()
        File.Delete(Log)
    End Sub
End Class

''' <summary>The modem stand-in (stubs/Modem) on a pseudo-terminal; Porta is its serial side.</summary>
Public Class Modem
    Inherits ProgramaStandIn

    Public Sub New(ByVal Ucs2 As Boolean, Optional ByVal Argumentos As String = "")
        MyBase.New("ModemGSM.exe", If(Ucs2, "--ucs2 ", "") & Argumentos)
    End Sub

    Public ReadOnly Property Porta As String
        Get
            Return PrimeiraLinha
        End Get
    End Property
End Class

Public Class SMSTestes
    <Fact>
    Public Sub EnviaEDefineSMSCEmTextoDireto()
        Using M As New Modem(False)
            Dim S As New SMS(M.Porta)
            ' The log is expected to hold the number with +55 and no punctuation. Envia returns
            ' the command exchange, and Resultado holds Ok.
            Dim Troca As String = S.Envia("(21) 98765-4321", "Bom dia, teste")
            Assert.Equal("Ok", S.Resultado)
            Assert.Contains("AT+CMSS=1", Troca)
            Assert.Equal("+5521987654321" & vbTab & "+552191105300" & vbTab & "Bom dia, teste", File.ReadAllText(M.Log).TrimEnd())
            Dim Vivo As String = S.ListaSMSC(0).Codigo
            Assert.Contains("AT+CSCA=""" & Vivo & """,145", S.DefineSMSC(Vivo))
            ' Reading NumeroSMSC is what sets Resultado to the number, hence the discarded
            ' ToString.
            S.NumeroSMSC.ToString()
            Assert.Equal(Vivo, S.Resultado)
            ' A number such as abc is still sent, and the modem's error text ends up in Resultado.
            S.Envia("abc", "x")
            Assert.StartsWith("+CMS ERROR: 321", S.Resultado)
            Assert.NotNull(S.ListaPortas)
            Assert.True(S.TempoDecorrido > TimeSpan.Zero)
        End Using
    End Sub

    <Fact>
    Public Sub EnviaELeSMSCEmHexadecimal()
        Using M As New Modem(True)
            Dim S As New SMS(M.Porta)
            S.Envia("21 91234-5678", "Bom dia")
            Assert.Equal("Ok", S.Resultado)
            ' In UCS2 mode the recipient in AT+CMGW is written in hex, yet the log shows the plain
            ' number.
            Assert.Contains("AT+CMGW=""002B", S.Retorno)
            Assert.Equal("+552191234567" & "8" & vbTab & "+552191105300" & vbTab & "Bom dia", File.ReadAllText(M.Log).TrimEnd())
            S.DefineSMSC("+551181136200")
            S.NumeroSMSC.ToString()
            Assert.Equal("+551181136200", S.Resultado)
        End Using
    End Sub

    <Fact>
    Public Sub EnviaComModemSemSMSC()
        ' With no SMSC set on the modem, sending still succeeds.
        Using M As New Modem(False, "--smsc """"")
            Dim S As New SMS(M.Porta)
            S.Envia("(21) 98765-4321", "Oi")
            Assert.Equal("Ok", S.Resultado)
        End Using
    End Sub

    <Fact>
    Public Sub DefineSMSCEmHexadecimalComoPrimeiraChamada()
        Using M As New Modem(True)
            Dim S As New SMS(M.Porta)
            ' Defining the SMSC before any other call must also work in hex mode.
            S.DefineSMSC("+551181136200")
            Assert.Equal("Ok", S.Resultado)
            S.NumeroSMSC.ToString()
            Assert.Equal("+551181136200", S.Resultado)
        End Using
    End Sub
End Class
