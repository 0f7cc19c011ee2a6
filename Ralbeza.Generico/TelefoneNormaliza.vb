Imports System
Imports System.IO
Imports System.Net


''' <summary>
''' Splits a free-form phone number into country, area, prefix and suffix parts held in fields.
''' Setting Bruto, PaisFormato or FormatoMascara reruns Formata, so the parts always describe the
''' current raw text under the current country hint; Operadora and EnviaSMSMobilePronto make
''' blocking HTTP requests.
''' </summary>
Public Class TelefoneNormaliza

    Private Structure aOperadora
        Public Codigo As Integer
        Public Nome As String
        Public Sub New(Codigo As Integer, Nome As String)
            Me.New()
            Me.Codigo = Codigo
            Me.Nome = Nome
        End Sub
    End Structure
    ''' <summary>
    ''' Country hint for Formata: Automatico and Brasil are treated alike, and EUA switches 10- and
    ''' 11-digit numbers to a 3-3-4 split.
    ''' </summary>
    Public Enum FormatoPais
        Automatico = 0
        Brasil = 55
        EUA = 2
    End Enum
    ''' <summary>
    ''' Each SemPais member is exactly 10 above its with-country twin, and Formatado relies on that
    ''' offset to drop the country.
    ''' </summary>
    Public Enum FormatoNumero
        AreaEntreParenteses = 0
        AreaEntreTracos
        AreaEntreEspacos
        AreaEntreParentesesSemPais = 10
        AreaEntreTracosSemPais
        AreaEntreEspacosSemPais
    End Enum
    Dim vBruto As String = String.Empty
    Dim vFormatado As String = String.Empty
    Dim vPais As String = String.Empty
    Dim vArea As String = String.Empty
    Dim vPrefixo As String = String.Empty
    Dim vSufixo As String = String.Empty
    Dim vfPais As FormatoPais = FormatoPais.Automatico
    Dim vfNumero As FormatoNumero = FormatoNumero.AreaEntreParenteses
    ''' <summary>
    ''' Area codes where a four-digit mobile prefix gets a leading 9; filled only by the
    ''' parameterless constructor, which every other overload calls first.
    ''' </summary>
    Dim Nove As New List(Of Integer)
    ''' <summary>
    ''' Area and country used for 7- to 9-digit input that carries neither; the (Integer, Integer)
    ''' constructor replaces both.
    ''' </summary>
    Dim vAreaPadrao As String = "21"
    Dim vPaisPadrao As String = "55"
    Private vOperadora As String = String.Empty
    Private vECelular As Boolean = False

    ' =============================================
    ' Relação de DDDs que tem Prefixos com 9 dígitos
    '
    ' 2014-11-02
    ' 11,12,13,14,15,16,17,18,19,21,22
    ' 24,27,28
    ' 91,92,93,94,95,96,97,98,99
    '
    ' 2015-11-02
    ' 31,32,33,34,35,37,38,71,73,74,75,77
    ' 79,81,82,83,84,85,86,87,88,89
    '
    ' 2016-11-02
    ' 41,42,43,44,45,46,47,48,49,51
    ' 53,54,55,61,62,63,64,65,66,67,68,69
    Public Sub New()
        ' The first two groups are always loaded; each later group is added only when today's date
        ' is past the date in its test, so the set depends on the clock at construction.
        Nove.AddRange({11, 12, 13, 14, 15, 16, 17, 18, 19})
        Nove.AddRange({21, 22, 24, 27, 28})
        If Date.Today > Date.Parse("2014-11-02 00:00:00") Then
            Nove.AddRange({91, 92, 93, 94, 95, 96, 97, 98, 99})
        End If
        If Date.Today > Date.Parse("2015-11-02 00:00:00") Then
            Nove.AddRange({31, 32, 33, 34, 35, 37, 38, 71, 73, 74, 75, 77, 79, 81, 82, 83, 84, 85, 86, 87, 88, 89})
        End If
        If Date.Today > Date.Parse("2016-11-02 00:00:00") Then
            Nove.AddRange({41, 42, 43, 44, 45, 46, 47, 48, 49, 51, 53, 54, 55, 61, 62, 63, 64, 65, 66, 67, 68, 69})
        End If
    End Sub
    Public Sub New(ByVal PaisFormato As FormatoPais)
        Me.New()
        vfPais = PaisFormato
    End Sub

    Public Sub New(ByVal PaisFormato As FormatoPais, ByVal Formato As FormatoNumero)
        Me.New()
        vfPais = PaisFormato
        vfNumero = Formato
    End Sub
    ''' <summary>
    ''' Country comes first, then area; both pass through Integer.ToString, so leading zeros are
    ''' lost, e.g. an area of 011 is stored as 11.
    ''' </summary>
    Public Sub New(ByVal PaisDefault As Integer, AreaDefault As Integer)
        Me.New()
        vAreaPadrao = AreaDefault.ToString
        vPaisPadrao = PaisDefault.ToString
    End Sub

    ''' <summary>
    ''' Me.New() must run before Bruto is set, because the Bruto setter calls Formata, which reads
    ''' Nove.
    ''' </summary>
    Public Sub New(ByVal NumeroBruto As String)
        Me.New()
        Bruto = NumeroBruto
    End Sub

    Public Property Bruto As String
        Get
            Return vBruto
        End Get
        Set(value As String)
            vBruto = value
            Formata()
        End Set
    End Property
    Public Property PaisFormato As FormatoPais
        Get
            Return vfPais
        End Get
        Set(value As FormatoPais)
            vfPais = value
            Formata()
        End Set
    End Property
    Public Property FormatoMascara As FormatoNumero
        Get
            Return vfNumero
        End Get
        Set(value As FormatoNumero)
            vfNumero = value
            Formata()
        End Set
    End Property

    Public ReadOnly Property Formatado() As String
        Get
            Return Formatado(vfNumero)
        End Get
    End Property

    ''' <summary>
    ''' Builds the text from the parsed parts, e.g. parts 55, 21, 98765, 4321 with
    ''' AreaEntreParenteses give 55 (21) 98765-4321.
    ''' </summary>
    Public ReadOnly Property Formatado(ByVal Mascara As FormatoNumero) As String
        Get
            Dim vRetorno As String = String.Empty
            ' With no country, masks 0 to 2 shift to their SemPais twins, e.g. AreaEntreTracos (1)
            ' becomes 11; a mask outside the six members matches no Case and yields an empty
            ' string.
            If vPais = "" And Mascara < 10 Then Mascara += 10
            Select Case Mascara
                Case FormatoNumero.AreaEntreParenteses
                    vRetorno = vPais & " (" & vArea & ") " & vPrefixo & "-" & vSufixo
                Case FormatoNumero.AreaEntreTracos
                    vRetorno = vPais & "-" & vArea & "-" & vPrefixo & "-" & vSufixo
                Case FormatoNumero.AreaEntreEspacos
                    vRetorno = vPais & " " & vArea & " " & vPrefixo & "-" & vSufixo
                Case FormatoNumero.AreaEntreParentesesSemPais
                    vRetorno = "(" & vArea & ") " & vPrefixo & "-" & vSufixo
                Case FormatoNumero.AreaEntreTracosSemPais
                    vRetorno = vArea & "-" & vPrefixo & "-" & vSufixo
                Case FormatoNumero.AreaEntreEspacosSemPais
                    vRetorno = vArea & " " & vPrefixo & "-" & vSufixo
            End Select
            Return vRetorno
        End Get
    End Property
    Public ReadOnly Property Pais As String
        Get
            Return vPais
        End Get
    End Property
    Public ReadOnly Property Area As String
        Get
            Return vArea
        End Get
    End Property
    Public ReadOnly Property Prefixo As String
        Get
            Return vPrefixo
        End Get
    End Property
    Public ReadOnly Property Sufixo As String
        Get
            Return vSufixo
        End Get
    End Property
    Public ReadOnly Property SomenteNumeros As String
        Get
            Return vPais & vArea & vPrefixo & vSufixo
        End Get
    End Property
    Public ReadOnly Property SomenteNumerosSemPais As String
        Get
            Return vArea & vPrefixo & vSufixo
        End Get
    End Property
    Public ReadOnly Property SomenteNumerosSemArea As String
        Get
            Return vPrefixo & vSufixo
        End Get
    End Property
    Public ReadOnly Property ECelular As Boolean
        Get
            Return vECelular
        End Get
    End Property
    ''' <summary>
    ''' Reading this changes the instance: it replaces Bruto and reparses, so every other property
    ''' afterwards describes Numero.
    ''' </summary>
    Public ReadOnly Property ECelular(Numero As String) As Boolean
        Get
            Bruto = Numero
            Return vECelular
        End Get
    End Property

    ''' <summary>
    ''' Each read performs a new synchronous HTTP lookup; errors from GetResponse are not caught
    ''' here.
    ''' </summary>
    Public ReadOnly Property Operadora As String
        Get
            ConsultaOperadora()
            Return vOperadora
        End Get
    End Property


    Private Sub Formata()
        Dim Pr As String = String.Empty
        ' The country found in this number applies to it alone; the instance keeps its setting.
        Dim vfPais As FormatoPais = Me.vfPais
        vOperadora = String.Empty
        ' Keeps only characters with codes 48 to 57, the ASCII digits, so spaces, dashes,
        ' parentheses and a plus sign are dropped.
        For I = 0 To vBruto.Length - 1
            If Asc(vBruto.Substring(I, 1)) > 47 And Asc(vBruto.Substring(I, 1)) < 58 Then
                Pr += vBruto.Substring(I, 1)
            End If
        Next

        ' Too few digits to split: the raw text is kept whole in vSufixo and every other part is
        ' emptied.
        If Pr.Length < 7 Then
            vPais = ""
            vArea = ""
            vPrefixo = ""
            vSufixo = vBruto
            vECelular = False
            Exit Sub
        End If
        ' Strips leading zeros one at a time and rechecks the length on each pass, which keeps Pr
        ' non-empty for the next Substring(0, 1); e.g. 00 21 98765 4321 becomes 21987654321.
        Do Until Not Pr.Substring(0, 1) = "0"
            Pr = Pr.Substring(1)
            If Pr.Length < 7 Then
                vPais = ""
                vArea = ""
                vPrefixo = ""
                vSufixo = vBruto
                vECelular = False
                Exit Sub
            End If
        Loop
        If Pr.Length < 7 Then
            vPais = ""
            vArea = ""
            vPrefixo = ""
            vSufixo = vBruto
            vECelular = False
            Exit Sub
        End If
        ' Keeps only the last 13 digits.
        If Pr.Length > 13 Then Pr = Right(Pr, 13)

        ' Reads the raw text, not Pr, so positions count spaces and symbols. At least seven digits
        ' were found, so vBruto has seven or more characters and every Substring here stays in
        ' range, although And evaluates all operands. E.g. 00211... has 1 at position 4 and
        ' selects EUA.
        If vBruto.Substring(0, 2) = "00" And (vBruto.Substring(2, 2) > "00" And vBruto.Substring(2, 2) < "99") And Pr.Length > 10 Then
            If vBruto.Substring(4, 1) = "1" Then vfPais = FormatoPais.EUA
            If vBruto.Substring(4, 2) = "55" Then vfPais = FormatoPais.Brasil
        End If
        ' With a leading plus and more than ten digits, +1 selects EUA and +55 selects Brasil;
        ' anything else keeps the instance's hint.
        If vBruto.Substring(0, 1) = "+" And Pr.Length > 10 Then
            If Pr.Substring(0, 1) = "1" Then vfPais = FormatoPais.EUA
            If Pr.Substring(0, 2) = "55" Then vfPais = FormatoPais.Brasil
        End If

        ' The 10 and 11 cases use a bitwise And: a True condition (-1) leaves the length unchanged
        ' so the case can match, while False gives 0, which no length equals. E.g. with EUA and 10
        ' digits the first 10 case evaluates to 0 and the second to 10.
        Select Case Pr.Length
            ' Seven to nine digits are treated as local numbers with the default country and area,
            ' and the last four digits always form the suffix.
            Case 7
                vPais = vPaisPadrao
                vArea = vAreaPadrao
                vPrefixo = Pr.Substring(0, 3)
                vSufixo = Pr.Substring(3)
            Case 8
                vPais = vPaisPadrao
                vArea = vAreaPadrao
                vPrefixo = Pr.Substring(0, 4)
                vSufixo = Pr.Substring(4)
            Case 9
                vPais = vPaisPadrao
                vArea = vAreaPadrao
                vPrefixo = Pr.Substring(0, 5)
                vSufixo = Pr.Substring(5)
            Case 10 And (vfPais = FormatoPais.Automatico Or vfPais = FormatoPais.Brasil)
                vPais = "55"
                vArea = Pr.Substring(0, 2)
                vPrefixo = Pr.Substring(2, 4)
                vSufixo = Pr.Substring(6)
            Case 10 And vfPais = FormatoPais.EUA
                vPais = "1"
                vArea = Pr.Substring(0, 3)
                vPrefixo = Pr.Substring(3, 3)
                vSufixo = Pr.Substring(6)
            Case 11 And (vfPais = FormatoPais.Automatico Or vfPais = FormatoPais.Brasil)
                vPais = "55"
                vArea = Pr.Substring(0, 2)
                vPrefixo = Pr.Substring(2, 5)
                vSufixo = Pr.Substring(7)
            ' The leading digit is taken as the country, e.g. +1 212 555 1234 gives 1, 212, 555,
            ' 1234.
            Case 11 And vfPais = FormatoPais.EUA
                vPais = Pr.Substring(0, 1)
                vArea = Pr.Substring(1, 3)
                vPrefixo = Pr.Substring(4, 3)
                vSufixo = Pr.Substring(7)
            ' Twelve and thirteen digits always start with a two-digit country and a two-digit
            ' area, whatever the hint, e.g. 5521987654321 gives 55, 21, 98765, 4321.
            Case 12
                vPais = Pr.Substring(0, 2)
                vArea = Pr.Substring(2, 2)
                vPrefixo = Pr.Substring(4, 4)
                vSufixo = Pr.Substring(8)
            Case 13
                vPais = Pr.Substring(0, 2)
                vArea = Pr.Substring(2, 2)
                vPrefixo = Pr.Substring(4, 5)
                vSufixo = Pr.Substring(9)
            ' Reached only for 10 or 11 digits when vfPais holds a value other than the three
            ' named members.
            Case Else
                vPais = ""
                vArea = ""
                vPrefixo = ""
                vSufixo = ""
        End Select
        ' A four-digit prefix starting with 6 to 9, other than one starting with 78, gets a
        ' leading 9 when its area is in Nove, e.g. area 21 with 8765-4321 becomes 98765-4321.
        ' Three-digit prefixes never qualify.
        If vPrefixo.Length = 4 And (vPrefixo.Substring(0, 1) > "5" And Not vPrefixo.Substring(0, 2) = "78") Then
            If Nove.IndexOf(CInt(Val(vArea))) > -1 Then
                vPrefixo = "9" & vPrefixo
            End If
        End If
        ' Both the 9 form and prefixes starting with 78 count as mobile, but only for country 55.
        If (vPrefixo.StartsWith("9") Or vPrefixo.StartsWith("78")) And vPais = "55" Then
            vECelular = True
        Else
            vECelular = False
        End If
    End Sub
    ''' <summary>
    ''' Sends area, prefix and suffix without the country, then reads a reply separated by #: field
    ''' 0 equal to 1 marks the number as ported, and field 1 is a code matched as text against
    ''' Operadoras.
    ''' </summary>
    Private Sub ConsultaOperadora()

        Dim Operadoras() As aOperadora = {New aOperadora(12, "CTBC"),
                                         New aOperadora(14, "Brasil Telecom"), _
                                         New aOperadora(20, "Vivo"), _
                                         New aOperadora(21, "Claro / Americel"), _
                                         New aOperadora(23, "Telemig"), _
                                         New aOperadora(24, "Amazon"), _
                                         New aOperadora(31, "TNL"), _
                                         New aOperadora(37, "Unicel"), _
                                         New aOperadora(41, "TIM"), _
                                         New aOperadora(43, "Sercom"), _
                                         New aOperadora(77, "Nextel (SME)"), _
                                         New aOperadora(78, "Nextel (SMP)"), _
                                         New aOperadora(81, "Datora"), _
                                         New aOperadora(82, "Porto"), _
                                         New aOperadora(98, "Fixo"), _
                                         New aOperadora(99, "Número não encontrado"), _
                                         New aOperadora(990, "IP em blacklist"), _
                                         New aOperadora(991, "Limite excedido (chave com controle)"), _
                                         New aOperadora(992, "IP sem acesso"), _
                                         New aOperadora(994, "Chave bloqueada"), _
                                         New aOperadora(995, "IP excedeu 6 consultas por hora nas últimas 24 horas."), _
                                         New aOperadora(999, "Chave inválida ou número enviado está incorreto")}

        Dim url As String = "http://consultanumero1.telein.com.br/sistema/consulta_numero.php"
        Dim vRespostas(3) As String
        url += "?numero=" & vArea & vPrefixo & vSufixo
        url += "&chave=SUA_CHAVE_AQUI"
        url += "&check"

        Dim myRequest As HttpWebRequest = WebRequest.Create(url)
        Dim response As WebResponse
        Dim responseStream As StreamReader
        Dim myResponse As String = String.Empty

        vOperadora = String.Empty
        response = myRequest.GetResponse()
        If Not IsNothing(response) Then
            responseStream = New StreamReader(response.GetResponseStream())
            myResponse = responseStream.ReadToEnd()
            responseStream.Close()
            vRespostas = Split(myResponse, "#")
            If vRespostas(0) = "1" Then vOperadora = "(Portado)" & vbNewLine
            For N = 0 To Operadoras.Length - 1
                If Operadoras(N).Codigo.ToString = vRespostas(1) Then
                    ' The name is prepended, so code 41 with field 0 of 1 yields that name, a
                    ' space, (Portado) and a line break; an unknown code leaves only the ported
                    ' marker or an empty string.
                    vOperadora = Operadoras(N).Nome & " " & vOperadora
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reparses Numero into this instance, sends the country, area, prefix and suffix digits with
    ''' the escaped message and credentials as a GET query, and maps the reply code to a status
    ''' text.
    ''' </summary>
    Public Function EnviaSMSMobilePronto(ByVal Numero As String, Mensagem As String, _
    Optional ByVal Credencial As String = "SUA_CREDENCIAL_AQUI", _
    Optional ByVal User As String = "USUARIO_SMS", Optional ByVal Token As String = "SEU_TOKEN_AQUI") As String
        Dim url As String = "https://www.mpgateway.com/v_3_00/sms/smspush/enviasms.aspx"
        Dim myStatus As String = String.Empty
        Dim myResponse As String = String.Empty

        ' Assigning vBruto and calling Formata has the same effect as setting Bruto, so the parts
        ' describe Numero after this call.
        vBruto = Numero
        Formata()
        url += "?CREDENCIAL=" & Uri.EscapeDataString(Credencial)
        url += "&TOKEN=" & Uri.EscapeDataString(Token)
        url += "&PRINCIPAL_USER=" & Uri.EscapeDataString(User)
        url += "&AUX_USER=" & Uri.EscapeDataString(User)
        url += "&MOBILE=" & vPais & vArea & vPrefixo & vSufixo
        url += "&SEND_PROJECT=N"
        url += "&MESSAGE=" & Uri.EscapeDataString(Mensagem)
        Dim myRequest As HttpWebRequest = WebRequest.Create(url)
        Dim response As WebResponse
        Dim responseStream As StreamReader

        response = myRequest.GetResponse()
        If Not IsNothing(response) Then
            responseStream = New StreamReader(response.GetResponseStream())
            myResponse = responseStream.ReadToEnd()
            responseStream.Close()
        End If

        ' The reply is compared as whole text, and any other reply, including an empty one when no
        ' response came back, falls to Case Else with the raw reply appended.
        Select Case myResponse
            Case "000" : myStatus = "Mensagem enviada com sucesso."
            Case "001" : myStatus = "Credencial inválida."
            Case "005" : myStatus = "Número celular fora do formato."
            Case "007" : myStatus = "Variável SEND_PROJECT tem que ser S ou N."
            Case "008" : myStatus = "Mensagem maior que 142 posições."
            Case "009" : myStatus = "Sem crédito para envio de SMS."
            Case "010" : myStatus = "Gateway bloqueado"
            Case "012" : myStatus = "Número celular dentro do padrão porém incorreto."
            Case "013" : myStatus = "Mensagem vazia ou corpo inválido."
            Case "015" : myStatus = "País sem operação."
            Case "016" : myStatus = "Tamanho do código de área inválido."
            Case "017" : myStatus = "Operadora não autorizada para esta credencial."
            Case Else : myStatus = "Falha no gateway ou acesso com as operadoras.  Detalhe do erro: " & myResponse
        End Select
        Return myStatus
    End Function

End Class
