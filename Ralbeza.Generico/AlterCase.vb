''' <summary>
''' Classe para tratamento de nomes próprios de pessoas ou empresas de acordo com as regras gramaticais
''' </summary>
Public Class AlterCase

    ''' <summary>
    ''' Construtor padrão
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Cria um AlterCase já com o nome (que deve ter sido passado)
    ''' </summary>
    ''' <param name="TextoEntrada">Nome a ser ajustado a máscara</param>
    Public Sub New(ByVal TextoEntrada As String)
        ' Converts at once, so Convertido, PrimeiroNome and the word arrays are ready to read.
        Me.New()
        vEntrada = TextoEntrada
        Converte()
    End Sub
    ''' <summary>
    ''' Define um nome que será convertido com as regras de maiúsculas/minúsculas 
    ''' conforme definição gramaticais para nomes de pessoas ou empresas.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public Property Original() As String
        Get
            Return vEntrada
        End Get
        Set(ByVal Valor As String)
            vEntrada = Valor
            Converte()
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que devolve o formato correto do texto.
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Convertido() As String
        Get
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Define uma cadeia de nomes ou um nome e devolve a cadeia com as regras gramaticais para nomes de pessoas ou empresas
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Convertido(ByVal Natural As String) As String
        Get
            ' Reading this overwrites Original and every result of the previous conversion.
            vEntrada = Natural
            Converte()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Retorna o primeiro nome da cadeia definida por Original
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property PrimeiroNome() As String
        Get
            Return vPNome
        End Get
    End Property
    ''' <summary>
    ''' Retorna o primeiro nome de um nome passado como parametro
    ''' </summary>
    ''' <param name="NomeCompleto">Cadeia de caracteres com um nome pra retornar o primeiro</param>
    ''' <returns>String</returns>
    Public ReadOnly Property PrimeiroNome(ByVal NomeCompleto As String) As String
        Get
            Original = NomeCompleto
            Return vPNome
        End Get
    End Property
    ''' <summary>
    ''' Propriedade que retorna a quantidade de palavras que foram analisadas
    ''' </summary>
    ''' <returns>Inteiro</returns>
    Public ReadOnly Property QuantidadePalavras() As Integer
        Get
            ' Counts the pieces of the converted text, including empty ones between adjacent
            ' separators, so "Silva, Jose" gives 3.
            Return vPalavrasConvertido.Length
        End Get
    End Property
    ''' <summary>
    ''' Propriedade somente de leitura que devolve um array com as palavras do nome original
    ''' </summary>
    ''' <returns>Array com as palavras, ou seja, array de string </returns>
    Public ReadOnly Property PalavrasOriginal() As String()
        Get
            Return vPalavrasOriginal
        End Get
    End Property
    ''' <summary>
    ''' Propriedade read only que devolve um array com as palavras do nome já convertido e formatado
    ''' </summary>
    ''' <returns>Array() as strings</returns>
    Public ReadOnly Property PalavrasConvertido() As String()
        Get
            Return vPalavrasConvertido
        End Get
    End Property

#Region " Inicialização dos Arrays "
    ''' <summary>
    ''' Matched in lower case, and only between the first and the last word.
    ''' </summary>
    Dim Preposicoes() As String = {"de", "do", "da", "dos", "das", "o", "a", "os", "as", "me", "pra", "com", "para", "of", "the", "in", "on", "e", "ou", "ante", "ate", "em"}

    ''' <summary>
    ''' A word made only of these letters is uppercased as a Roman numeral. This test runs first, so
    ''' words such as "mil" or "civil" also come out in capitals.
    ''' </summary>
    Dim Romanos() As Char = {"i"c, "v"c, "x"c, "l"c, "c"c, "m"c}

    ''' <summary>
    ''' Two-letter words in this list are uppercased in any position; they are checked after the
    ''' Roman test.
    ''' </summary>
    Dim Siglas() As String = {"br", "ac", "al", "am", "ap", "ba", "ce", "df", "es", "go", "ma", "mg", "ms", "mt", "pa", "pb", "pe", "pi", "pr", "rj", "rn", "ro", "rr", "rs", "sc", "se", "sp", "to"}

    ''' <summary>
    ''' Each separator splits a word, and the original character is copied back into the output, so
    ''' spacing and punctuation are kept.
    ''' </summary>
    Dim Separador() As Char = {Chr(32), ","c, "."c, "-"c, "/"c}
#End Region

#Region " Métodos de conversão do texto "
    Private Sub Converte()
        ' Define um array com cada palavra do nome original.
        Dim A As Array = vEntrada.Split((Separador))
        Dim I As Integer = 0        ' Índice para varrer as palavras.
        Dim PreSaida As String = String.Empty       ' String dinâmica para montagem palavra a palavra.
        Dim Trabalho As String = String.Empty       ' String usada para análise de palavras individualmente.
        Dim Inicial As Char        ' Usada para montar a inicial maiúscula.

        ' vEntrada must not be Nothing, because the Split above throws NullReferenceException on
        ' it.
        vPalavrasOriginal = A

        If A.Length > 0 Then
            For I = 0 To A.Length - 1
                ' Everything is lowered first, so the rules compare lower case and input such as
                ' "MCDONALD" ends up as "Mcdonald".
                Trabalho = A(I).ToString.ToLower
                ' Empty pieces from adjacent separators add no word but still have their separator
                ' copied below.
                If Trabalho.Length > 0 Then
                    Dim IsRomano As Boolean = False
                    Dim RoSplit() As String = Trabalho.Split(Romanos)
                    ' Splitting on the Roman letters yields Length + 1 pieces only when every
                    ' character is one of them; "xiv" gives 4.
                    If RoSplit.Length = (Trabalho.Length + 1) Then IsRomano = True

                    If IsRomano Then
                        Trabalho = Trabalho.ToUpper
                    Else
                        Dim IsSigla As Boolean = False
                        If Trabalho.Length = 2 Then
                            For Each sig As String In Siglas
                                If Trabalho = sig Then 'É sigla.
                                    IsSigla = True
                                    Exit For
                                End If
                            Next
                        End If

                        If IsSigla Then
                            Trabalho = Trabalho.ToUpper
                        Else
                            Dim IsP As Boolean = False
                            Dim vUltimoSeparador As Boolean

                            ' Verifica se termo atual eh preposição.
                            'Para garantir que a preposição não seja a primeira ou a última palavra da frase:
                            If I > 0 And I < A.Length - 1 Then
                                For Each prep As String In Preposicoes
                                    If Trabalho = prep Then IsP = True
                                Next
                            End If

                            ' Verifica se a preposição não está junto a outros separadores além do espaço.
                            vUltimoSeparador = False
                            If IsP Then
                                For Each car As Char In Separador
                                    If car <> " " Then
                                        ' Case changes keep the length, so PreSaida is as long as
                                        ' the input up to this word and PreSaida.Length is the
                                        ' word's start in vEntrada. The bounds test above
                                        ' guarantees a character on both sides.
                                        If vEntrada.Substring(PreSaida.Length - 1, 1) = car Or _
                                        vEntrada.Substring(PreSaida.Length + Trabalho.Length, 1) = car Then
                                            vUltimoSeparador = True
                                        End If
                                    End If
                                Next
                                ' A preposition touching a comma, period, hyphen or slash is
                                ' capitalised, so "rio-de-janeiro" gives "Rio-De-Janeiro".
                                If vUltimoSeparador Then IsP = False
                            End If

                            If Not IsP Then
                                Inicial = CChar(Trabalho.Substring(0, 1).ToUpper)
                                If Trabalho.Length > 1 Then
                                    Trabalho = Inicial & Trabalho.Substring(1)
                                Else
                                    Trabalho = Inicial
                                End If
                            End If
                        End If
                    End If
                    PreSaida &= Trabalho 'Encaixa a palavra analisada.
                End If
                If I < A.Length - 1 Then 'Encaixa separador.
                    ' Copies the separator at the same position in the input, which works because
                    ' output and input lengths match up to here.
                    PreSaida &= vEntrada.Substring(PreSaida.Length, 1)
                End If
            Next
            vPalavrasConvertido = PreSaida.Split(Separador)
            ' If the input starts with a separator, the first piece is empty and PrimeiroNome
            ' returns "".
            vPNome = vPalavrasConvertido(0)
        Else
            vPalavrasConvertido = vPalavrasOriginal
            vPNome = String.Empty
        End If
        vSaida = PreSaida
    End Sub

#End Region

#Region " Variáveis privadas "
    ''' <summary>
    ''' Variáveis de trabalho da conversão do nome.
    ''' </summary>
    Dim vEntrada As String
    Dim vSaida As String
    Dim vPNome As String
    Dim vQtPalavras As Integer = 0
    Dim vPalavrasOriginal() As String
    Dim vPalavrasConvertido() As String
#End Region

End Class
