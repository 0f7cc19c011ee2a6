''' <summary>
''' Classe com funções úteis e de uso frequente.
''' </summary>
''' <remarks>
''' Entre as facilidades incluídas existe o NotNull para substituir Nothing por String Vazia.<br/>
''' Implementa a mesma funcionalidade proporcionada pela função Oracle NVL, porém para VB.
''' </remarks>
Public Class FuncoesGerais
    ''' <summary>
    ''' Retorna Parametro se diferente de Nothing, senão retorna ""
    ''' </summary>
    ''' <returns>String</returns>
    ''' <param name="Parametro">String</param>
    Public Function NotNull(ByVal Parametro As String) As String
        ' If returns "" only when Parametro is Nothing. An empty or blank string passes through
        ' unchanged.
        Return If(Parametro, "")
    End Function
    ''' <summary>
    ''' Converte um texto em double, independente de ser padrão inglês ou brasileiro.
    ''' </summary>
    ''' <param name="Texto">String contendo o valor numérico a converter, que pode ser tanto padrão inglês quanto brasileiro</param>
    ''' <returns>Double</returns>
    Public Function SVal(ByVal Texto As String) As Double
        ' Val always reads "." as the decimal point, whatever the culture, which is why
        ' SomenteNumeros rewrites the separator to ".". An empty result gives 0.
        Return Val(Me.SomenteNumeros(Texto))
    End Function
    ''' <summary>
    ''' Extrai somente números de um texto qualquer, sem nenhum outro caracter.
    ''' </summary>
    ''' <param name="Texto">String contendo texto de qualquer tipo</param>
    ''' <returns>Apenas números</returns>
    Public Function SomenteNumeros(ByVal Texto As String) As String
        Dim nContador As Integer
        Dim nPos As Integer
        Dim sNumero As String
        Dim bEx As Boolean

        ' Trimming first lets the minus-sign test below look at the first visible character.
        Texto = LTrim(Texto)                        'tira espaços a dir e a esq
        Texto = RTrim(Texto)

        sNumero = ""
        bEx = True
        nPos = Len(Texto)
        ' The scan runs right to left, so only the last "." or "," becomes the decimal point and
        ' earlier ones are dropped as thousand separators. Both "1.234,56" and "1,234.56" give
        ' "1234.56".
        For nContador = nPos To 1 Step -1

            ' Codes 48 to 57 are the digits "0" to "9". Every other character, the minus sign
            ' included, is dropped here.
            If Asc(Mid(Texto, nContador, 1)) < 48 Or Asc(Mid(Texto, nContador, 1)) > 57 Then
                If bEx Then
                    If Mid(Texto, nContador, 1) = "." Or Mid(Texto, nContador, 1) = "," Then
                        sNumero = "." & sNumero
                        bEx = False
                    End If
                End If
            Else
                sNumero = Mid(Texto, nContador, 1) & sNumero
            End If
        Next

        ' A minus sign counts only when it is the first character after trimming, so "R$ -5"
        ' yields "5".
        If Left(Texto, 1) = "-" Then sNumero = "-" & sNumero

        Return sNumero
    End Function

    ''' <summary>
    ''' Converte de String para Date forçando a verificação de barra "/" no final da string.
    ''' </summary>
    ''' <param name="Texto">String no formato dd/mm/yyyy ou dd/mm, que necessita converter para Date</param>
    ''' <returns>Date</returns>
    ''' <remarks>Garante sempre um valor de data, para strings como "dd/mm/" e "dd/mm".</remarks>
    Public Function CToD(ByVal Texto As String) As Date
        Dim StrTeste As String
        StrTeste = Texto
        If Right$(StrTeste, 1) = "/" Then StrTeste = StrTeste & "01"
        If Len(StrTeste) = 4 Then StrTeste = StrTeste & "1"
        ' Empty input falls back to today's date.
        If StrTeste = "" Then StrTeste = Format$(Now(), "dd/MM/yyyy")
        ' CDate parses with the current culture and throws InvalidCastException on text it cannot
        ' read.
        Return CDate(StrTeste)

    End Function

    ''' <summary>
    ''' Elimina todos os espaços de um texto, sem nem mesmo os separadores de palavra.
    ''' </summary>
    ''' <param name="Texto">Qualquer tipo de Texto</param>
    ''' <returns>Texto</returns>
    ''' <remarks>Semelhante à função Trim do Visual Basic, porém não se limita a tirar os espaços no início e final do texto.</remarks>
    Public Function SuperTrim(ByVal Texto) As String
        Dim StrSaida As String
        Dim StrTemp As String
        Dim nCount As Integer

        Texto = Me.NotNull(Texto)

        If Len(Texto) = 0 Then Return Texto

        StrSaida = ""
        For nCount = 1 To Len(Texto)
            ' Only Chr(32) is removed; tabs and other whitespace stay.
            If Mid(Texto, nCount, 1) = Chr(32) Then
                StrTemp = ""
            Else
                StrTemp = Mid(Texto, nCount, 1)
            End If
            StrSaida = StrSaida & StrTemp
        Next nCount

        Return StrSaida
    End Function

    ''' <summary>
    ''' Valida um número como sendo um PIS ou PASEP válido para o Banco do Brasil
    ''' </summary>
    ''' <param name="PISPASEP">String com o PIS/PASEP</param>
    ''' <returns>True se for válido</returns>
    Public Function ValidaPISPASEP(ByVal PISPASEP As String) As Boolean
        Dim CVerif As Integer
        Dim Pesos As String
        Dim Dac As Integer
        Dim nCount As Integer

        ' Val returns 0 both for all-zero numbers and for text not starting with a digit, so both
        ' are rejected before the length check.
        If Val(PISPASEP) = 0 Then Return False

        '-----------------------
        ' CALCULO DO DAC PIS/PASEP
        '-----------------------
        If Len(PISPASEP) <> 11 Then Return False

        ' Each weight multiplies the digit in the same position among the first ten.
        Pesos = "3298765432"

        CVerif = 0
        For nCount = 1 To 10
            CVerif = CVerif + Val(Mid(PISPASEP, nCount, 1)) * Val(Mid(Pesos, nCount, 1))
        Next nCount

        ' Example: "1234567890" weighted gives 231, and 231 Mod 11 = 0, so the check digit is 0
        ' and "12345678900" passes.
        Dac = CVerif Mod 11

        ' A remainder of 1 gives 10, whose check digit is 0.
        If Dac <> 0 Then Dac = 11 - Dac
        If Dac = 10 Then Dac = 0

        If Dac <> Val(Mid(PISPASEP, 11, 1)) Then Return False

        Return True
    End Function

End Class
