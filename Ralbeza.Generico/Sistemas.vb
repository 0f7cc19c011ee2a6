' Drives a GSM modem on a serial port to send text messages with AT commands, and converts text
' between character codes and number bases. SMS opens the port on first use, asks the modem for
' its service centre number and, from the form of the reply, picks plain or hex-encoded exchange.
' Every command then goes through MontaEnvio, which writes it, polls for the reply and appends
' both to the Retorno and Debug logs. Envia clears those logs, stores the message in the modem and
' sends it from storage, while ConverteFormato turns text into hex and back for the hex mode.
' Texto also strips accents from text.
Imports System.IO.Ports
Imports Ralbeza.Generico.Texto
Imports System.Threading

Public Class SMS
  Private Normaliza As New TelefoneNormaliza
  Private Porta As New SerialPort
  Private vPorta As String = "COM5"
  Private vTelefone As String = "+5521900000001"
  Private vMensagem As String = String.Empty
  Private vRetorno As String = String.Empty
  Private vDebug As String = String.Empty
  ''' <summary>
  ''' Holds the outcome of the last exchange that sets it: "Ok", the +CMS error text, the parsed
  ''' service centre number, or the message of an exception raised while polling any command. Other
  ''' commands leave it unchanged.
  ''' </summary>
  Private vResultado As String = String.Empty
  Private tDecorrido As TimeSpan
  ''' <summary>
  ''' Starts as Direta and is changed only in AbrePorta, from the first SMSC reply. It decides
  ''' whether numbers and messages are sent as they are or as hex.
  ''' </summary>
  Private vTipoComm As TipoComunicacao = TipoComunicacao.Direta
  Private Tx As New ConverteFormato
  Public Enum TipoComunicacao
    Direta
    Hexadecimal
  End Enum
  ''' <summary>
  ''' Service centre numbers that are only returned by ListaSMSC. No method here sends them to the
  ''' modem by itself.
  ''' </summary>
  Private aSMSC() As SMSC = {New SMSC("Vivo", "+550112102010"), _
  New SMSC("Claro", "+552191105300"), New SMSC("Oi", "+550310000010"), _
  New SMSC("TIM", "+551181136200"), New SMSC("Nextel", "+551178313930"), _
  New SMSC("Brasil Telecom", "+55510160000060"), _
  New SMSC("Plus GSM", "+550112102010"), New SMSC("BRT GSM", "+550160000060"), _
  New SMSC("Sprint", "+17044100000"), New SMSC("Verizon", "+316540951000"), _
  New SMSC("AT&T", "+13123149810"), New SMSC("T-Mobile", "+12063130004")}

  Structure SMSC
    Dim Nome As String
    Dim Codigo As String
    Public Sub New(ByVal Nome As String, ByVal Codigo As String)
      Me.Nome = Nome
      Me.Codigo = Codigo
    End Sub
    Public Overrides Function ToString() As String
      Return Nome + " " + Codigo
    End Function
  End Structure
  ''' <summary>
  ''' Sets Tx to cut hex text from the modem into four-character groups, each turning into one
  ''' character. ASCIItoHex and HexToASCII overwrite the two format settings on each call, so only
  ''' the sizes and separators set here last.
  ''' </summary>
  Public Sub New()
    Tx.EntradaCaracterSeparacao = ""
    Tx.EntradaFormato = ConverteFormato.Formatos.BaseHexadecimal
    Tx.EntradaTamanhoFixo = 4
    Tx.SaidaCaracterSeparacao = ""
    Tx.SaidaFormato = ConverteFormato.Formatos.ASCII
    Tx.SaidaTamanhoFixo = 4
  End Sub
  Public Sub New(ByVal PortaSerial As String)
    Me.New()
    Me.PortaSerial = PortaSerial
  End Sub
  Public ReadOnly Property ListaPortas() As String()
    Get
      Return SerialPort.GetPortNames
    End Get
  End Property
  ''' <summary>
  ''' A new name takes effect only when the port is next opened, since AbrePorta reads it only while
  ''' the port is closed.
  ''' </summary>
  Public Property PortaSerial() As String
    Get
      Return vPorta
    End Get
    Set(ByVal value As String)
      vPorta = value
    End Set
  End Property
  Public Property Telefone() As String
    Get
      Return vTelefone
    End Get
    Set(ByVal value As String)
      ' Whatever the input, the stored number is rebuilt from Normaliza.SomenteNumeros with a
      ' leading +.
      Normaliza.Bruto = value
      vTelefone = "+" + Normaliza.SomenteNumeros
    End Set
  End Property
  Public Property Mensagem() As String
    Get
      Return vMensagem
    End Get
    Set(ByVal value As String)
      vMensagem = value
    End Set
  End Property
  Public ReadOnly Property Debug() As String
    Get
      Return vDebug
    End Get
  End Property
  Public ReadOnly Property Resultado() As String
    Get
      Return vResultado
    End Get
  End Property
  Public ReadOnly Property TempoDecorrido() As TimeSpan
    Get
      Return tDecorrido
    End Get
  End Property
  Public ReadOnly Property Retorno() As String
    Get
      Return vRetorno
    End Get
  End Property
  Public ReadOnly Property ListaSMSC() As SMSC()
    Get
      Return aSMSC
    End Get
  End Property
  ''' <summary>
  ''' Settings are applied only while the port is closed; an open port keeps its settings. The 2 s
  ''' read timeout does not limit MontaEnvio, whose ReadExisting calls return whatever is buffered
  ''' without waiting.
  ''' </summary>
  Private Sub AbrePorta()
    Dim scs As String
    If Not Porta.IsOpen Then
      Porta.PortName = vPorta
      Porta.BaudRate = 9600
      Porta.DataBits = 8
      Porta.StopBits = StopBits.One
      Porta.Parity = Parity.None
      Porta.Handshake = Handshake.None
      Porta.Encoding = System.Text.Encoding.ASCII
      Porta.ReadTimeout = 2000
      Porta.ReceivedBytesThreshold = 1
      ' The SMSC query below runs through the NumeroSMSC getter. Its returned log is not used;
      ' only the number it leaves in vResultado is.
      Porta.Open()
      ' Já testa para detectar modo de comunicação
      scs = NumeroSMSC
      ' The SMSC number the modem reports decides the mode. A leading "+" means plain text. A
      ' leading "0" means each character comes back as hex digits, so a hex "+" starts with "00".
      ' With no number reported the mode stays as it was.
      Select Case Left(vResultado, 1)
        Case "+"
          vTipoComm = TipoComunicacao.Direta
        Case "0"
          vTipoComm = TipoComunicacao.Hexadecimal
      End Select
    End If
  End Sub
  ''' <summary>
  ''' Sets the modem's service centre and returns the exchange log. Resultado reads "Ok" only if the
  ''' modem answered OK.
  ''' </summary>
  Public Function DefineSMSC(ByVal Codigo As String) As String
    NumeroSMSC = Codigo
    Return vRetorno
  End Function
  ''' <summary>
  ''' The getter returns the command log, not the number; MontaEnvio puts the parsed number in
  ''' Resultado. Each read clears both logs and Resultado first.
  ''' </summary>
  Public Property NumeroSMSC() As String
    Get
      vRetorno = String.Empty
      vDebug = String.Empty
      vResultado = String.Empty
      MontaEnvio("AT+CSCA?" + vbCrLf)
      Return vRetorno
    End Get
    Set(ByVal value As String)
      ' Opening the port detects the mode that the choice below needs.
      If Not Porta.IsOpen Then AbrePorta()
      vRetorno = String.Empty
      vDebug = String.Empty
      vResultado = String.Empty
      Select Case vTipoComm
        Case TipoComunicacao.Direta
          ' 145 is the GSM type-of-address for a number in international form with a leading +.
          MontaEnvio("AT+CSCA=" + ControlChars.Quote + value + ControlChars.Quote + ",145" + vbCrLf)
        Case TipoComunicacao.Hexadecimal
          MontaEnvio("AT+CSCA=" + ControlChars.Quote + Tx.ASCIItoHex(value) + ControlChars.Quote + ",145" + vbCrLf)
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Goes through the properties, so the phone number is normalized before sending.
  ''' </summary>
  Public Function Envia(ByVal Telefone As String, ByVal Mensagem As String) As String
    Me.Telefone = Telefone
    Me.Mensagem = Mensagem
    Return Envia()
  End Function
  ''' <summary>
  ''' Returns the log of every command and reply of this send. The outcome is in Resultado ("Ok" or
  ''' the +CMS error text), and the time taken, including any port opening, is in TempoDecorrido.
  ''' </summary>
  Public Function Envia() As String
    Dim inicio As DateTime = DateTime.Now
    Dim cd As String = "1" ' Indice para controle de envio
    ' Opening the port reads the SMSC, which clears the logs, so it is done before they start.
    If Not Porta.IsOpen Then AbrePorta()
    vRetorno = String.Empty
    vDebug = String.Empty
    vResultado = String.Empty
    MontaEnvio("AT" + vbCrLf)
    MontaEnvio("AT" + vbCrLf)
    ' Flag 4 of AT+CMGD deletes every stored message, not only slot 1.
    MontaEnvio("AT+CMGD=1,4" + vbCrLf) ' Limpa registros anteriores
    ' Hex mode keeps text mode too; only the characters themselves are hex-encoded.
    MontaEnvio("AT+CMGF=1" + vbCrLf) ' Seta codificação para texto direto
    Select Case vTipoComm
      Case TipoComunicacao.Direta
        MontaEnvio("AT+CMGW=" + ControlChars.Quote + vTelefone + ControlChars.Quote + vbCrLf)
        ' Ctrl-Z (&H1A) ends the message body. The reply to this line carries the +CMGW storage
        ' index.
        cd = MontaEnvio(vMensagem + Chr(&H1A))
      Case TipoComunicacao.Hexadecimal
        MontaEnvio("AT+CMGW=" + ControlChars.Quote + Tx.ASCIItoHex(vTelefone) + ControlChars.Quote + vbCrLf)
        cd = MontaEnvio(Tx.ASCIItoHex(vMensagem) + Chr(&H1A))
    End Select
    ' The message is first written to storage with AT+CMGW and only sent from there by AT+CMSS,
    ' from the slot that the modem reports as "+CMGW: <index>".
    If cd.Contains("+CMGW: ") Then cd = Val(cd.Substring(cd.IndexOf("+CMGW: ") + 7)) Else cd = "1"
    MontaEnvio("AT+CMSS=" + cd + vbCrLf) ' Envia final
    tDecorrido = DateTime.Now() - inicio
    Return vRetorno
  End Function
  ''' <summary>
  ''' Sends one command and polls ReadExisting every 100 ms for at most 600 rounds, about 60 s,
  ''' stopping early when the reply reaches a known end. Bytes already waiting before the write are
  ''' read first and stay at the front of the returned reply.
  ''' </summary>
  Private Function MontaEnvio(ByVal Comando As String) As String
    Dim Retorno As String = String.Empty
    Dim contador As Integer = 0
    vRetorno += "[" + Comando + "]" + vbCrLf
    vDebug += Decompoe(Comando) + vbCrLf
    ' Opening from here recurses once, because AbrePorta sends its SMSC query through this same
    ' method, with the port already open.
    If Not Porta.IsOpen Then AbrePorta()
    Retorno += Porta.ReadExisting
    Porta.Write(Comando)
    Try
      Retorno += Porta.ReadExisting
      For contador = 1 To 600
        Thread.Sleep(100)
        Retorno += Porta.ReadExisting
        ' TESTES ESPECIFICOS PARA COMANDOS CONHECIDOS (E IMPORTANTES)
        If Comando.StartsWith("AT+CMGW") And Retorno.EndsWith("> ") Then Exit For
        If Comando.StartsWith("AT+CMSS=") And Retorno.IndexOf("OK") > 0 Then
          vResultado = "Ok"
          Exit For
        End If
        ' Everything from "+CMS " to the end of the reply so far becomes Resultado.
        If Comando.StartsWith("AT+CMSS=") And Retorno.IndexOf("+CMS ") > 0 Then
          vResultado = Retorno.Substring(Retorno.IndexOf("+CMS "))
          Exit For
        End If
        If Comando.StartsWith("AT+CSCA?") And Retorno.IndexOf("OK") > 0 Then
          Select Case vTipoComm
            Case TipoComunicacao.Direta
              ' The number is the text between the first space-quote and the quote-comma. For a
              ' reply of +CSCA: "+123",145 that is +123.
              vResultado = Retorno.Substring(Retorno.IndexOf(" " + ControlChars.Quote) + 2, Retorno.IndexOf(ControlChars.Quote + ",") - Retorno.IndexOf(" " + ControlChars.Quote) - 2)
            Case TipoComunicacao.Hexadecimal
              ' Same slice as above, decoded from hex through Tx.
              vResultado = Tx.HexToASCII(Retorno.Substring(Retorno.IndexOf(" " + ControlChars.Quote) + 2, Retorno.IndexOf(ControlChars.Quote + ",") - Retorno.IndexOf(" " + ControlChars.Quote) - 2))
          End Select
          Exit For
        End If
        If Comando.StartsWith("AT+CSCA=") And Retorno.IndexOf("OK") > 0 Then
          vResultado = "Ok"
          Exit For
        End If
        ' TESTES GENÉRICOS
        If Retorno.EndsWith(vbCrLf) And _
        (Retorno.IndexOf("OK") > 0 Or Retorno.IndexOf("ERROR") > 0) Then Exit For
      Next
    Catch ex As Exception
      ' An exception ends polling; its message replaces Resultado, and the reply read so far is
      ' still logged.
      vResultado = ex.Message
    End Try
    ' Picks up bytes that arrived after polling stopped.
    Retorno += Porta.ReadExisting
    vDebug += Decompoe(Retorno) + vbCrLf
    vRetorno += "{" + Retorno + "}" + vbCrLf + vbCrLf
    Return Retorno
  End Function
  ''' <summary>
  ''' Lists each character as its three-digit code followed by a space; "AT" gives "065 084 ".
  ''' </summary>
  Private Function Decompoe(ByVal Texto As String) As String
    Dim Retorno As String = String.Empty
    Dim contador As Integer
    For contador = 0 To Texto.Length - 1
      Retorno += Format(Asc(Texto.Substring(contador, 1)), "000") + " "
    Next
    Return Retorno
  End Function
End Class
Public Class Texto
  ''' <summary>
  ''' Example: "Ação" gives "Acao", because each accented letter is uppercased, mapped to its base
  ''' letter, then lowered again. Characters below 32 or above 127 with no mapping become '.', so a
  ''' CR or LF also turns into a dot.
  ''' </summary>
  Public Function Desacentua(ByVal Texto As String) As String
    Dim c As Integer
    Dim l As Char
    Dim maiuscula As Boolean = False
    Dim Retorno As New System.Text.StringBuilder
    For c = 0 To Texto.Length - 1
      ' Case is recorded before uppercasing so the mapped letter can be lowered again at the end.
      maiuscula = [Char].IsUpper(Texto.Substring(c, 1))
      l = Texto.Substring(c, 1).ToUpper
      If Asc(l) > 127 Or Asc(l) < 32 Then
        Select Case l
          Case "À"c, "Á"c, "Â"c, "Ã"c, "Ä"c
            l = "A"c
          Case "È"c, "É"c, "Ê"c, "Ë"c
            l = "E"c
          Case "Ì"c, "Í"c, "Î"c, "Ï"c
            l = "I"c
          Case "Ò"c, "Ó"c, "Ô"c, "Õ"c, "Ö"c
            l = "O"c
          Case "Ù"c, "Ú"c, "Û"c, "Ü"c
            l = "U"c
          Case "Ý"c
            l = "Y"c
          Case "Ç"c
            l = "C"c
          Case Else
            l = "."c
        End Select
      End If
      If maiuscula = False Then l = Char.ToLower(l)
      Retorno.Append(l)
    Next c
    Return Retorno.ToString
  End Function
  ''' <summary>
  ''' Splits Entrada into items, turns each into an integer from the input format, then writes each
  ''' out in the output format joined by the output separator. Base conversions go through
  ''' ConverteBasesNumericas.
  ''' </summary>
  Public Class ConverteFormato
    Private vEntrada As String = String.Empty
    Private vSaida As String = String.Empty
    Private vSeq() As Integer
    Private vSeparador As Char = " "c
    Private vSepSaida As String = String.Empty
    Private fEntrada As Formatos = Formatos.BaseBinaria
    Private fSaida As Formatos = Formatos.ASCII
    Private vCasas As Integer = 4
    Private vTamanho As Integer = 0
    Private vTamSaida As Integer = 3
    Public Enum Formatos
      BaseDecimal
      BaseBinaria
      BaseHexadecimal
      ASCII
    End Enum
    Public Property Entrada() As Object
      Get
        Return vEntrada
      End Get
      Set(ByVal value As Object)
        vEntrada = value
      End Set
    End Property
    Public Property EntradaTamanhoFixo() As Integer
      Get
        Return vTamanho
      End Get
      Set(ByVal value As Integer)
        vTamanho = value
      End Set
    End Property
    Public Property SaidaTamanhoFixo() As Integer
      Get
        Return vTamSaida
      End Get
      Set(ByVal value As Integer)
        vTamSaida = value
      End Set
    End Property
    Public Property EntradaCaracterSeparacao() As String
      Get
        Return vSeparador
      End Get
      Set(ByVal value As String)
        vSeparador = value
      End Set
    End Property
    Public Property SaidaCaracterSeparacao() As String
      Get
        Return vSepSaida
      End Get
      Set(ByVal value As String)
        vSepSaida = value
      End Set
    End Property
    Public Property EntradaFormato() As Formatos
      Get
        Return fEntrada
      End Get
      Set(ByVal value As Formatos)
        fEntrada = value
      End Set
    End Property
    Public Property SaidaFormato() As Formatos
      Get
        Return fSaida
      End Get
      Set(ByVal value As Formatos)
        fSaida = value
      End Set
    End Property
    ''' <summary>
    ''' Each read converts Entrada afresh with the current settings.
    ''' </summary>
    Public ReadOnly Property Resultado() As String
      Get
        Converte()
        Return vSaida
      End Get
    End Property
    ''' <summary>
    ''' Input ASCII and output hex stay set after the call returns, so a later Resultado read uses
    ''' them.
    ''' </summary>
    Public Function ASCIItoHex(ByVal TextoASCII As String) As String
      vEntrada = TextoASCII
      fEntrada = Formatos.ASCII
      fSaida = Formatos.BaseHexadecimal
      Converte()
      Return vSaida
    End Function
    Public Function HexToASCII(ByVal TextoHexa As String) As String
      vEntrada = TextoHexa
      fEntrada = Formatos.BaseHexadecimal
      fSaida = Formatos.ASCII
      Converte()
      Return vSaida
    End Function
    Private Sub Converte()
      Dim vStr() As String = vEntrada.Split(vSeparador)
      Dim vInt() As Integer = {0}
      Dim vSaiStr() As String = {""}
      Dim I As Integer = 0
      Dim oConx As New ConverteBasesNumericas
      ' Seta automaticamente entradas com tamanho fixo 1 para o formato ASCII (só nesta conversão)
      Dim vTamanho As Integer = Me.vTamanho
      If fEntrada = Formatos.ASCII Then
        vTamanho = 1
      End If
      ' Se o tamanho for predefinido e fixo então a leitura será feita sequencialmente
      If vTamanho > 0 Then
        ' Example: "ABCD1234" with size 4 gives ReDim vStr(2), three slots: "ABCD", "1234" and a
        ' third left Nothing, which the loops below skip.
        ReDim vStr(CInt(vEntrada.Length / vTamanho))
        For I = 0 To CInt((vEntrada.Length / vTamanho) - 1)
          vStr(I) = vEntrada.Substring(I * vTamanho, vTamanho)
        Next
      End If
      ' Deixa a "saída" do mesmo tamanho da entrada
      ReDim vInt(vStr.Length)
      ReDim vSaiStr(vStr.Length)
      ' Converte o array de entrada para valores decimais
      For I = 0 To vStr.Length - 1
        ' VB string comparison treats an empty string as equal to Nothing, so empty items from a
        ' split, such as between two separators, are skipped too.
        If vStr(I) <> Nothing Then
          Select Case fEntrada
            Case Formatos.BaseBinaria
              vInt(I) = oConx.BinarioParaDecimal(vStr(I))
            Case Formatos.BaseDecimal
              vInt(I) = Val(vStr(I))
            Case Formatos.BaseHexadecimal
              oConx.ValorHexadecimal = vStr(I)
              vInt(I) = oConx.ValorDecimal
            Case Formatos.ASCII
              vInt(I) = Asc(vStr(I))
          End Select
        End If
      Next I
      ' Converte do numerico para uma String com o separador selecionado
      oConx.BinarioNumeroDeCasas = vTamSaida
      For I = 0 To vStr.Length - 1
        If vStr(I) <> Nothing Then
          Select Case fSaida
            Case Formatos.BaseBinaria
              vSaiStr(I) = oConx.DecimalParaBinario(vInt(I))
            Case Formatos.BaseDecimal
              ' The integer is stored as its decimal text.
              vSaiStr(I) = vInt(I)
            Case Formatos.BaseHexadecimal
              oConx.ValorDecimal = vInt(I)
              vSaiStr(I) = oConx.ValorHexadecimal
            Case Formatos.ASCII
              ' Chr turns each value back into one character, so HexToASCII yields one character
              ' per input group.
              vSaiStr(I) = Chr(vInt(I))
          End Select
        End If
      Next I
      vSaida = String.Empty
      For I = 0 To vStr.Length - 1
        ' Slots left Nothing add no separator either.
        If vStr(I) <> Nothing Then vSaida += vSaiStr(I) + vSepSaida
      Next
      ' Removes the separator added after the last item. With an empty separator or no item
      ' nothing is removed.
      If vSaida <> String.Empty Then vSaida = vSaida.Substring(0, vSaida.Length - vSepSaida.Length)
    End Sub
  End Class
End Class
