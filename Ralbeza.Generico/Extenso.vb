''' <summary>
''' Classe para a formatação de números para texto por extenso (em português)
''' </summary>
Public Class Extenso

#Region " Construtor "
    ''' <summary>
    ''' Inicializa o array de números.
    ''' </summary>
    ''' <remarks>Construtor da classe, que não deve possuir parâmetro</remarks>
    Public Sub New()
        ' Table layout: indexes 1–19 hold units and teens; 20–27 hold the tens, with n·10 at index
        ' 18 + n; 28–36 hold the hundreds, with n·100 at index 27 + n; 37–39 hold scale words; 40
        ' is empty.
        Numeros(1) = "um"
        Numeros(2) = "dois"
        Numeros(3) = "três"
        Numeros(4) = "quatro"
        Numeros(5) = "cinco"
        Numeros(6) = "seis"
        Numeros(7) = "sete"
        Numeros(8) = "oito"
        Numeros(9) = "nove"
        Numeros(10) = "dez"
        Numeros(11) = "onze"
        Numeros(12) = "doze"
        Numeros(13) = "treze"
        Numeros(14) = "quatorze"
        Numeros(15) = "quinze"
        Numeros(16) = "dezesseis"
        Numeros(17) = "dezessete"
        Numeros(18) = "dezoito"
        Numeros(19) = "dezenove"
        Numeros(20) = "vinte"
        Numeros(21) = "trinta"
        Numeros(22) = "quarenta"
        Numeros(23) = "cinqüenta"
        Numeros(24) = "sessenta"
        Numeros(25) = "setenta"
        Numeros(26) = "oitenta"
        Numeros(27) = "noventa"
        Numeros(28) = "cem"
        Numeros(29) = "duzentos"
        Numeros(30) = "trezentos"
        Numeros(31) = "quatrocentos"
        Numeros(32) = "quinhentos"
        Numeros(33) = "seiscentos"
        Numeros(34) = "setecentos"
        Numeros(35) = "oitocentos"
        Numeros(36) = "novecentos"
        ' Indexes 37 and 38 hold stems without their endings.
        Numeros(37) = "bilh"
        Numeros(38) = "milh"
        Numeros(39) = "mil"
        Numeros(40) = ""
    End Sub
#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Número numérico de entrada para conversão
    ''' </summary>
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    Public Property ValorNumerico() As Double
        Get
            Return vEntrada
        End Get
        Set(ByVal Valor As Double)
            ' Setting the value does not refresh ValorExtenso; only the indexed
            ' ValorExtenso(Numerico) runs Converte.
            vEntrada = Valor
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que devolve o valor convertido para extenso
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property ValorExtenso() As String
        Get
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Converte um número numérico em extenso
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property ValorExtenso(ByVal Numerico As Double) As String
        Get
            ' Reading this replaces ValorNumerico as a side effect.
            ValorNumerico = Numerico
            Converte()
            Return vSaida
        End Get
    End Property
    ''' <summary>
    ''' Indica se a conversão é de valor monetário.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Property TipoDinheiro() As Boolean
        Get
            Return vTipoDinheiro
        End Get
        Set(ByVal Valor As Boolean)
            vTipoDinheiro = Valor
        End Set
    End Property
#End Region

#Region " Métodos públicos"
    Private Sub Converte()
        Dim Valor As Decimal = Math.Abs(CDec(vEntrada))
        ' Money is rounded to centavos before it is split: 2.999 is três reais.
        If vTipoDinheiro Then Valor = Decimal.Round(Valor, 2)
        Dim Inteiro As Long = CLng(Decimal.Truncate(Valor))
        Dim Centavos As Integer = CInt(Decimal.Round((Valor - Inteiro) * 100))
        If Not vTipoDinheiro Then
            vSaida = If(Inteiro = 0, "zero", Inteiros(Inteiro))
        ElseIf Inteiro = 0 And Centavos > 0 Then
            vSaida = Centena(Centavos) & If(Centavos = 1, " centavo", " centavos")
        Else
            vSaida = If(Inteiro = 0, "zero", Inteiros(Inteiro))
            ' "de reais" depois de milhões ou bilhões redondos
            If Inteiro >= 1000000 And Inteiro Mod 1000000 = 0 Then vSaida &= " de"
            vSaida &= If(Inteiro = 1, " real", " reais")
            If Centavos > 0 Then vSaida &= " e " & Centena(Centavos) & If(Centavos = 1, " centavo", " centavos")
        End If
    End Sub

    ''' <summary>
    ''' Bilhões, milhões, milhares e unidades; "e" junta o último grupo quando ele é menor que
    ''' 100 ou uma centena redonda.
    ''' </summary>
    Private Function Inteiros(ByVal Valor As Long) As String
        Dim Grupos() As Integer = {CInt(Valor \ 1000000000 Mod 1000), CInt(Valor \ 1000000 Mod 1000), CInt(Valor \ 1000 Mod 1000), CInt(Valor Mod 1000)}
        Dim Partes As New List(Of String)
        Dim Ultimo As Integer = 0
        For i As Integer = 0 To 3
            If Grupos(i) = 0 Then Continue For
            Select Case i
                Case 0, 1
                    Partes.Add(Centena(Grupos(i)) & " " & Numeros(37 + i) & If(Grupos(i) = 1, "ão", "ões"))
                Case 2
                    Partes.Add(If(Grupos(i) = 1, Numeros(39), Centena(Grupos(i)) & " " & Numeros(39)))
                Case Else
                    Partes.Add(Centena(Grupos(i)))
            End Select
            Ultimo = Grupos(i)
        Next
        Dim Texto As String = Partes(Partes.Count - 1)
        If Partes.Count > 1 Then
            Texto = String.Join(" ", Partes.GetRange(0, Partes.Count - 1)) & If(Ultimo < 100 Or Ultimo Mod 100 = 0, " e ", " ") & Texto
        End If
        Return Texto
    End Function

    ''' <summary>
    ''' Um número de 1 a 999.
    ''' </summary>
    Private Function Centena(ByVal Valor As Integer) As String
        If Valor = 100 Then Return Numeros(28)
        Dim Partes As New List(Of String)
        Dim Resto As Integer = Valor Mod 100
        If Valor >= 200 Then Partes.Add(Numeros(27 + Valor \ 100))
        If Valor > 100 And Valor < 200 Then Partes.Add("cento")
        If Resto > 0 And Resto < 20 Then Partes.Add(Numeros(Resto))
        If Resto >= 20 Then
            Partes.Add(Numeros(18 + Resto \ 10))
            If Resto Mod 10 > 0 Then Partes.Add(Numeros(Resto Mod 10))
        End If
        Return String.Join(" e ", Partes)
    End Function
#End Region

#Region " Declarações Privadas "
    ''' <summary>
    ''' Only indexes 1 to 40 are filled; index 0 and indexes 41 to 100 stay Nothing.
    ''' </summary>
    Dim Numeros(100) As String
    Private vEntrada As Double = 0
    Private vSaida As String = String.Empty
    Private vTipoDinheiro As Boolean = False
#End Region

End Class
