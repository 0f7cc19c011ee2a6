Imports System.IO

''' <summary>
''' Classe para abstração do uso de impressoras matriciais em porta LPT.
''' </summary>
''' <remarks>
''' Exemplo de uso
''' <code>
''' Dim Printer As new Ralbeza.Generico.ImpressaoMatricial    'declaração
''' If Printer.Inicio("LPT1:") Then  'realiza conexão e abre linha de comunicação
'''    Printer.ImprimeNaColuna(nColuna As Integer, sLinha As String) 'tanto sem LF
'''    Printer.ImprimeNaColunaMaisLF(nColuna As Integer, sLinha As String) 'como com LF
''' End If
''' Printer.Fim()    'encerra o trabalho com a impressora.
''' </code>
''' </remarks>
Public Class ImpressaoMatricial
    ''' <summary>
    ''' ANSI CreateFile. Given a device name such as "LPT1:", it returns a raw handle to the
    ''' parallel port, or -1 on failure.
    ''' </summary>
    Private Declare Function CreateFileA Lib "kernel32.dll" (
    ByVal lpFileName As String,
    ByVal dwDesiredAccess As Integer,
    ByVal dwShareMode As Integer,
    ByVal lpSecurityAttributes As Integer,
    ByVal dwCreationDisposition As Integer,
    ByVal dwFlagsAndAttributes As Integer,
    ByVal hTemplateFile As Integer
    ) As Integer
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer

    Private GENERIC_WRITE As Integer = &H40000000
    ''' <summary>
    ''' OPEN_EXISTING makes CreateFile fail, rather than create a file, when the port name does not
    ''' exist.
    ''' </summary>
    Private OPEN_EXISTING As Integer = 3
    Private FILE_SHARE_WRITE As Integer = 2

    Private sPorta As String
    Private hPort As Integer
    Private outFile As FileStream
    Private fileWriter As StreamWriter
    Private hPortP As IntPtr

    ''' <summary>
    ''' Códigos de escape para reconhecer normal
    ''' </summary>
    ''' <value>Caracter de controle</value>
    ''' <remarks>Este é o caracter padrão que necessita ser passado para a impressora para apresentar o texto normal, sem efeitos.</remarks>
    Public ReadOnly Property Normal() As String
        Get
            ' Each of these properties is a printer control sequence, to be sent inline through
            ' Imprime before the text it affects.
            Return ChrW(18)
        End Get
    End Property
    Public ReadOnly Property Comprimido() As String
        Get
            Return ChrW(15)
        End Get
    End Property
    Public ReadOnly Property Expandido() As String
        Get
            Return ChrW(14)
        End Get
    End Property
    Public ReadOnly Property ExpandidoNormal() As String
        Get
            Return ChrW(20)
        End Get
    End Property
    Public ReadOnly Property NegritoOn() As String
        Get
            Return ChrW(27) + "E"
        End Get
    End Property
    Public ReadOnly Property NegritoOff() As String
        Get
            Return ChrW(27) + "F"
        End Get
    End Property
    Private lOk As Boolean = False
    Public ReadOnly Property Iniciado() As Boolean
        Get
            Return lOk
        End Get
    End Property
    ''' <summary>
    ''' Inicia comunicação com a impressora indicada.
    ''' </summary>
    ''' <param name="sPortaInicio">A porta deve obrigatoriamente ser no formato LPT1:</param>
    ''' <returns>True se iniciar com sucesso ou False em caso de problema.</returns>
    Public Function Inicio(ByVal sPortaInicio As String) As Boolean
        ' ToUpper lets "lpt1:" pass. A name shorter than three characters makes Substring throw
        ' ArgumentOutOfRangeException, and Nothing throws NullReferenceException.
        sPortaInicio = sPortaInicio.ToUpper

        If sPortaInicio.Substring(0, 3) <> "LPT" Then
            lOk = False
            ' A non-LPT name throws; only a failed CreateFile returns False.
            Throw New Exception("Porta inválida")
        End If

        sPorta = sPortaInicio

        hPort = CreateFileA(sPorta, GENERIC_WRITE, FILE_SHARE_WRITE, 0, OPEN_EXISTING, 0, 0)

        If hPort <> -1 Then
            hPortP = New IntPtr(hPort)
            ' With ownsHandle False, closing the stream leaves the handle open, so Fim releases it
            ' with CloseHandle.
            outFile = New System.IO.FileStream(hPortP, FileAccess.Write, False)
            ' Code page 850 sends each accented letter as the one byte the printer's character
            ' table expects.
            fileWriter = New System.IO.StreamWriter(outFile, System.Text.Encoding.GetEncoding(850))
            lOk = True
        Else
            lOk = False
        End If

        Return lOk

    End Function
    ''' <summary>
    ''' Termina a comunicação com a impressora e limpa todos os itens utilizados para esta. 
    ''' </summary>
    Public Sub Fim()
        ' Without a successful Inicio, or on a second call, Fim does nothing.
        If lOk = True Then
            ' Closing the writer flushes and closes the stream. The handle is closed last because
            ' the stream does not own it, even when the flush fails.
            Try
                fileWriter.Close()
                outFile.Close()
            Finally
                CloseHandle(hPort)
                lOk = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Imprime <b>sLinha</b> na porta LPT sem salto de linha.
    ''' </summary>
    ''' <param name="sLinha">String</param>
    Public Sub Imprime(ByVal sLinha As String)
        ' Before Inicio succeeds, or after Fim, text is discarded without error.
        If lOk = True Then
            fileWriter.Write(sLinha)
            ' Flushing on every call sends the text to the port at once instead of leaving it in
            ' the writer's buffer.
            fileWriter.Flush()
        End If
    End Sub
    ''' <summary>
    ''' Imprime <b>sLinha</b> na porta LPT com salto de linha.
    ''' </summary>
    ''' <param name="sLinha">String</param>
    Public Sub ImprimeMaisLF(ByVal sLinha As String)
        If lOk = True Then
            fileWriter.WriteLine(sLinha)
            fileWriter.Flush()
        End If
    End Sub
    ''' <summary>
    ''' Imprime <b>sLinha</b> na porta LPT sem salto de linha, iniciando na coluna <b>nColuna</b>.
    ''' </summary>
    ''' <param name="nColuna">Integer indicando a coluna onde iniciará a impressão</param>
    ''' <param name="sLinha">String</param>
    Public Sub ImprimeNaColuna(ByVal nColuna As Integer, ByVal sLinha As String)
        ' Columns count from 1, so the text gets nColuna - 1 spaces before it: column 10 with "abc"
        ' gives nine spaces, then "abc".
        sLinha = sLinha.PadLeft(sLinha.Length + nColuna - 1, " "c)
        Me.Imprime(sLinha)
    End Sub
    ''' <summary>
    ''' Imprime <b>sLinha</b> na porta LPT com salto de linha, iniciando na coluna <b>nColuna</b>.
    ''' </summary>
    ''' <param name="nColuna">Integer indicando a coluna onde iniciará a impressão</param>
    ''' <param name="sLinha">String</param>
    Public Sub ImprimeNaColunaMaisLF(ByVal nColuna As Integer, ByVal sLinha As String)
        sLinha = sLinha.PadLeft(sLinha.Length + nColuna - 1, " "c)
        Me.ImprimeMaisLF(sLinha)
    End Sub
End Class
