' Stand-in (not the real thing) for System.Data.OleDb, whose connection Mono does not implement:
' only the members that CEP calls, handing on to SQLite through DadosSqlite.vb.
Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Public Property ConnectionString As String = ""

        Public Sub Open()
            Global.Ralbeza.Generico.DadosSqlite.Abre(ConnectionString).Dispose()
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private Comando As OleDbCommand

        Public Sub New(ByVal SelectCommand As OleDbCommand)
            Comando = SelectCommand
        End Sub

        Public Function Fill(ByVal Tabela As DataTable) As Integer
            Return Global.Ralbeza.Generico.DadosSqlite.Preenche(Comando.Connection.ConnectionString, Comando.CommandText, Tabela)
        End Function
    End Class
End Namespace
