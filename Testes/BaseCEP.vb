Imports Mono.Data.Sqlite

''' <summary>Makes the sample CEP database from stubs/Dados/CEP.sql once and points the server setting at it.</summary>
Public Module BaseCEP
    Private vArquivo As String

    ''' <summary>
    ''' Builds the database on the first call only and returns the same path on every later call;
    ''' the lock keeps parallel tests from running the script twice.
    ''' </summary>
    Public Function Arquivo() As String
        SyncLock GetType(BaseCEP)
            If vArquivo Is Nothing Then
                ' A new GUID gives each test run its own file, so data left by an earlier run is
                ' never read.
                Dim Nome As String = Path.Combine(Path.GetTempPath(), "cep-testes-" & Guid.NewGuid().ToString("N") & ".db")
                Dim Script As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CEP.sql"))
                Using Cn As New SqliteConnection("Data Source=" & Nome), Cm As New SqliteCommand(Script, Cn)
                    Cn.Open()
                    Cm.ExecuteNonQuery()
                End Using
                ' Tests that never pass the path still call Arquivo first, so that this variable
                ' is set.
                Environment.SetEnvironmentVariable("RALBEZA_CEP_SERVIDOR", Nome)
                vArquivo = Nome
            End If
            Return vArquivo
        End SyncLock
    End Function
End Module
