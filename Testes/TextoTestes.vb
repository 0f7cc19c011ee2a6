''' <summary>
''' Tests that fix the CRC16 result for the digits 1 to 9, and that ConverteFormato puts its
''' separator between pieces and none after the last.
''' </summary>
Public Class TextoTestes
    <Fact>
    Public Sub CRC16DeUmTexto()
        Assert.Equal("1530", New CRC16("123456789").Retorno)
    End Sub

    <Fact>
    Public Sub ConverteFormatoEmPedacosNaoTerminaComSeparador()
        Dim C As New Texto.ConverteFormato()
        C.EntradaFormato = Texto.ConverteFormato.Formatos.ASCII
        C.SaidaFormato = Texto.ConverteFormato.Formatos.BaseHexadecimal
        C.SaidaTamanhoFixo = 0
        C.SaidaCaracterSeparacao = "-"
        C.Entrada = "Ola"
        Assert.Equal("4F-6C-61", C.Resultado)
    End Sub
End Class
