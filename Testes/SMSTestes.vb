''' <summary>Starts the modem stand-in (stubs/Modem) on a pseudo-terminal and stops it at the end.</summary>
Public Class Modem
    Implements IDisposable
    Public ReadOnly Porta As String
    Public ReadOnly Log As String = Path.GetTempFileName()
    Private Processo As Process

    Public Sub New(ByVal Ucs2 As Boolean)
        Dim Inicio As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ModemGSM.exe") & """ --log """ & Log & """" & If(Ucs2, " --ucs2", ""))
        Inicio.UseShellExecute = False
        Inicio.RedirectStandardOutput = True
        Processo = Process.Start(Inicio)
        Porta = Processo.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Processo.Kill()
        Processo.WaitForExit()
        File.Delete(Log)
    End Sub
End Class

Public Class SMSTestes
    <Fact>
    Public Sub EnviaEDefineSMSCEmTextoDireto()
        Using M As New Modem(False)
            Dim S As New SMS(M.Porta)
            Dim Troca As String = S.Envia("(21) 98765-4321", "Bom dia, teste")
            Assert.Equal("Ok", S.Resultado)
            Assert.Contains("AT+CMSS=0", Troca)
            Assert.Equal("+5521987654321" & vbTab & "+552191105300" & vbTab & "Bom dia, teste", File.ReadAllText(M.Log).TrimEnd())
            Dim Vivo As String = S.ListaSMSC(0).Codigo
            Assert.Contains("AT+CSCA=""" & Vivo & """,145", S.DefineSMSC(Vivo))
            S.NumeroSMSC.ToString()
            Assert.Equal(Vivo, S.Resultado)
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
            Assert.Contains("AT+CMGW=""002B", S.Retorno)
            Assert.Equal("+552191234567" & "8" & vbTab & "+552191105300" & vbTab & "Bom dia", File.ReadAllText(M.Log).TrimEnd())
            S.DefineSMSC("+551181136200")
            S.NumeroSMSC.ToString()
            Assert.Equal("+551181136200", S.Resultado)
        End Using
    End Sub
End Class
