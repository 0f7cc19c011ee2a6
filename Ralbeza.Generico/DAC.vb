''' <summary>
''' Classe responsável por calcular os dígitos verificadores dos esquemas de identificação mais utilizados.
''' </summary>
Public Class DAC
    ''' <summary>
    ''' Construtor da classe de cálculo de DAC
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Construtor da classe que já define o valor para cálculo.
    ''' </summary>
    ''' <param name="ValorEntrada">Valor a ser usado no cálculo, convertido para Double</param>
    Public Sub New(ByVal ValorEntrada As Object)
        ' CDbl turns Nothing into 0, parses strings with the current culture and throws
        ' InvalidCastException on non-numeric text.
        ValorParaCalculo = CDbl(ValorEntrada)
    End Sub

    ''' <summary>
    ''' Propriedade que define o valor a ser calculado o DAC
    ''' </summary>
    ''' <returns>Double</returns>
    Public Property ValorParaCalculo() As Double
        Get
            Return vEntrada
        End Get
        Set(ByVal Valor As Double)
            ' A Double holds integers exactly only up to 2^53, about 9.007 × 10^15, so longer
            ' identifiers can lose their low digits.
            vEntrada = Valor
        End Set
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 10
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Modulo10() As String
        Get
            ' Uses the value set earlier. vSaida is shared by all three moduli and holds only the
            ' last result.
            Calcula10()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 10 para um número passado como parametro
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Modulo10(ByVal Valor As Double) As String
        Get
            ' The indexed form replaces ValorParaCalculo for later reads.
            ValorParaCalculo = Valor
            Calcula10()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 11
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Modulo11() As String
        Get
            Calcula11()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 11 de um número passado como parametro
    ''' </summary>
    ''' <param name="Valor">Double</param>
    ''' <returns>String</returns>
    Public ReadOnly Property Modulo11(ByVal Valor As Double) As String
        Get
            ValorParaCalculo = Valor
            Calcula11()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 100
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>string</returns>
    Public ReadOnly Property Modulo100() As String
        Get
            Calcula100()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Soma dos produto em Módulo 100 de um número passado como parametro
    ''' </summary>
    ''' <param name="Valor">Double</param>
    ''' <value>String</value>
    ''' <returns>string</returns>
    Public ReadOnly Property Modulo100(ByVal Valor As Double) As String
        Get
            ValorParaCalculo = Valor
            Calcula100()
            Return vSaida
        End Get
    End Property

    Private Sub Calcula10()
        ' Pesos 2, 1, 2, 1 ... a partir do dígito mais à direita; um produto acima de 9 conta
        ' como a soma de seus dígitos.
        Dim Digitos As String = Fix(vEntrada).ToString("0")
        Dim Soma As Integer = 0
        Dim Peso As Integer = 2
        For i As Integer = Digitos.Length - 1 To 0 Step -1
            Dim Produto As Integer = CInt(Val(Digitos(i))) * Peso
            If Produto > 9 Then Produto -= 9
            Soma += Produto
            Peso = 3 - Peso
        Next
        vSaida = ((10 - Soma Mod 10) Mod 10).ToString()
    End Sub

    Private Sub Calcula11()
        Dim DV As Integer = 11 - SomaPesos2a9() Mod 11
        If DV >= 10 Then DV = 0
        vSaida = DV.ToString()
    End Sub

    Private Sub Calcula100()
        vSaida = ((100 - SomaPesos2a9() Mod 100) Mod 100).ToString("00")
    End Sub

    ''' <summary>
    ''' Soma dos produtos com pesos de 2 a 9 (e de novo 2) a partir do dígito mais à direita.
    ''' </summary>
    Private Function SomaPesos2a9() As Integer
        Dim Digitos As String = Fix(vEntrada).ToString("0")
        Dim Soma As Integer = 0
        Dim Peso As Integer = 2
        For i As Integer = Digitos.Length - 1 To 0 Step -1
            Soma += CInt(Val(Digitos(i))) * Peso
            Peso = If(Peso = 9, 2, Peso + 1)
        Next
        Return Soma
    End Function

    Dim vEntrada As Double
    Dim vSaida As String
End Class
