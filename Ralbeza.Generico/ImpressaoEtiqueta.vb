''' <summary>
''' Buffers labels line by line in vLinha and prints a row of Carreiras labels side by side once the
''' last one is filled. With ModoTeste on, rows are appended to a text file instead.
''' </summary>
Public Class ImpressaoEtiqueta

#Region " Declaração das variáveis locais "
    ''' <summary>
    ''' String contendo uma linha da etiqueta sendo construída (só uma coluna)
    ''' </summary>
    Private vLinha(4) As String

    ''' <summary>
    ''' Número de etiquetas em paralelo (carreiras)
    ''' </summary>
    Private vCarreiras As Integer = 3
    ''' <summary>
    ''' Número de colunas úteis de cada etiqueta
    ''' </summary>
    Private vLargura As Integer = 50
    ''' <summary>
    ''' Número de linhas úteis de cada etiqueta
    ''' </summary>
    Private vAltura As Integer = 5
    ''' <summary>
    ''' Número de linhas brancas entre as etiquetas
    ''' </summary>
    Private vEntreLinhas As Integer = 2
    ''' <summary>
    ''' Número de espaços entre as etiquetas
    ''' </summary>
    Private vEntreColunas As Integer = 10
    ''' <summary>
    ''' Número de espaços da margem para a primeira linha
    ''' </summary>
    Private vMargem As Integer = 0
    ''' <summary>
    ''' Número de vezes que deve repetir o lote
    ''' </summary>
    Private vCopias As Integer = 1
    ''' <summary>
    ''' Indica se usa o modo de impressão comprimida
    ''' </summary>
    Private vComprimido As Boolean = False
    ''' <summary>
    ''' Coluna sendo preenchida com os dados da etiqueta
    ''' </summary>
    Private vColAtual As Integer = 0
    ''' <summary>
    ''' Linha sendo preenchida com os dados da etiqueta
    ''' </summary>
    Private vLinhaAtual As Integer = 0
    ''' <summary>
    ''' Define a porta de impressão
    ''' </summary>
    Private vPorta As String = "LPT1:"
    ''' <summary>
    ''' Indica se usa o modo de impressão de teste
    ''' </summary>
    Private vModoTeste As Boolean = False
    ''' <summary>
    ''' Indica que já começou a imprimir
    ''' </summary>
    Private vModoTesteIniciado As Boolean = False
    ''' <summary>
    ''' Mantém o nome do arquivo de texto para teste
    ''' </summary>
    Private vArqTeste As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Etiq.txt"

    Private P As New Ralbeza.Generico.ImpressaoMatricial

#End Region

#Region " Métodos de construção do objeto de impressão de etiquetas "
    ''' <summary>
    ''' Cria novo impresso de etiquetas com as dimensões padrão 5 linhas de 50 colunas x 3 etiquetas em paralelo.
    ''' </summary>
    ''' <param name="Porta">String com o nome da porta, geralmente LPTx:</param>
    Public Sub New(Optional ByVal Porta As String = "LPT1:")
        vPorta = Porta
        ' The result of Inicio is ignored. A port that fails to open leaves P closed and its print
        ' calls discard their text, while a name not starting with "LPT" throws from this
        ' constructor.
        P.Inicio(vPorta)
    End Sub
    ''' <summary>
    ''' Cria novo impresso de etiquetas com as dimensões informadas com as carreiras em paralelo.
    ''' </summary>
    ''' <param name="Altura">Linhas de altura</param>
    ''' <param name="Largura">Largura da etiqueta em caracteres</param>
    ''' <param name="Carreiras">Carreiras em paralelo</param>
    ''' <param name="LinhasSeparacao">Número de linhas em branco entre as etiquetas (na vertical abaixo da etiqueta)</param>
    ''' <param name="ColunasSeparacao">Número de caracteres entre as etiquetas na mesma linha (ao lado da etiqueta)</param>
    ''' <param name="Margem">Margem esquerda em caracteres</param>
    ''' <param name="Porta">String com o nome da porta, o padrão é LPT1:</param>
    Public Sub New(ByVal Altura As Integer, ByVal Largura As Integer, ByVal Carreiras As Integer, ByVal LinhasSeparacao As Integer, ByVal ColunasSeparacao As Integer, ByVal Margem As Integer, Optional ByVal Porta As String = "LPT1:")
        ' The Altura setter calls Inicia, which sizes the line buffer to the new height and resets
        ' the cursor.
        Me.Altura = Altura
        Me.Largura = Largura
        Me.Carreiras = Carreiras
        Me.LinhasEntreEtiquetas = LinhasSeparacao
        Me.EspacosEntreEtiquetas = ColunasSeparacao
        ' A negative Margem keeps the default 0 instead of throwing as the property setter would.
        If Margem >= 0 Then Me.Margem = Margem
        vPorta = Porta
        P.Inicio(vPorta)
    End Sub
    ''' <summary>
    ''' Cria novo impresso de etiquetas com as dimensões informadas em formato com ou sem compressão das letras.
    ''' </summary>
    ''' <param name="Altura">Linhas de altura</param>
    ''' <param name="Largura">Largura da etiqueta em caracteres</param>
    ''' <param name="Colunas">Número de etiquetas em paralelo</param>
    ''' <param name="LinhasSeparacao">Número de linhas em branco entre as etiquetas (na vertical abaixo da etiqueta)</param>
    ''' <param name="ColunasSeparacao">Número de caracteres entre as etiquetas na mesma linha (ao lado da etiqueta)</param>
    ''' <param name="Margem">Margem esquerda em caracteres</param>
    ''' <param name="Comprimido">Booleano que se verdadeiro indica que deve-se usar a fonte comprimida</param>
    ''' <param name="Porta">String com o nome da porta, o padrão é LPT1:</param>
    Public Sub New(ByVal Altura As Integer, ByVal Largura As Integer, ByVal Colunas As Integer, ByVal LinhasSeparacao As Integer, ByVal ColunasSeparacao As Integer, ByVal Margem As Integer, ByVal Comprimido As Boolean, Optional ByVal Porta As String = "LPT1:")
        Me.Altura = Altura
        Me.Largura = Largura
        ' Colunas of zero or less keeps the default of 3 carreiras instead of throwing.
        If Colunas > 0 Then Me.Carreiras = Colunas
        Me.LinhasEntreEtiquetas = LinhasSeparacao
        Me.EspacosEntreEtiquetas = ColunasSeparacao
        If Margem >= 0 Then Me.Margem = Margem
        Me.Comprimido = Comprimido
        vPorta = Porta
        P.Inicio(vPorta)
    End Sub
    ''' <summary>
    ''' Numero de linhas úteis para a etiqueta
    ''' </summary>
    ''' <value>somente números positivos e diferentes de zero</value>
    ''' <returns>Inteiro com o número de linhas</returns>
    ''' <remarks>Se o valor informado for menor ou igual a zero será lançado um erro.</remarks>
    Public Property Altura() As Integer
        Get
            ' Returns the buffer size, which equals vAltura once Inicia has resized it.
            Return vLinha.Length
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then Throw New System.Exception("O número de linhas úteis da etiqueta deve ser maior que zero")
            vAltura = value
            ' Changing the height discards any row being filled, since Inicia rebuilds the buffer.
            Me.Inicia()
        End Set
    End Property
    ''' <summary>
    ''' Número de caracteres de largura da etiqueta.
    ''' </summary>
    ''' <value>Qualquer valor maior que zero</value>
    ''' <returns>Inteiro com o valor da largura</returns>
    ''' <remarks>somente números positivos diferentes de zero</remarks>
    Public Property Largura() As Integer
        Get
            Return vLargura
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then Throw New System.Exception("O número de colunas úteis da etiqueta deve ser maior que zero")
            ' A new width applies only to lines added afterwards; lines already in the buffer keep
            ' the old width.
            vLargura = value
        End Set
    End Property
    ''' <summary>
    ''' Número de linhas que separam as etiquetas na vertical.
    ''' </summary>
    ''' <value>Qualquer valor maior ou igual a zero.</value>
    ''' <returns>Número de linhas inteiro</returns>
    ''' <remarks>somente números maiores ou iguais a zero</remarks>
    Public Property LinhasEntreEtiquetas() As Integer
        Get
            Return vEntreLinhas
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New System.Exception("O número de linhas entre etiquetas deve ser maior ou igual a zero")
            vEntreLinhas = value
        End Set
    End Property
    ''' <summary>
    ''' Número de espaços entre as etiquetas quando em carreiras paralelas.
    ''' </summary>
    ''' <value>Qualquer valor maior ou igual a zero; zero indica etiquetas lado a lado sem espaço.</value>
    ''' <returns>Número inteiro </returns>
    ''' <remarks>somente números maiores ou iguais a zero</remarks>
    Public Property EspacosEntreEtiquetas() As Integer
        Get
            Return vEntreColunas
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New System.Exception("O número de espaços entre etiquetas deve ser maior ou igual a zero")
            vEntreColunas = value
        End Set
    End Property
    ''' <summary>
    ''' Número de caracteres da margem esquerda
    ''' </summary>
    ''' <value>Qualquer número inteiro maior ou igual a 0</value>
    ''' <returns>Inteiro de número de espaços na margem esquerda</returns>
    ''' <remarks>Somente números positivos ou zero</remarks>
    Public Property Margem() As Integer
        Get
            Return vMargem
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then Throw New System.Exception("A margem esquerda deve ser maior ou igual a zero")
            vMargem = value
        End Set
    End Property
    ''' <summary>
    ''' Número de carreiras de etiquetas impressas lado a lado.
    ''' </summary>
    ''' <value>Qualquer valor maior que zero</value>
    ''' <returns>Inteiro com o número de carreiras paralelas</returns>
    Public Property Carreiras() As Integer
        Get
            Return vCarreiras
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then Throw New System.Exception("O número de carreiras deve ser maior que zero")
            vCarreiras = value
        End Set
    End Property
    ''' <summary>
    ''' Indica se devem ser usados os caracteres de compressão na impressora matricial
    ''' </summary>
    ''' <value>Booleano True or False</value>
    ''' <returns>Retorna verdadeiro quando for impressão comprimida.</returns>
    Public Property Comprimido() As Boolean
        Get
            Return vComprimido
        End Get
        Set(ByVal value As Boolean)
            vComprimido = value
        End Set
    End Property
    ''' <summary>
    ''' Quantidade de cópias da mesma etiqueta que devem ser impressas.
    ''' </summary>
    ''' <value>Número maior que zero</value>
    ''' <returns>inteiro do número de cópias</returns>
    Public Property Copias() As Integer
        Get
            Return vCopias
        End Get
        Set(ByVal value As Integer)
            ' There is no range check here: zero or a negative value makes AdicionaEtiqueta add
            ' nothing.
            vCopias = value
        End Set
    End Property
    ''' <summary>
    ''' Define que o modo deve impresso para teste em disco e não na impressora
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns>Retorna verdadeiro ou falso</returns>
    Public Property ModoTeste() As Boolean
        Get
            Return vModoTeste
        End Get
        Set(ByVal value As Boolean)
            vModoTeste = value
        End Set
    End Property
    ''' <summary>
    ''' Imprime uma página de teste com as configurações selecionadas para a etiqueta.
    ''' </summary>
    Public Sub TestaImpressao()
        Dim nE, nC, nL As Integer
        Dim Teste As String

        nC = 0
        nL = 0

        ' Ruler text in which each tens digit sits at its own column number (the "1" of "100" is
        ' at column 100), so the printout shows the usable width of each label.
        Teste = "*+.+.+.+.1.+.+.+.+.2.+.+.+.+.3.+.+.+.+.4.+.+.+.+.5.+.+.+.+.6.+.+.+.+.7.+.+.+.+.8.+.+.+.+.9.+.+.+.100"

        ' Doubling twice gives 102 × 4 = 408 characters, so a Largura above 408 makes Substring
        ' throw ArgumentOutOfRangeException.
        Teste = Teste + Teste
        Teste = Teste + Teste

        ' Two full rows, each with Carreiras × Altura lines, so every label is filled completely.
        For nE = 1 To 2
            For nC = 1 To Carreiras
                For nL = 1 To Altura
                    AdicionaLinha(Teste.Substring(0, Largura))
                Next nL
            Next nC
        Next nE

        ' Flushes anything still buffered; after complete rows nothing remains.
        Finaliza()

    End Sub
    ''' <summary>
    ''' Enumera os resultados possíveis para retorno da tentativa de colocar dados na etiqueta.
    ''' </summary>
    Enum Resultado
        Erro
        Truncado
        Adicionado
        SaltouEtiqueta
        SaltouLinha
    End Enum

#End Region

#Region " Métodos para adição de dados às etiquetas "
    ''' <summary>
    ''' Adiciona conteúdo a uma etiqueta ajustando a área com brancos à esquerda e à direita.
    ''' </summary>
    ''' <param name="Conteudo">Exatamente uma etiqueta</param>
    ''' <returns>Informa o resultado da ação</returns>
    Public Function AdicionaEtiqueta(ByVal Conteudo As String) As ImpressaoEtiqueta.Resultado
        Dim Result As ImpressaoEtiqueta.Resultado
        Dim Etiqueta() As String
        Dim nE, nL As Integer

        ' Under .NET Framework 4.5, String.Split has no String overload, so vbNewLine is converted
        ' to its first character and the split happens on CR alone. Every piece after the first
        ' keeps the LF of a CRLF pair.
        Etiqueta = Conteudo.Split(vbNewLine)
        nE = 0
        nL = 0
        ' Text in lines beyond vAltura is cut from the label.
        Result = Resultado.Adicionado
        If Etiqueta.Length > vAltura AndAlso String.Join("", Etiqueta, vAltura, Etiqueta.Length - vAltura).Trim() <> "" Then Result = Resultado.Truncado

        ' Each copy goes to the next label position, so copies spread across the carreiras of the
        ' row.
        For nE = 1 To Copias
            ' Every label takes exactly vAltura lines: missing lines are added blank and extra
            ' lines are ignored.
            For nL = 0 To vAltura - 1
                If nL > Etiqueta.Length - 1 Then
                    AdicionaLinha("")
                Else
                    ' Removes the leftover LF. The first piece has none, hence the nL > 0 test.
                    If Etiqueta(nL).StartsWith(vbLf) And nL > 0 Then Etiqueta(nL) = Etiqueta(nL).Substring(1)
                    If AdicionaLinha(Etiqueta(nL)) = Resultado.Truncado Then Result = Resultado.Truncado
                End If
            Next
        Next

        Return Result
    End Function
    ''' <summary>
    ''' Recebe uma etiqueta conformada em um array de strings com cada linha da etiqueta em um elemento
    ''' </summary>
    ''' <param name="Conteudo">Array() As String com o texto pronto para impressão</param>
    ''' <returns>Sucesso ou falha na impressão</returns>
    Public Function AdicionaEtiqueta(ByVal Conteudo() As String) As ImpressaoEtiqueta.Resultado
        Dim Result As ImpressaoEtiqueta.Resultado
        Dim nE, nL As Integer

        ' Lines beyond vAltura are cut from the label.
        Result = If(Conteudo.Length > vAltura, Resultado.Truncado, Resultado.Adicionado)
        For nE = 1 To Copias
            For nL = 0 To vAltura - 1
                ' Same padding rule as the string overload, so Conteudo may have any length.
                If nL > Conteudo.Length - 1 Then
                    AdicionaLinha("")
                Else
                    If AdicionaLinha(Conteudo(nL)) = Resultado.Truncado Then Result = Resultado.Truncado
                End If
            Next
        Next

        Return Result
    End Function
    ''' <summary>
    ''' Adiciona uma linha à etiqueta ajustando para tamanho fixo, cortando e sobrepondo conforme definido pela largura da etiqueta.
    ''' </summary>
    ''' <param name="Conteudo">Conteúdo a inserir na etiqueta</param>
    ''' <returns>Resultado da adição</returns>
    Public Function AdicionaLinha(ByVal Conteudo As String) As ImpressaoEtiqueta.Resultado
        Dim Result As ImpressaoEtiqueta.Resultado

        Conteudo = New Texto().Desacentua(Conteudo)
        Result = If(Conteudo.Length > vLargura, Resultado.Truncado, Resultado.Adicionado)

        ' A row starts with the left margin, and each later label is preceded by the gap. The
        ' defaults give 0 + 50 + 10 + 50 + 10 + 50 = 170 characters per printed line.
        If vColAtual = 0 Then
            vLinha(vLinhaAtual) = Space(vMargem)
        Else
            vLinha(vLinhaAtual) = vLinha(vLinhaAtual) & Space(vEntreColunas)
        End If

        ' PadRight followed by Substring forces exactly vLargura characters: short text is padded
        ' and long text is cut.
        vLinha(vLinhaAtual) = vLinha(vLinhaAtual) & Conteudo.PadRight(vLargura).Substring(0, vLargura)

        ' Lines fill one label from top to bottom before moving to the next carreira, so all lines
        ' of a label must be added consecutively.
        vLinhaAtual += 1

        If vLinhaAtual > vAltura - 1 Then
            vColAtual += 1
            vLinhaAtual = 0
            ' The row prints only when the last line of the last carreira is added.
            If vColAtual > vCarreiras - 1 Then
                ImprimeCarreira()
            End If
        End If

        Return Result
    End Function
#End Region

#Region " Métodos para Iniciar e Finalizar a Impressão "
    ''' <summary>
    ''' Inicializa o processo de uma nova rodada de impresso.
    ''' </summary>
    ''' <remarks>Não é necessário chamar esse método antes da primeira adição de dados.</remarks>
    Public Sub Inicia()
        Dim Etiqueta As Integer

        ' The test file is deleted once, when the test run starts: here, or at the first row
        ' written in ModoTeste.
        If vModoTeste And vModoTesteIniciado = False Then Call IniciaModoTeste()

        ' ReDim without Preserve drops any buffered lines.
        ReDim vLinha(vAltura - 1)

        For Etiqueta = 0 To vAltura - 1
            vLinha(Etiqueta) = String.Empty
        Next

        vColAtual = 0
        vLinhaAtual = 0
    End Sub
    ''' <summary>
    ''' Finaliza a rodada de impresso atual e imprime o conteúdo das etiquetas.
    ''' </summary>
    ''' <param name="Salto">Determina quantas linhas de etiquetas deve pular (cortadas no lote como branco)</param>
    Public Sub Finaliza(Optional ByVal Salto As Integer = 0)
        Dim Etiqueta As Integer

        ' A partly filled row prints with its unfilled positions blank.
        If vColAtual > 0 Or vLinhaAtual > 0 Then
            ImprimeCarreira()
        End If

        ' The row was just flushed, so Salto × Carreiras blank labels of Altura lines complete
        ' exactly Salto rows, each printed as it fills. They are added line by line, so Copias
        ' does not repeat them.
        For Etiqueta = 1 To (Salto * Carreiras * vAltura)
            AdicionaLinha("")
        Next
    End Sub
    ''' <summary>
    ''' Envia para a impressora o conteúdo das etiquetas e reinicia a ação de imprimir (limpa as etiquetas)
    ''' </summary>
    Private Sub ImprimeCarreira()
        Dim nCont As Integer = 0
        If vModoTeste Then
            If vModoTesteIniciado = False Then Call IniciaModoTeste()
            ' Opens in append mode and closes again after each row, so every printed row reaches
            ' the disk at once.
            Dim nArqTeste As New System.IO.StreamWriter(vArqTeste, True)
            For nCont = 0 To vAltura - 1
                nArqTeste.WriteLine(vLinha(nCont))
            Next nCont
            ' Runs vEntreLinhas + 1 times, so the default of 2 writes three empty lines under each
            ' row.
            For nCont = 0 To vEntreLinhas
                nArqTeste.WriteLine("")
            Next nCont
            nArqTeste.Close()
        Else
            ' The compression code is sent again before every row while Comprimido is True.
            If vComprimido Then P.Imprime(P.Comprimido)
            For nCont = 0 To vAltura - 1
                P.ImprimeMaisLF(vLinha(nCont))
            Next nCont
            For nCont = 0 To vEntreLinhas
                P.ImprimeMaisLF("")
            Next nCont
        End If
        ' Clears the buffer and the cursor, so the next label starts a new row.
        Call Inicia()
    End Sub
    ''' <summary>
    ''' Destrói o arquivo de teste se existir
    ''' </summary>
    Private Sub IniciaModoTeste()
        If System.IO.File.Exists(vArqTeste) Then System.IO.File.Delete(vArqTeste)
        vModoTesteIniciado = True
    End Sub
#End Region

End Class
