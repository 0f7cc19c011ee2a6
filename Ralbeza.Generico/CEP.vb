Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Partial Public Class CEP
	''' <summary>
	''' One connection, command and adapter serve every query. Each Monta method overwrites
	''' Cm.CommandText before its Fill, so the command only ever holds the last query built.
	''' </summary>
	Private CnCEP As New OleDbConnection
	Private Cm As New OleDbCommand("SELECT * FROM LOG_FAIXA_UF", CnCEP)
	Private DA As New OleDbDataAdapter(Cm)
	Private DS As New DataSet("CEP")
	''' <summary>
	''' "" or "Internet" makes ConectaBD choose the source itself and replace this value with
	''' "(local)" or "(Internet)". MontaLogradouro tests for "(Internet)" to pick the SQL dialect.
	''' </summary>
	Private vBD As String = "Internet"
	Private BDConectado As Boolean = False		' Informa se a última tentativa de conexão foi bem sucedida
	Private vUF As String = "RJ"
	Private vLocal As String = "Rio de Janeiro"
	Private vLocalCodigo As Integer = 7043
	Private vBairro As String = "Centro"
	Private vBairroCodigo As Integer = 12175
    Private vPesquisa As String = String.Empty
    Private vLinhasPagina As Integer = 100
    Private vPagina As Integer = 1
    Private vCEP As String = String.Empty
	Private vErroMensagem As String = String.Empty		' Armazena a última mensagem de erro no banco de dados
	Private vErroCodigo As Integer = 0					' Armazena o último erro no banco de dados
	Private vMaiusculas As Boolean = False				' Define se os endereços serão formatados em letras maiúsculas
	Private vAcentuadas As Boolean = True				' Define se os endereços serão formatados com os acentos
	Private TravaUF As Boolean = True					' Determina se as pesquisas serão feitas com a UF travada
	Private TravaLocal As Boolean = False				' Determina se as pesquisas serão feitas com o nome travado
	Private TravaBairro As Boolean = False				' Determina se as pesquisas serão feitas com o bairro travado
    Private vLogradouro As Logradouro

    ''' <summary>
    ''' No connection is made here, and DS has no tables until BancoDeDados is set. Set it before
    ''' any list or search.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ArquivoCEP As String)
        MyBase.New()
        ' Goes through the property so the connection test and table setup run. A failed
        ' connection throws out of the constructor.
        Me.BancoDeDados = ArquivoCEP
    End Sub


    ' Seção de declaração de propriedade
    Public Property BancoDeDados() As String
        Get
            Return vBD
        End Get
        Set(ByVal value As String)
            ' Must be stored before ConectaBD, which reads it. The call may rewrite it to
            ' "(local)" or "(Internet)", so the getter returns the resolved source rather than the
            ' value given.
            vBD = value
            ' Após mudar o banco de dados, é necessario tentar se conectar
            Call ConectaBD()
        End Set
    End Property

    Public ReadOnly Property ConexaoBemSucedida() As Boolean
        Get
            Return BDConectado
        End Get
    End Property

    Public ReadOnly Property LogradouroAtual() As Logradouro
        Get
            ' Logradouro is a Structure, so callers receive a copy. Before any search every field
            ' holds its default: Codigo 0 and the strings Nothing.
            Return vLogradouro
        End Get
    End Property

    Public Property LogradouroIndice() As Integer
        Get
            Return vLogradouro.Codigo
        End Get
        Set(ByVal value As Integer)
            ' The setter takes a row index into the Logradouros table, while the getter returns
            ' the street code. Reading back does not give the value that was set.
            Call DefineLogradouro(value)
        End Set
    End Property

    Public Property LetrasMaiusculas() As Boolean
        Get
            Return vMaiusculas
        End Get
        Set(ByVal value As Boolean)
            vMaiusculas = value
        End Set
    End Property

    Public Property LetrasAcentuadas() As Boolean
        Get
            Return vAcentuadas
        End Get
        Set(ByVal value As Boolean)
            vAcentuadas = value
        End Set
    End Property

    ' Seção de declaração de métodos
    Public Function DefineLogradouro(ByVal Indice As Integer) As Logradouro
        ' An index of -1 or lower clears the current street. An index past the last row throws
        ' from Rows(Indice).
        Call PopulaLogradouro(Indice)
        Return vLogradouro
    End Function

    Public Function DefineLogradouro(ByVal Indice As Integer, ByVal Maiusculas As Boolean, ByVal Acentuadas As Boolean) As Logradouro
        vMaiusculas = Maiusculas
        vAcentuadas = Acentuadas
        Call PopulaLogradouro(Indice)
        Return vLogradouro
    End Function

    ' Seção de declaração das fontes de dados
    Public ReadOnly Property ListaUF() As DataTable
        Get
            ' Loaded lazily, only while empty. A state list that stays empty is queried again on
            ' every read.
            If DS.Tables("UF").Rows.Count = 0 Then
                Call MontaUF()
            End If
            Return DS.Tables.Item("UF")
        End Get
    End Property

    Public ReadOnly Property ListaLocalidades() As DataTable
        Get
            If DS.Tables("Localidades").Rows.Count = 0 Then
                Call MontaLocal()
            End If
            Return DS.Tables.Item("Localidades")
        End Get
    End Property

    Public ReadOnly Property ListaBairros() As DataTable
        Get
            If DS.Tables("Bairros").Rows.Count = 0 Then
                Call MontaBairro()
            End If
            Return DS.Tables.Item("Bairros")
        End Get
    End Property

    Public ReadOnly Property ListaLogradouros() As DataTable
        Get
            ' Never queried here. It is filled only by PesquisaCEP or PesquisaLogradouro.
            Return DS.Tables.Item("Logradouros")
        End Get
    End Property

    ' Seção de declaração de propriedades de pesquisa
    Public Property PesquisaCEP() As String
        Get
            ' Returns the hyphenated CEP of the current street, not the value last assigned.
            Return vLogradouro.CEP
        End Get
        Set(ByVal value As String)
            ' Elimina o hífem caso ele esteja presente
            If value.Length = 9 Then
                ' Any 9-character value loses its sixth character: "20040-020" becomes "20040020".
                value = value.Substring(0, 5) & value.Substring(6, 3)
            End If
            ' Five digits act as a prefix search, so "20040" lists every code from 20040000 to
            ' 20040999.
            If value.Length = 5 Or value.Length = 8 Then    ' Valida o número do CEP.
                If IsNumeric(value) Then    ' Número válido
                    vCEP = value
                    Call MontaLogradouro()
                Else    ' Número inválido
                    vCEP = String.Empty
                    ' Only the current street is cleared. The Logradouros table keeps the rows of
                    ' the previous search.
                    Call PopulaLogradouro(-1)
                End If
            Else
                vCEP = String.Empty
                Call PopulaLogradouro(-1)
            End If
        End Set
    End Property

    Public Property PesquisaUF() As String
        Get
            Return vUF
        End Get
        Set(ByVal value As String)
            ' Only the town list is refreshed. The town and neighbourhood codes keep their old
            ' values until set again.
            vUF = value
            ' Monta a tabela de Localidades
            Call MontaLocal()
        End Set
    End Property

    Public ReadOnly Property PesquisaLocalidadeNome() As String
        Get
            Return vLocal
        End Get
    End Property

    Public Property PesquisaLocalidadeCodigo() As Integer
        Get
            Return vLocalCodigo
        End Get
        Set(ByVal value As Integer)
            ' Refreshes the neighbourhood list for the new town. vBairroCodigo is left unchanged.
            vLocalCodigo = value
            vLocal = Nome(DS.Tables("Localidades"), value)
            ' Monta a tabela de Bairros
            Call MontaBairro()
        End Set
    End Property

    Public ReadOnly Property PesquisaBairroNome() As String
        Get
            Return vBairro
        End Get
    End Property

    Public Property PesquisaBairroCodigo() As Integer
        Get
            Return vBairroCodigo
        End Get
        Set(ByVal value As Integer)
            ' Only stored with its name. It filters results on the next search, and only while
            ' CriterioBairro is on.
            vBairroCodigo = value
            vBairro = Nome(DS.Tables("Bairros"), value)
        End Set
    End Property

    Public Property PesquisaLogradouro() As String
        Get
            Return vPesquisa
        End Get
        Set(ByVal value As String)
            ' The setter itself runs the search. An empty value searches by the enabled criteria
            ' alone.
            vPesquisa = value
            ' Quando uma pesquisa é solicitada, nenhum critério por CEP pode existir 
            vCEP = String.Empty
            ' Monta a tabela de Logradouros
            Call MontaLogradouro()
        End Set
    End Property

    ' Seção de declaração de propriedade para trava de critérios de pesquisa
    Public Property CriterioUF() As Boolean
        Get
            Return TravaUF
        End Get
        Set(ByVal value As Boolean)
            ' The criterion switches take effect on the next search. Changing them does not re-run
            ' the current one.
            TravaUF = value
        End Set
    End Property

    Public Property CriterioLocalidade() As Boolean
        Get
            Return TravaLocal
        End Get
        Set(ByVal value As Boolean)
            TravaLocal = value
        End Set
    End Property

    Public Property CriterioBairro() As Boolean
        Get
            Return TravaBairro
        End Get
        Set(ByVal value As Boolean)
            TravaBairro = value
        End Set
    End Property

    ' Declaração de propriedades de informação do resultado (páginação de dados)
    Public Property ResultadoLinhasPorPagina()
        Get
            Return vLinhasPagina
        End Get
        Set(ByVal value)
            ' Untyped Object property. The value is converted to Integer and becomes the SELECT
            ' TOP limit on the next search.
            vLinhasPagina = value
        End Set
    End Property

    Public Property ResultadoPaginaAtual()
        Get
            Return vPagina
        End Get
        Set(ByVal value)
            vPagina = value
        End Set
    End Property


    ' Seção de declaração de métodos privados
    Private Sub ConectaBD()
        ' An empty or "Internet" source means: use the Jet file under Program Files if it exists,
        ' otherwise the remote SQL Server through SQLOLEDB. Any other value is taken as the path
        ' to a Jet database.
        If vBD = "" Or vBD = "Internet" Then
            If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Ralbeza\Commom\CEP.mdb") Then
                vBD = "(local)"
                CnCEP.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\Ralbeza\Commom\CEP.mdb;Persist Security Info=False;"
            Else
                vBD = "(Internet)"
                CnCEP.ConnectionString = "Provider=SQLOLEDB;Data Source=sql.cep-server.example,1533;Persist Security Info=True;User ID=CEP;Initial Catalog=CEP;Password=YOUR_PASSWORD;"
            End If
        Else    ' Utiliza o arquivo de banco de dados informado
            CnCEP.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + vBD + ";Persist Security Info=False;"
        End If
        ' Open and Close only test the connection. DataAdapter.Fill opens and closes a closed
        ' connection by itself for each query.
        Try
            ' Testa a conexão
            CnCEP.Open()
            CnCEP.Close()
            BDConectado = True
        Catch ex As Exception
            BDConectado = False
            ' On failure the DataSet is not reset, so tables from the previous source remain.
            Throw New Exception("Não foi possível se conectar ao banco de dados" + vbNewLine + "Motivo: " + ex.Message, ex)
        End Try
        ' Começa a montar o DataSet
        DS.Reset()
        DS.Tables.Add("UF")
        DS.Tables.Add("Localidades")
        DS.Tables.Add("Bairros")
        DS.Tables.Add("Logradouros")
    End Sub

    ''' <summary>The Nome of the list's row whose Codigo is the code; String.Empty when none is.</summary>
    Private Function Nome(ByVal Lista As DataTable, ByVal Codigo As Integer) As String
        Dim Linhas() As DataRow = Lista.Select("Codigo=" & Codigo.ToString())
        Return If(Linhas.Length > 0, Linhas(0)("Nome").ToString(), String.Empty)
    End Function

    Private Sub MontaUF()
        Cm.CommandText = "SELECT UFE_SG AS UF, UFE_NO AS Nome, " & vbNewLine
        Cm.CommandText &= "UFE_SG + ' - ' + UFE_NO AS Exibe " & vbNewLine
        Cm.CommandText &= "FROM LOG_FAIXA_UF ORDER BY UFE_SG"
        Try
            DA.Fill(DS.Tables("UF"))
        Catch ex As Exception
            ' Verifica se a exceção deve-se à versão errada do banco de dados
            If ex.Message.Length >= 84 AndAlso ex.Message.Substring(72, 12) = "LOG_FAIXA_UF" Then
                Throw New Exception("A versão do banco de dados de CEP instalada em seu computador está desatualizada.", ex)
            Else
                Throw New Exception("Erro: " & ex.Message, ex)
            End If
        End Try
    End Sub

    Private Sub MontaLocal()
        ' Fill appends rows, so the previous list must be cleared first.
        DS.Tables("Localidades").Clear()
        Cm.CommandText = "SELECT LOC_NU_SEQUENCIAL AS Codigo, LOC_NOSUB AS Nome, " & vbNewLine
        ' Stored 8-digit codes are shown hyphenated: 20040020 becomes "20040-020".
        Cm.CommandText &= "LEFT(CEP,5)+'-'+RIGHT(CEP,3) AS CEP " & vbNewLine
        Cm.CommandText &= "FROM LOG_LOCALIDADE " & vbNewLine
        Cm.CommandText &= "WHERE UFE_SG='" & vUF.Replace("'", "''") & "' " & vbNewLine
        Cm.CommandText &= "ORDER BY LOC_NOSUB"
        DA.Fill(DS.Tables("Localidades"))
    End Sub

    Private Sub MontaBairro()
        DS.Tables("Bairros").Clear()
        Cm.CommandText = "SELECT BAI_NU_SEQUENCIAL AS Codigo, BAI_NO AS Nome, BAI_NO_ABREV AS Abreviado " & vbNewLine
        Cm.CommandText &= "FROM LOG_BAIRRO " & vbNewLine
        Cm.CommandText &= "WHERE LOC_NU_SEQUENCIAL=" & vLocalCodigo.ToString() & " " & vbNewLine
        Cm.CommandText &= "ORDER BY BAI_NO"
        DA.Fill(DS.Tables("Bairros"))
    End Sub

    Private Sub MontaLogradouro()
        Dim Criterio As String = String.Empty   ' Montagem dos critérios da pesquisa
        ' Limpa as informações da tabela de logradouros
        DS.Tables("Logradouros").Clear()
        ' TOP is applied after the ORDER BY below. The page is the first n rows by state, town,
        ' neighbourhood and street.
        Cm.CommandText = "SELECT TOP " + vLinhasPagina.ToString() + " " & vbNewLine
        Cm.CommandText &= "   LEFT(A.CEP,5)+'-'+RIGHT(A.CEP,3) AS CEP, A.LOG_NU_SEQUENCIAL AS Codigo, " & vbNewLine
        ' SQL Server uses SubString and Jet uses Mid. Both return the complement from its third
        ' character on.
        If vBD = "(Internet)" Then
            Cm.CommandText &= "   A.LOG_TIPO_LOGRADOURO AS Tipo, A.LOG_NO AS Logradouro, SubString(A.LOG_COMPLEMENTO,3,Len(A.LOG_COMPLEMENTO)) AS Complemento, " & vbNewLine
        Else
            Cm.CommandText &= "   A.LOG_TIPO_LOGRADOURO AS Tipo, A.LOG_NO AS Logradouro, Mid(A.LOG_COMPLEMENTO,3,Len(A.LOG_COMPLEMENTO)) AS Complemento, " & vbNewLine
        End If
        Cm.CommandText &= "   B1.BAI_NO AS BairroIni, B1.BAI_NO_ABREV AS BairroIniAbrev, B1.BAI_NU_SEQUENCIAL AS BairroIniCodigo, " & vbNewLine
        Cm.CommandText &= "   B2.BAI_NO AS BairroFim, B2.BAI_NO_ABREV AS BairroFimAbrev, B2.BAI_NU_SEQUENCIAL AS BairroFimCodigo, " & vbNewLine
        Cm.CommandText &= "   L1.LOC_NOSUB AS Localidade, L1.LOC_NO AS LocalidadeCompleto, L1.LOC_NU_SEQUENCIAL As LocalidadeCodigo, " & vbNewLine
        Cm.CommandText &= "   A.UFE_SG AS UF " & vbNewLine
        ' The joins are nested in parentheses because Jet requires this for more than one join.
        ' SQL Server accepts the same form.
        Cm.CommandText &= "FROM ((LOG_LOGRADOURO A " & vbNewLine
        Cm.CommandText &= "   INNER JOIN LOG_LOCALIDADE L1 " & vbNewLine
        Cm.CommandText &= "      ON A.LOC_NU_SEQUENCIAL = L1.LOC_NU_SEQUENCIAL) " & vbNewLine
        ' The inner join drops streets whose initial neighbourhood is not found. The final
        ' neighbourhood is a left join and may be null, which PopulaLogradouro maps to "" or 0.
        Cm.CommandText &= "   INNER JOIN LOG_BAIRRO B1 " & vbNewLine
        Cm.CommandText &= "      ON A.BAI_NU_SEQUENCIAL_INI = B1.BAI_NU_SEQUENCIAL) " & vbNewLine
        Cm.CommandText &= "   LEFT JOIN LOG_BAIRRO B2 " & vbNewLine
        Cm.CommandText &= "      ON A.BAI_NU_SEQUENCIAL_FIM = B2.BAI_NU_SEQUENCIAL " & vbNewLine
        ' Somente exibe os critérios de pesquisa a nível de outra tabela
        If vPesquisa <> String.Empty Then
            ' Matches street names that start with the search text, against the unaccented name
            ' column.
            Criterio = "A.LOG_NO_SEM_ACENTO LIKE '" & vPesquisa.Replace("'", "''") & "%'" + vbNewLine
        End If
        ' Monta os critérios hierárquicos
        ' 1o nível
        If TravaUF Then
            ' "AND" is added only when a criterion already precedes it.
            If Criterio > "" Then Criterio &= "   AND "
            Criterio &= "(A.UFE_SG='" & vUF.Replace("'", "''") & "')" + vbNewLine
        End If
        ' 2o nível
        If TravaLocal Then
            If Criterio > "" Then Criterio &= "   AND "
            Criterio &= "(A.LOC_NU_SEQUENCIAL=" & vLocalCodigo.ToString() & ") " + vbNewLine
        End If
        ' 3o nível
        If TravaBairro Then
            If Criterio > "" Then Criterio &= "   AND "
            ' Conforme novas instruções, o critério de bairro passa a ser recursivo
            Criterio &= "(A.BAI_NU_SEQUENCIAL_INI=" & vBairroCodigo.ToString() & " OR A.BAI_NU_SEQUENCIAL_FIM=" & vBairroCodigo.ToString() & ")" + vbNewLine
        End If
        ' 4o nível (último)
        If vCEP <> String.Empty Then
            ' Plain assignment, not append: a CEP search replaces the name and every locked
            ' criterion.
            Criterio = "A.CEP LIKE '" & vCEP.Replace("'", "''") & "%' " + vbNewLine
        End If
        ' Adiciona a ordem de saída para os dados
        If Criterio > "" Then Cm.CommandText &= "WHERE " & Criterio   ' Critério de pesquisa
        Cm.CommandText &= "ORDER BY A.UFE_SG,L1.LOC_NOSUB,B1.BAI_NO,A.LOG_NO"
        Try
            DA.Fill(DS.Tables("Logradouros"))
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
        ' Se foram obtidos dados, deve-se posicionar no primeiro.
        ' Senão, devem-se invalidar os dados da propriedade "vLogradouro"
        If DS.Tables("Logradouros").Rows.Count > 0 Then
            Call PopulaLogradouro(0)
        Else
            Call PopulaLogradouro(-1)
        End If
    End Sub

    ''' <summary>
    ''' Aplica as opções LetrasMaiusculas e LetrasAcentuadas a um texto do logradouro.
    ''' </summary>
    Private Function FormataTexto(ByVal Valor As String) As String
        If Not vAcentuadas Then Valor = New Texto().Desacentua(Valor)
        If vMaiusculas Then Valor = Valor.ToUpper()
        Return Valor
    End Function

    ''' <summary>
    ''' Any negative index clears every field to empty or 0. Null text columns become "" through
    ''' &amp; "", and null codes become 0. Codigo has no null guard.
    ''' </summary>
    Private Sub PopulaLogradouro(ByVal Indice As Integer)
        Dim DR As DataRow
        If Indice > -1 Then
            ' Obtém o logradouro selecionado
            DR = DS.Tables("Logradouros").Rows(Indice)
            ' Define as propriedades
            vLogradouro.Codigo = DR.Item("Codigo")
            vLogradouro.BairroFim = FormataTexto(DR.Item("BairroFim") & "")
            vLogradouro.BairroFimAbrev = FormataTexto(DR.Item("BairroFimAbrev") & "")
            vLogradouro.BairroFimCodigo = IIf(IsDBNull(DR.Item("BairroFimCodigo")), 0, DR.Item("BairroFimCodigo"))
            vLogradouro.BairroInicio = FormataTexto(DR.Item("BairroIni") & "")
            vLogradouro.BairroInicioAbrev = FormataTexto(DR.Item("BairroIniAbrev") & "")
            vLogradouro.BairroInicioCodigo = IIf(IsDBNull(DR.Item("BairroIniCodigo")), 0, DR.Item("BairroIniCodigo"))
            vLogradouro.CEP = DR.Item("CEP") & ""
            vLogradouro.Complemento = FormataTexto(DR.Item("Complemento") & "")
            ' Type and name joined by a space: "Rua" and "X" give "Rua X".
            vLogradouro.Endereco = FormataTexto(DR.Item("Tipo") + " " + DR.Item("Logradouro") & "")
            vLogradouro.Localidade = FormataTexto(DR.Item("Localidade") & "")
            vLogradouro.LocalidadeCodigo = IIf(IsDBNull(DR.Item("LocalidadeCodigo")), 0, DR.Item("LocalidadeCodigo"))
            vLogradouro.Logradouro = FormataTexto(DR.Item("Logradouro") & "")
            vLogradouro.Tipo = FormataTexto(DR.Item("Tipo") & "")
            vLogradouro.UF = FormataTexto(DR.Item("UF") & "")
        Else
            vLogradouro.Codigo = 0
            vLogradouro.BairroFim = String.Empty
            vLogradouro.BairroFimAbrev = String.Empty
            vLogradouro.BairroFimCodigo = 0
            vLogradouro.BairroInicio = String.Empty
            vLogradouro.BairroInicioAbrev = String.Empty
            vLogradouro.BairroInicioCodigo = 0
            vLogradouro.CEP = String.Empty
            vLogradouro.Complemento = String.Empty
            vLogradouro.Endereco = String.Empty
            vLogradouro.Localidade = String.Empty
            vLogradouro.LocalidadeCodigo = 0
            vLogradouro.Logradouro = String.Empty
            vLogradouro.Tipo = String.Empty
            vLogradouro.UF = String.Empty
        End If
    End Sub


End Class
