''' <summary>
''' xUnit tests that fix the outputs of the check-digit, number-in-words, parsing, casing and
''' base-conversion helpers against literal values. Most tests build a fresh helper and call it
''' directly. AlterCase, ConverteBasesNumericas and ConverteFormato are also checked for state that
''' one call leaves for later properties to read. The date test alone changes the thread's culture,
''' and it restores that culture in Finally so later tests on the same thread parse as before.
''' </summary>
Public Class DACTestes
    <Fact>
    Public Sub Modulos10_11e100()
        ' The expected 4 and 9 agree with weights 2,1 (mod 10) and 2 to 9 (mod 11) taken from the
        ' right. For 261533 the mod-10 digit sum is 6+3+1+1+3+2 = 16, so 10 - 6 = 4. The mod-11
        ' sum is 90, which leaves remainder 2, so 11 - 2 = 9.
        Dim D As New DAC(261533)
        Assert.Equal("4", D.Modulo10)
        Assert.Equal("9", D.Modulo11)
        Assert.Equal("10", D.Modulo100)
        Assert.Equal("0", D.Modulo10(19))
    End Sub

    <Fact>
    Public Sub Modulo11ComRestos0e1DaZero()
        Dim D As New DAC()
        ' For 14 the weighted sum is 4*2 + 1*3 = 11, which leaves remainder 0. For 6 it is 12,
        ' which leaves remainder 1. Both would give 11 or 10, and both are expected as 0.
        Assert.Equal("0", D.Modulo11(14))
        Assert.Equal("0", D.Modulo11(6))
        Assert.Equal("00", D.Modulo100(0))
    End Sub
End Class

Public Class ExtensoTestes
    ''' <summary>
    ''' The cases pin the joining rule: "e" follows mil for 1001 and 1100 but not for 1234. The case
    ''' 3.75 reads as três, so the fraction is dropped rather than rounded.
    ''' </summary>
    <Theory>
    <InlineData(0, "zero")>
    <InlineData(21, "vinte e um")>
    <InlineData(100, "cem")>
    <InlineData(101, "cento e um")>
    <InlineData(999, "novecentos e noventa e nove")>
    <InlineData(1000, "mil")>
    <InlineData(1001, "mil e um")>
    <InlineData(1100, "mil e cem")>
    <InlineData(1234, "mil duzentos e trinta e quatro")>
    <InlineData(1000000, "um milhão")>
    <InlineData(2000001, "dois milhões e um")>
    <InlineData(3.75, "três")>
    Public Sub NumeroPorExtenso(Valor As Double, Esperado As String)
        Assert.Equal(Esperado, New Extenso().ValorExtenso(Valor))
    End Sub

    ''' <summary>
    ''' In money mode the value is taken to the cent, so 2.999 becomes três reais, unlike 3.75
    ''' above.
    ''' </summary>
    <Theory>
    <InlineData(1, "um real")>
    <InlineData(2.5, "dois reais e cinqüenta centavos")>
    <InlineData(0.01, "um centavo")>
    <InlineData(1000000, "um milhão de reais")>
    <InlineData(2.999, "três reais")>
    Public Sub DinheiroPorExtenso(Valor As Double, Esperado As String)
        Dim E As New Extenso()
        E.TipoDinheiro = True
        Assert.Equal(Esperado, E.ValorExtenso(Valor))
    End Sub
End Class

Public Class FuncoesGeraisTestes
    Private F As New FuncoesGerais()

    <Fact>
    Public Sub CToDCompletaADataEmPtBR()
        Dim Cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        Try
            Assert.Equal(New Date(2024, 3, 15), F.CToD("15/03/2024"))
            ' A date without a year takes the current year. A trailing slash with no year is
            ' expected as 2001.
            Assert.Equal(New Date(Today.Year, 3, 15), F.CToD("15/03"))
            Assert.Equal(New Date(2001, 3, 15), F.CToD("15/03/"))
            Assert.Equal(Today, F.CToD(""))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub

    <Fact>
    Public Sub TextosENumeros()
        Assert.Equal("", F.NotNull(Nothing))
        Assert.Equal("1234.56", F.SomenteNumeros("R$ 1.234,56"))
        Assert.Equal(-1234.56, F.SVal("-1,234.56"))
        Assert.Equal("RuadaPaz", F.SuperTrim(" Rua da  Paz "))
    End Sub

    <Fact>
    Public Sub ValidaPISPASEPAceitaERecusa()
        ' The results agree with weights 3,2,9,8,7,6,5,4,3,2 on the first ten digits. 1234567890
        ' sums to 231, which leaves remainder 0, so the last digit must be 0 and 1 fails.
        Assert.True(F.ValidaPISPASEP("12345678900"))
        Assert.False(F.ValidaPISPASEP("12345678901"))
        Assert.False(F.ValidaPISPASEP("1234567890"))
        Assert.False(F.ValidaPISPASEP("00000000000"))
    End Sub

    <Fact>
    Public Sub ValidaPISPASEPComRestoUmTemDigitoZero()
        Assert.True(F.ValidaPISPASEP("12045678000"))
    End Sub
End Class

Public Class AlterCaseTestes
    <Fact>
    Public Sub NomesPropriosComPreposicoesRomanosESiglas()
        Dim A As New AlterCase()
        Assert.Equal("José da Silva", A.Convertido("JOSÉ DA SILVA"))
        Assert.Equal("José", A.PrimeiroNome)
        Assert.Equal(3, A.QuantidadePalavras)
        Assert.Equal({"JOSÉ", "DA", "SILVA"}, A.PalavrasOriginal)
        ' A connecting word is lowered only after the first word. Roman numerals and a short word
        ' such as rj come out upper-case. Each hyphen-joined part is capitalized, even De.
        Assert.Equal("Da Costa e Silva", A.Convertido("da costa e silva"))
        Assert.Equal("Pedro II", A.Convertido("pedro ii"))
        Assert.Equal("Niterói RJ", A.Convertido("NITERÓI rj"))
        Assert.Equal("Rio-De-Janeiro", A.Convertido("rio-de-janeiro"))
        Dim B As New AlterCase("MARIA DE SOUZA")
        Assert.Equal("Maria de Souza", B.Convertido)
        Assert.Equal(3, B.QuantidadePalavras)
    End Sub
End Class

Public Class BasesTestes
    <Fact>
    Public Sub BinarioHexadecimalEDecimal()
        Dim B As New ConverteBasesNumericas()
        Assert.Equal(5.0, B.BinarioParaDecimal("101"))
        Assert.Equal("5", B.ValorHexadecimal)
        Assert.Equal("000000001111", B.DecimalParaBinario(15, 12))
        B.BinarioNumeroDeCasas = 2
        Assert.Equal("1111", B.DecimalParaBinario(15))
        B.ValorHexadecimal = "1F"
        Assert.Equal(31.0, B.ValorDecimal)
    End Sub

    <Fact>
    Public Sub HexadecimalDe8000AFFFFEPositivo()
        Dim B As New ConverteBasesNumericas()
        ' Values are read unsigned, so 8000 and FFFF stay positive.
        B.ValorHexadecimal = "8000"
        Assert.Equal(32768.0, B.ValorDecimal)
        B.ValorHexadecimal = "FFFF"
        Assert.Equal(65535.0, B.ValorDecimal)
    End Sub

    <Fact>
    Public Sub TextoDesacentuaEConverteFormato()
        Assert.Equal("Sao Jose, Acao", New Texto().Desacentua("São José, Ação"))
        Dim C As New Texto.ConverteFormato()
        ' With a fixed output size of 4, each character becomes four hex digits. The same size on
        ' input splits the hex back into four-digit chunks.
        C.SaidaTamanhoFixo = 4
        Assert.Equal("00410054", C.ASCIItoHex("AT"))
        C.EntradaTamanhoFixo = 4
        Assert.Equal("AT", C.HexToASCII("00410054"))
        C.EntradaFormato = Texto.ConverteFormato.Formatos.BaseBinaria
        C.SaidaFormato = Texto.ConverteFormato.Formatos.BaseDecimal
        C.EntradaTamanhoFixo = 0
        C.SaidaCaracterSeparacao = ","
        C.Entrada = "101 11"
        Assert.Equal("5,3", C.Resultado)
    End Sub
End Class
