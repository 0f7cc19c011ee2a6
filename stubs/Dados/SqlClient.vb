' Stand-in (not the real thing) for System.Data.SqlClient: the CEP SQL Server cannot be had here.
' Only the members that CEP.PlanoMaquina calls, handing on to the local SQLite file named by
' RALBEZA_CEP_SERVIDOR through DadosSqlite.vb.
Namespace Global.System.Data.SqlClient
    Public Class SqlConnection
        Public Property ConnectionString As String

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub
    End Class

    Public Class SqlCommand
        Public Property CommandText As String
        Public Property Connection As SqlConnection

        Public Sub New(ByVal CommandText As String, ByVal Connection As SqlConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub
    End Class

    Public Class SqlDataAdapter
        Private Comando As SqlCommand

        Public Sub New(ByVal SelectCommand As SqlCommand)
            Comando = SelectCommand
        End Sub

        Public Function Fill(ByVal Tabela As DataTable) As Integer
            Return Global.Ralbeza.Generico.DadosSqlite.Preenche(Comando.Connection.ConnectionString, Comando.CommandText, Tabela)
        End Function
    End Class
End Namespace
