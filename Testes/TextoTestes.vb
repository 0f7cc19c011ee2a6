Public Class TextoTestes
    <Fact>
    Public Sub CRC16DeUmTexto()
        Assert.Equal("1530", New CRC16("123456789").Retorno)
    End Sub
End Class
