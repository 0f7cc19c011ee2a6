''' <summary>
''' Classe para conversão de valores numéricos entre bases diferentes incluindo Binário, Hexadecimal e Decimal.
''' </summary>
Public Class ConverteBasesNumericas

#Region " Declaração de variáveis privadas "
    Private vBin, vHex As String
    Private vDec As Double
    Private vBinCasas As Integer = 0
#End Region

#Region " Construtor "
    ''' <summary>
    ''' Inicializa os valores de binário e hexadecimal com zeros.
    ''' </summary>
    Public Sub New()
        ' vDec starts at 0, in line with these defaults.
        vBin = "0000"
        vHex = "00"
    End Sub
#End Region

#Region " Propriedades de leitura e gravação conversão "
    ''' <summary>
    ''' Calcula o valor correspondente em Decimal e Hexadecimal a partir de uma string contendo o valor em Binário.
    ''' </summary>
    ''' <value>É uma string contendo um número em Binário.</value>
    ''' <returns>String</returns>
    ''' <remarks>Um erro será lançado caso a string não seja válida.</remarks>
    Public Property ValorBinario() As String
        Get
            Return vBin
        End Get
        Set(ByVal Valor As String)
            vBin = Valor
            ' BinDec must run before Hex because vHex is derived from vDec.
            BinDec()
            vHex = Hex(vDec)
        End Set
    End Property
    ''' <summary>
    ''' Calcula o valor correspondente em Binário e Decimal a partir de uma string contendo um valor em Hexadecimal.
    ''' </summary>
    ''' <returns>String</returns>
    Public Property ValorHexadecimal() As String
        Get
            Return IIf(vBinCasas > 0, vHex.PadLeft(vBinCasas, "0"c), vHex)
        End Get
        Set(ByVal Valor As String)
            vHex = Valor
            HexBin()
            ' HexBin reads only vHex, so vDec can be set after it. The Long type character keeps
            ' four digits from 8000 up positive.
            vDec = Val("&h" & vHex & "&")
        End Set
    End Property
    ''' <summary>
    ''' Define o valor decimal e calcula os valores correspondentes em hexadecimal e binário.
    ''' </summary>
    ''' <returns>Double</returns>
    Public Property ValorDecimal() As Double
        Get
            Return vDec
        End Get
        Set(ByVal Valor As Double)
            vDec = Valor
            ' Hex rounds a fractional Valor to a whole number before converting, so the binary
            ' form drops the fraction.
            vHex = Hex(vDec)
            HexBin()
        End Set
    End Property
    ''' <summary>
    ''' Permite definir o número de casas fixas para o valor binário, preenchido com zeros à esquerda.
    ''' </summary>
    ''' <value>Integer indicando o número de casas binárias</value>
    ''' <returns>Integer</returns>
    Public Property BinarioNumeroDeCasas() As Integer
        Get
            Return vBinCasas
        End Get
        Set(ByVal Valor As Integer)
            vBinCasas = Valor
        End Set
    End Property
#End Region

#Region " Métodos privados para a conversão "
    Private Sub HexBin()
        Dim SBin() As String
        Dim Aux As Integer
        ReDim SBin(15)
        vBin = String.Empty
        SBin(0) = "0000"
        SBin(1) = "0001"
        SBin(2) = "0010"
        SBin(3) = "0011"
        SBin(4) = "0100"
        SBin(5) = "0101"
        SBin(6) = "0110"
        SBin(7) = "0111"
        SBin(8) = "1000"
        SBin(9) = "1001"
        SBin(10) = "1010"
        SBin(11) = "1011"
        SBin(12) = "1100"
        SBin(13) = "1101"
        SBin(14) = "1110"
        SBin(15) = "1111"

        For Aux = 0 To vHex.Length - 1

            ' Each hex digit maps to four bits: "1F" gives "0001" & "1111" = "00011111".
            vBin = vBin + SBin(Val("&h" + vHex.Substring(Aux, 1)))

        Next Aux

        If vBinCasas > 0 Then

            'preencher vBin até vBinCasas
            If vBin.Length < vBinCasas Then
                vBin = vBin.PadLeft(vBinCasas, "0")
            End If

            'tirar excessos de vBin
            If vBin.Length > vBinCasas Then
                ' Leading bits are removed only when all of them are zero, so a value that needs
                ' more than vBinCasas bits keeps its full length. With 2 places, 1 gives "01" from
                ' "0001", while 15 stays "1111".
                If Val(vBin.Substring(0, vBin.Length - vBinCasas)) = 0 Then
                    vBin = vBin.Substring(vBin.Length - vBinCasas)
                End If
            End If

        End If


    End Sub

    Private Sub BinDec()
        Dim PBin As Integer
        Dim Conta As Integer

        Conta = 0
        vDec = 0

        For PBin = vBin.Length - 1 To 0 Step -1
            ' Bits are weighted from the right: "101" gives 1·4 + 0·2 + 1·1 = 5. A non-digit
            ' character makes Integer.Parse throw FormatException, and an empty string gives 0.
            vDec = vDec + (Integer.Parse(vBin.Substring(PBin, 1)) * (2 ^ Conta))
            Conta = Conta + 1
        Next

    End Sub
#End Region

#Region " Métodos públicos para a conversão "
    ''' <summary>
    ''' Calcula o valor decimal correspondente a um número Binário.
    ''' </summary>
    ''' <param name="Binario">String contendo o valor Binário a converter</param>
    ''' <returns>Double</returns>
    Public Function BinarioParaDecimal(ByVal Binario As String) As Double
        Me.ValorBinario = Binario
        Return Me.ValorDecimal
    End Function
    ''' <summary>
    ''' Calcula o valor numérico em Binário correspondente a um valor decimal.
    ''' </summary>
    ''' <param name="Valor">Número Decimal a converter (considera que o valor deve ser inteiro)</param>
    ''' <returns>String</returns>
    Public Function DecimalParaBinario(ByVal Valor As Double) As String
        Me.ValorDecimal = Valor
        Return Me.ValorBinario
    End Function
    ''' <summary>
    ''' Calcula o valor numérico em binário com um número fixo de casas 
    ''' </summary>
    ''' <param name="Valor">Número a converter</param>
    ''' <param name="NumeroDeCasas">Número de casas para compor a sequencia binária</param>
    ''' <returns>String</returns>
    Public Function DecimalParaBinario(ByVal Valor As Double, ByVal NumeroDeCasas As Integer) As String
        ' ex: decimal 15 com NumeroDeCasas=12 resulta no binario "000000001111"
        vBinCasas = NumeroDeCasas
        ' The width set above stays on this object for every later conversion until
        ' BinarioNumeroDeCasas changes it.
        Me.ValorDecimal = Valor
        Return Me.ValorBinario
    End Function
#End Region

End Class
