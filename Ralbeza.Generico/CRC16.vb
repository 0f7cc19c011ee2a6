''' <summary>
''' Computes a 16-bit checksum of a string and exposes it as upper-case hex, padded to at least four
''' digits. Setting Parametro, directly or through the one-argument constructor, stores the text and
''' recomputes at once, so Retorno always matches the last text set; before any text is set it reads
''' 0000.
''' </summary>
Public Class CRC16
    Dim Polinomio As String = "1404"
    Dim Frase As String = String.Empty
    Dim CRC As String = "0000"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Parametro As String)
        MyBase.New()

        Me.Parametro = Parametro
    End Sub

    Public Property Parametro() As String
        Get
            Return Frase
        End Get
        Set(ByVal value As String)
            Frase = value
            Calcula()
        End Set
    End Property

    Public ReadOnly Property Retorno() As String
        Get
            Return CRC
        End Get
    End Property

    Private Sub Calcula()
        Dim N As Integer
        Dim E As Double
        Dim Temp As String
        Dim B As Byte
        Dim c As Double
        Dim i As Double
        Dim SIZC As Integer

        ' The polynomial text is read as hexadecimal through the &H prefix.
        E = Val("&H" & Polinomio)
        c = 0

        SIZC = Len(Frase)
        For N = 1 To SIZC
            Temp = Mid(Frase, N, 1)
            B = Asc(Temp)
            i = c
            i = B Xor i
            ' Least-significant-bit-first update: the character code is XORed into the running
            ' value, then each of eight right shifts also XORs in the polynomial when the bit
            ' shifted out was 1. Empty text skips the loop, giving 0000.
            For KI As Double = 1 To 8
                If i And 1 Then
                    i = (i \ 2) Xor E
                Else
                    i = i \ 2
                End If
            Next
            c = i
        Next
        CRC = Hex(c).PadLeft(4, "0")
    End Sub

    Private Function LShiftWord1(ByVal w As Double, ByVal C As Integer) As Integer
        LShiftWord1 = w * 2 ^ C
    End Function

    Private Function RShiftWord1(ByVal w As Double, ByVal C As Integer) As Integer
        RShiftWord1 = w \ (2 ^ C)
    End Function

End Class
