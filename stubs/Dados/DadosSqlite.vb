' Stand-in (not the real thing): the Jet engine behind OleDb and the CEP SQL Servers behind
' SQLOLEDB and SqlClient cannot be had off Windows. This module backs the stand-in classes in
' OleDb.vb and SqlClient.vb with SQLite (Mono.Data.Sqlite): a Jet "Data Source" path opens that
' SQLite file, and a server data source opens the local file named by the environment variable
' RALBEZA_CEP_SERVIDOR, which plays the server's CEP catalog. Nothing goes to the network.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module DadosSqlite
    Public Const VariavelServidor As String = "RALBEZA_CEP_SERVIDOR"

    ''' <summary>The SQLite file that plays the connection string's data source.</summary>
    Public Function Arquivo(ByVal ConnectionString As String) As String
        Dim Provedor As String = "", Fonte As String = "", Servidor As Boolean = False
        For Each Parte As String In (ConnectionString & "").Split(";"c)
            Dim Pos As Integer = Parte.IndexOf("="c)
            If Pos < 0 Then Continue For
            Dim Chave As String = Parte.Substring(0, Pos).Trim().ToLowerInvariant()
            Dim Valor As String = Parte.Substring(Pos + 1).Trim()
            Select Case Chave
                Case "provider" : Provedor = Valor
                Case "data source" : Fonte = Valor
                Case "server" : Servidor = True
            End Select
        Next
        If Servidor OrElse Provedor.ToUpperInvariant().StartsWith("SQLOLEDB") Then
            Return Environment.GetEnvironmentVariable(VariavelServidor) & ""
        End If
        Return Fonte.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>Opens the SQLite file; a file that isn't there fails, as Jet or the server would.</summary>
    Public Function Abre(ByVal ConnectionString As String) As SqliteConnection
        Dim Nome As String = Arquivo(ConnectionString)
        If Nome = "" OrElse Not File.Exists(Nome) Then
            Throw New InvalidOperationException("Banco de dados não encontrado: '" & Nome & "'")
        End If
        Dim Cn As New SqliteConnection("Data Source=" & Nome & ";FailIfMissing=True")
        Cn.Open()
        Return Cn
    End Function

    ''' <summary>Rewrites what SQLite's dialect lacks in the statements the CEP classes issue.</summary>
    Public Function Traduz(ByVal Sql As String) As String
        Dim Limite As String = ""
        Dim Topo As Match = Regex.Match(Sql, "^\s*SELECT\s+TOP\s+(\d+)\s", RegexOptions.IgnoreCase)
        If Topo.Success Then
            Limite = " LIMIT " & Topo.Groups(1).Value
            Sql = "SELECT " & Sql.Substring(Topo.Length)
        End If
        Sql = Regex.Replace(Sql, "\bLEFT\(([^,()]+),\s*(\d+)\)", "substr($1,1,$2)", RegexOptions.IgnoreCase)
        Sql = Regex.Replace(Sql, "\bRIGHT\(([^,()]+),\s*(\d+)\)", "substr($1,-$2)", RegexOptions.IgnoreCase)
        Sql = Regex.Replace(Sql, "\b(Mid|SubString)\(", "substr(", RegexOptions.IgnoreCase)
        Sql = Regex.Replace(Sql, "\bLen\(", "length(", RegexOptions.IgnoreCase)
        ' + next to a string literal joins strings; elsewhere it stays an addition.
        Sql = Regex.Replace(Sql, "'\s*\+", "' ||")
        Sql = Regex.Replace(Sql, "\+\s*'", "|| '")
        Return Sql & Limite
    End Function

    ''' <summary>Fills the table as DataAdapter.Fill does; integers come back as Int32, as Jet's Long.</summary>
    Public Function Preenche(ByVal ConnectionString As String, ByVal Sql As String, ByVal Tabela As DataTable) As Integer
        Dim Linhas As Integer = 0
        Using Cn As SqliteConnection = Abre(ConnectionString),
              Cm As New SqliteCommand(Traduz(Sql), Cn),
              Rd As SqliteDataReader = Cm.ExecuteReader()
            For i As Integer = 0 To Rd.FieldCount - 1
                If Tabela.Columns.Contains(Rd.GetName(i)) Then Continue For
                ' The query's own column type, as Jet and SQL Server give it even when no row comes
                ' back, read before the rows; a computed column with none (Object) is a String.
                Dim Tipo As Type = Rd.GetFieldType(i)
                If Tipo Is GetType(Long) Then Tipo = GetType(Integer)
                If Tipo Is GetType(Object) Then Tipo = GetType(String)
                Tabela.Columns.Add(Rd.GetName(i), Tipo)
            Next
            Tabela.BeginLoadData()
            While Rd.Read()
                Dim Valores(Rd.FieldCount - 1) As Object
                Rd.GetValues(Valores)
                For i As Integer = 0 To Valores.Length - 1
                    If TypeOf Valores(i) Is Long Then Valores(i) = CInt(Valores(i))
                Next
                Tabela.LoadDataRow(Valores, True)
                Linhas += 1
            End While
            Tabela.EndLoadData()
        End Using
        Return Linhas
    End Function
End Module
