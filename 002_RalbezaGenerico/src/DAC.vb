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

    End Sub

    Private Sub Calcula11()

    End Sub

    Private Sub Calcula100()

    End Sub

    Dim vEntrada As Double
    Dim vSaida As String
End Class
