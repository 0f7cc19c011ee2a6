''' <summary>
''' Tests CEP and CEP.PlanoMaquina against the sample database that BaseCEP.Arquivo builds once per
''' run. Searches are stateful: criteria such as PesquisaUF, the Criterio flags or
''' ResultadoLinhasPorPagina are set first, and assigning PesquisaLogradouro or PesquisaCEP then
''' runs the query that ListaLogradouros and LogradouroAtual report. Every count, code and name
''' asserted here comes from the rows in CEP.sql, so changing that data means updating these
''' expectations.
''' </summary>
Public Class CEPTestes
    <Fact>
    Public Sub ListaEstadosCidadesEBairros()
        Dim C As New CEP(BaseCEP.Arquivo())
        Assert.True(C.ConexaoBemSucedida)
        Dim UF As DataTable = C.ListaUF
        Assert.Equal(27, UF.Rows.Count)
        ' The list is ordered so that RJ sits at index 18 of the 27 states. Exibe joins the
        ' abbreviation and the name with " - ".
        Assert.Equal("RJ - Rio de Janeiro", UF.Rows(18)("Exibe"))
        C.PesquisaUF = "RJ"
        Dim Cidades As DataTable = C.ListaLocalidades
        Assert.Equal({"Niterói", "Petrópolis", "Rio de Janeiro"}, Cidades.Rows.Cast(Of DataRow).Select(Function(R) R("Nome")).ToArray())
        ' Checks the type as well as the value, so a change in how Codigo is read from the
        ' database fails here.
        Assert.IsType(Of Integer)(Cidades.Rows(2)("Codigo"))
        Assert.Equal("20000-000", Cidades.Rows(2)("CEP"))
        C.PesquisaLocalidadeCodigo = 7043
        Assert.Contains("Copacabana", C.ListaBairros.Rows.Cast(Of DataRow).Select(Function(R) CStr(R("Nome"))))
    End Sub

    <Fact>
    Public Sub CodigosDaoOsNomesDaCidadeEDoBairro()
        Dim C As New CEP(BaseCEP.Arquivo())
        C.PesquisaUF = "RJ"
        C.PesquisaLocalidadeCodigo = 6915
        Assert.Equal("Niterói", C.PesquisaLocalidadeNome)
        ' A code with no match for the current search gives String.Empty, not an exception.
        C.PesquisaBairroCodigo = 11880
        Assert.Equal("Icaraí", C.PesquisaBairroNome)
        C.PesquisaBairroCodigo = 12205
        Assert.Equal(String.Empty, C.PesquisaBairroNome)
    End Sub
End Class

Public Class CEPPesquisaTestes
    <Fact>
    Public Sub PesquisaLogradouroPeloInicioDoNomeComCriterios()
        Dim C As New CEP(BaseCEP.Arquivo())
        C.PesquisaUF = "RJ"
        C.PesquisaLogradouro = "Rio"
        ' "Rio" matches from the start of the name, giving two rows; LogradouroAtual then holds
        ' the first of them.
        Assert.Equal(2, C.ListaLogradouros.Rows.Count)
        Assert.Equal("Avenida Rio Branco", C.LogradouroAtual.Endereco)
        Assert.Equal("até 99/100", C.LogradouroAtual.Complemento)
        C.PesquisaUF = "SP"
        C.PesquisaLogradouro = "Rio"
        Assert.Equal(0, C.ListaLogradouros.Rows.Count)
        ' With no rows, LogradouroAtual still exists and has an empty Endereco.
        Assert.Equal("", C.LogradouroAtual.Endereco)
        ' With CriterioUF off, the state filter is dropped and the search covers every state.
        C.CriterioUF = False
        C.PesquisaLogradouro = "A"
        Assert.Equal(2, C.ListaLogradouros.Rows.Count)
        C.CriterioUF = True
        C.CriterioLocalidade = True
        C.PesquisaLocalidadeCodigo = 9668
        C.CriterioBairro = True
        C.PesquisaBairroCodigo = 1133
        ' An empty prefix lists every logradouro that passes the UF, localidade and bairro
        ' criteria together.
        C.PesquisaLogradouro = ""
        Assert.Equal({"Augusta", "Teodoro Sampaio"}, C.ListaLogradouros.Rows.Cast(Of DataRow).Select(Function(R) R("Logradouro")).ToArray())
        Dim L As CEP.Logradouro = C.DefineLogradouro(0)
        ' Row 0 is Augusta. It starts in Bela Vista and ends in bairro 1133, so it matches the
        ' bairro criterion through its end bairro.
        Assert.Equal("Bela Vista", L.BairroInicio)
        Assert.Equal("Pinheiros", L.BairroFim)
        Assert.Equal(1133, L.BairroFimCodigo)
        C.ResultadoLinhasPorPagina = 1
        ' The same search is run again so that the page size of 1 takes effect.
        C.PesquisaLogradouro = ""
        Assert.Equal(1, C.ListaLogradouros.Rows.Count)
    End Sub

    <Fact>
    Public Sub PesquisaPorCEPDeCincoOitoENoveCaracteres()
        Dim C As New CEP(BaseCEP.Arquivo())
        ' CEP accepts the 9-character form with a hyphen and the 8-digit form. Both read back with
        ' the hyphen.
        C.PesquisaCEP = "20040-020"
        Assert.Equal(1, C.ListaLogradouros.Rows.Count)
        Assert.Equal("20040-020", C.PesquisaCEP)
        C.PesquisaCEP = "22020001"
        Assert.Equal("Avenida Nossa Senhora de Copacabana", C.LogradouroAtual.Endereco)
        ' Five digits act as a prefix, and here they match two logradouros.
        C.PesquisaCEP = "20010"
        Assert.Equal(2, C.ListaLogradouros.Rows.Count)
        ' A non-digit character finds nothing, and LogradouroAtual is left with an empty CEP.
        C.PesquisaCEP = "2001A"
        Assert.Equal("", C.LogradouroAtual.CEP)
    End Sub

    <Fact>
    Public Sub ModoOnlineUsaOServidor()
        BaseCEP.Arquivo()
        Dim C As New CEP("")
        Assert.Equal("(Internet)", C.BancoDeDados)
        C.PesquisaUF = "RJ"
        C.PesquisaCEP = "20040020"
        Assert.Equal("até 99/100", C.LogradouroAtual.Complemento)
    End Sub

    <Fact>
    Public Sub ArquivoAusenteFalhaAConexao()
        ' A missing file makes the constructor throw; it does not return an object with a failed
        ' connection.
        Dim Erro As Exception = Assert.ThrowsAny(Of Exception)(Function() New CEP(Path.Combine(Path.GetTempPath(), "nao-existe.mdb")))
        Assert.StartsWith("Não foi possível se conectar", Erro.Message)
    End Sub

    <Fact>
    Public Sub PlanoMaquinaDetalhadoCarregaAsFaixasDoServidor()
        BaseCEP.Arquivo()
        Dim P As New CEP.PlanoMaquina(CEP.PlanoMaquina.ModoOperacao.Detalhado)
        P.CEP = "22410-002"
        Assert.Equal(23, P.PMCodigo)
        ' In Detalhado mode the description joins the etiqueta and the centralizador with " # ".
        ' 22410-002 lies in 22000-000 to 22599-999, which is range 23.
        Assert.Equal("CIDADE NOVA - CID / LOCAL # CTC CIDADE NOVA", P.PMDescricao)
        Assert.Equal("22000-000", P.PMInicio)
        Assert.Equal("22599-999", P.PMFim)
        Assert.Equal("CIDADE NOVA - CID / LOCAL", P.PMEtiqueta)
        Assert.Equal("CTC CIDADE NOVA", P.PMCentralizador)
        Assert.Equal("NOVA IGUAÇU / LOCAL # CTC NOVA IGUAÇU", P.PlanoMaquinaNome(36))
    End Sub
End Class

Public Class CEPFormatoEPlanoTestes
    <Fact>
    Public Sub DefineLogradouroEmMaiusculasESemAcentos()
        Dim C As New CEP(BaseCEP.Arquivo())
        ' "Sao Jose" finds "São José", so the search ignores accents.
        C.PesquisaLogradouro = "Sao Jose"
        Dim L As CEP.Logradouro = C.DefineLogradouro(0, True, False)
        Assert.Equal("RUA SAO JOSE", L.Endereco)
        Assert.Equal("CENTRO", L.BairroInicio)
        C.LetrasMaiusculas = False
        C.LetrasAcentuadas = True
        ' Assigning LogradouroIndice again renders the same row with the new case and accent
        ' settings.
        C.LogradouroIndice = 0
        Assert.Equal("Rua São José", C.LogradouroAtual.Endereco)
    End Sub

    <Fact>
    Public Sub PlanoMaquinaReduzidoResolveOCEP()
        Dim P As New CEP.PlanoMaquina("20040020")
        Assert.Equal(3, P.PMCodigo)
        Assert.Equal("CIDADE NOVA - CID / LOCAL", P.PMDescricao)
        Assert.Equal("CIDADE NOVA - CID / LOCAL", P.PMEtiqueta)
        Assert.Equal("CIDADE NOVA - CID / LOCAL", P.PMCentralizador)
        Assert.Equal("20000-000", P.PMInicio)
        Assert.Equal("20699-999", P.PMFim)
        ' Besides returning 8, PlanoMaquinaFaixa moves the PM fields to that range, as the next
        ' assert on PMEtiqueta shows.
        Assert.Equal(8, P.PlanoMaquinaFaixa("23800-000"))
        Assert.Equal("NOVA IGUAÇU / ESTADUAL", P.PMEtiqueta)
        Assert.Equal("BENFICA B / LOCAL", P.PlanoMaquinaNome("22770-000"))
        Assert.Equal("NOVA IGUAÇU / LOCAL", P.PlanoMaquinaNome(7))
        ' A CEP outside every range gives 0, and a malformed one gives an empty name.
        Assert.Equal(0, P.PlanoMaquinaFaixa("01310-000"))
        Assert.Equal("", P.PlanoMaquinaNome("123"))
        Assert.Equal(8, P.PlanoDeMaquinaDirecoes.Rows.Count)
        Assert.Equal(19, P.PlanoDeMaquinaFaixas.Rows.Count)
    End Sub
End Class
