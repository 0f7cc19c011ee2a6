''' <summary>Each port plays the printer as a file of its name in the working directory (stubs/Impressora).</summary>
Public Class ImpressaoTestes
    ''' <summary>
    ''' Reads what a port received in code page 850, then deletes the file so each port name starts
    ''' empty in the next test.
    ''' </summary>
    Private Function Impresso(ByVal Porta As String) As String
        Dim Texto As String = File.ReadAllText(Porta, Text.Encoding.GetEncoding(850))
        File.Delete(Porta)
        Return Texto
    End Function

    <Fact>
    Public Sub MatricialImprimeNaPortaLPT()
        Dim P As New ImpressaoMatricial()
        ' The port is given in lower case, but the file written is LPT7:. Text sent after Fim is
        ' not written.
        Assert.True(P.Inicio("lpt7:"))
        P.Imprime(P.NegritoOn & "Nome")
        P.ImprimeMaisLF(P.NegritoOff)
        ' Column 6 puts abc after five spaces. The next call leaves three spaces after abc, so xy
        ' starts at column 12.
        P.ImprimeNaColuna(6, "abc")
        P.ImprimeNaColunaMaisLF(4, "xy")
        P.ImprimeMaisLF(P.Comprimido & "fim")
        P.ImprimeMaisLF("Ação")
        P.Fim()
        P.Imprime("descartado")
        Assert.Equal(ChrW(27) & "ENome" & ChrW(27) & "F" & vbLf & "     abc   xy" & vbLf & ChrW(15) & "fim" & vbLf & "Ação" & vbLf, Impresso("LPT7:"))
        Assert.Throws(Of Exception)(Function() P.Inicio("COM1"))
    End Sub

    <Fact>
    Public Sub EtiquetasEmCarreirasNaImpressora()
        ' The expected text shows two labels per row, each a leading space plus five characters.
        ' Copias, set after Ana, applies only to Bia, which is printed twice. Finaliza(1) ends the
        ' output with Vazia, a blank full-width row.
        Dim E As New ImpressaoEtiqueta(2, 5, 2, 0, 1, 1, "LPT8:")
        E.AdicionaEtiqueta("Ana" & vbNewLine & "Rua São João")
        E.Copias = 2
        E.AdicionaEtiqueta({"Bia"})
        E.Finaliza(1)
        Dim Vazia As String = Space(12) & vbLf & Space(12) & vbLf & vbLf
        Assert.Equal(" Ana   Bia  " & vbLf & " Rua S      " & vbLf & vbLf & " Bia  " & vbLf & "      " & vbLf & vbLf & Vazia, Impresso("LPT8:"))
    End Sub

    <Fact>
    Public Sub AdicaoInformaSeOTextoFoiCortado()
        Dim E As New ImpressaoEtiqueta(2, 5, 1, 0, 0, 0, "LPT5:")
        Assert.Equal(ImpressaoEtiqueta.Resultado.Adicionado, E.AdicionaEtiqueta("Ana" & vbNewLine & "Rua"))
        ' Lines longer than five characters, or more lines than the label holds, are still added
        ' but report Truncado.
        Assert.Equal(ImpressaoEtiqueta.Resultado.Truncado, E.AdicionaEtiqueta("Ana" & vbNewLine & "Rua São João"))
        Assert.Equal(ImpressaoEtiqueta.Resultado.Truncado, E.AdicionaEtiqueta({"a", "b", "c"}))
        Assert.Equal(ImpressaoEtiqueta.Resultado.Adicionado, E.AdicionaLinha("12345"))
        Assert.Equal(ImpressaoEtiqueta.Resultado.Truncado, E.AdicionaLinha("123456"))
        E.Finaliza()
        Impresso("LPT5:")
    End Sub

    <Fact>
    Public Sub EtiquetasComprimidasEPadrao()
        Dim C As New ImpressaoEtiqueta(1, 3, 0, 0, 0, 0, True, "LPT9:")
        C.AdicionaEtiqueta("a")
        C.Finaliza()
        ' True makes the first line start with the compressed code. The default layout gives
        ' 170-character lines and nine pieces after the split.
        Dim Linhas() As String = Impresso("LPT9:").Split(vbLf)
        Assert.Equal(ChrW(15) & "a  ", Linhas(0))
        Dim D As New ImpressaoEtiqueta("LPT6:")
        D.Copias = 3
        D.AdicionaEtiqueta("x")
        D.Finaliza()
        Linhas = Impresso("LPT6:").Split(vbLf)
        Assert.Equal(170, Linhas(0).Length)
        Assert.Equal(3 + 5 + 1, Linhas.Length)
    End Sub

    <Fact>
    Public Sub ModoTesteGravaEtiqTxtEmLinhasDoMesmoTamanho()
        Dim Arquivo As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Etiq.txt")
        ' Old content is written first, so the line count shows that test mode replaces the file
        ' rather than appending to it.
        File.WriteAllText(Arquivo, "de outra vez" & vbNewLine)
        Dim E As New ImpressaoEtiqueta()
        E.ModoTeste = True
        E.Margem = 2
        E.TestaImpressao()
        Dim Linhas() As String = File.ReadAllLines(Arquivo)
        Assert.Equal(2 * (5 + 3), Linhas.Length)
        ' Margin 2 indents each line, so the ruler starts after two spaces and non-empty lines are
        ' 172 characters.
        Assert.Equal("  *+.+.+.+.1", Linhas(0).Substring(0, 12))
        Assert.All(Linhas.Where(Function(L) L <> ""), Sub(L) Assert.Equal(2 + 3 * 50 + 2 * 10, L.Length))
        File.Delete(Arquivo)
    End Sub
End Class
