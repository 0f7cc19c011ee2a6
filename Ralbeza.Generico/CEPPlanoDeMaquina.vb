' Finds the machine-plan direction for a CEP by locating the range that contains it. In Reduzido
' mode, ranges and directions are two in-memory tables built here, where a range's Centralizado
' value points at a direction's Controle. In Detalhado mode, a single table filled from a SQL
' Server query holds ranges, labels and codes together. Setting CEP normalizes the value, runs the
' current mode's lookup and leaves the result in the PM fields, which the read-only properties and
' the PlanoMaquina functions expose. The constructor must build the tables before any lookup, and
' changing the mode rebuilds them.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic

Partial Public Class CEP

    Partial Public Class PlanoMaquina
        ''' <summary>
        ''' Holds only the current mode's tables: Direções and Faixas in Reduzido, CEPDirecoes in
        ''' Detalhado; every rebuild resets it first.
        ''' </summary>
        Private DSDirecoes As New DataSet("Direcoes")
        Private vPMaquinaCodigo As Integer = 0
        Private vPMaquinaNome As String = String.Empty
        Private vPMaquinaCEPInicio As String = String.Empty
        Private vPMaquinaCEPFim As String = String.Empty
        Private vPMaquinaEtiqueta As String = String.Empty
        Private vPMaquinaCentralizador As String = String.Empty
        Private vCEP As String = String.Empty
        ''' <summary>
        ''' The constructor always overwrites this default before any table is built.
        ''' </summary>
        Private vModoOperacao As PlanoMaquina.ModoOperacao = PlanoMaquina.ModoOperacao.Reduzido

        Public Property ModoPlanoMaquina() As ModoOperacao
            Get
                Return vModoOperacao
            End Get
            Set(ByVal value As ModoOperacao)
                ' Rebuilds only on a real change, so assigning the same mode keeps the loaded
                ' tables. The PM fields from the last CEP are not recomputed here and stay as they
                ' were until CEP is set again.
                If value <> vModoOperacao Then
                    vModoOperacao = value
                    If vModoOperacao = PlanoMaquina.ModoOperacao.Reduzido Then
                        Call MontaTabelaDirecoes()
                    Else
                        Call MontaTabelaDirecoesDetalhado()
                    End If
                End If
            End Set
        End Property

        Public Property CEP() As String
            Get
                Return vCEP
            End Get
            Set(ByVal value As String)
                ' Any value whose digits-only form is not exactly 8 characters clears the CEP,
                ' code and name, but the range, label and centralizer fields keep their previous
                ' values.
                Dim Validou As Boolean = False
                Dim FuncGerais As FuncoesGerais = New FuncoesGerais()
                value = FuncGerais.SomenteNumeros(value)
                If value.Length = 8 Then
                    ' "20040020" becomes "20040-020", the format the range strings use.
                    vCEP = value.Insert(5, "-")
                    If vModoOperacao = PlanoMaquina.ModoOperacao.Reduzido Then
                        Call LocalizaFaixa()
                        ' When no range matched, LocalizaFaixa only zeroes the code; this second
                        ' call with 0 is what blanks the name.
                        Call LocalizaNome(vPMaquinaCodigo)
                    Else
                        ' The detailed lookup sets every PM field itself, including the name, so
                        ' no separate name lookup follows.
                        Call LocalizaFaixaDetalhado()
                    End If
                    Validou = True
                End If
                If Not Validou Then
                    vCEP = String.Empty
                    vPMaquinaCodigo = 0
                    vPMaquinaNome = String.Empty
                End If
            End Set
        End Property

        Public ReadOnly Property PMCodigo() As Integer
            Get
                Return vPMaquinaCodigo
            End Get
        End Property

        Public ReadOnly Property PMDescricao() As String
            Get
                Return vPMaquinaNome
            End Get
        End Property

        Public ReadOnly Property PMInicio() As String
            Get
                Return vPMaquinaCEPInicio
            End Get
        End Property

        Public ReadOnly Property PMFim() As String
            Get
                Return vPMaquinaCEPFim
            End Get
        End Property

        Public ReadOnly Property PMEtiqueta() As String
            Get
                Return vPMaquinaEtiqueta
            End Get
        End Property

        Public ReadOnly Property PMCentralizador() As String
            Get
                Return vPMaquinaCentralizador
            End Get
        End Property

        Public ReadOnly Property PlanoDeMaquinaDirecoes() As DataTable
            Get
                ' In Detalhado mode the data set holds only CEPDirecoes, so this lookup, like
                ' PlanoDeMaquinaFaixas, returns Nothing.
                Return DSDirecoes.Tables("Direções")
            End Get
        End Property

        Public ReadOnly Property PlanoDeMaquinaFaixas() As DataTable
            Get
                Return DSDirecoes.Tables("Faixas")
            End Get
        End Property

        ''' <summary>
        ''' Builds the Reduzido tables in memory, with no database access, so Reduzido lookups work
        ''' even without a connection.
        ''' </summary>
        Private Sub MontaTabelaDirecoes()
            Dim Direcoes As DataTable = New DataTable
            Dim Faixas As DataTable = New DataTable

            Direcoes.TableName = "Direções"
            Faixas.TableName = "Faixas"

            Direcoes.Columns.Add("Controle", Type.GetType("System.Int32"))
            Direcoes.Columns.Add("Descricao", Type.GetType("System.String"))
            Direcoes.Columns.Add("Tipo", Type.GetType("System.String"))

            Faixas.Columns.Add("Controle", Type.GetType("System.Int32"))
            Faixas.Columns.Add("Inicio", Type.GetType("System.String"))
            Faixas.Columns.Add("Fim", Type.GetType("System.String"))
            Faixas.Columns.Add("Amarrado", Type.GetType("System.Int32"))
            Faixas.Columns.Add("Centralizado", Type.GetType("System.Int32"))

            Direcoes.Rows.Add(New Object() {1, "BENFICA A / LOCAL", "CTC"})
            Direcoes.Rows.Add(New Object() {2, "BENFICA B / LOCAL", "CTC"})
            Direcoes.Rows.Add(New Object() {3, "CIDADE NOVA - CID / LOCAL", "CTC"})
            Direcoes.Rows.Add(New Object() {4, "CIDADE NOVA - TTO A / LOCAL", "CTC"})
            Direcoes.Rows.Add(New Object() {5, "CIDADE NOVA - TTO A / ESTADUAL", "CTC"})
            Direcoes.Rows.Add(New Object() {6, "CIDADE NOVA - TTO B / ESTADUAL", "CTC"})
            Direcoes.Rows.Add(New Object() {7, "NOVA IGUAÇU / LOCAL", "CTC"})
            Direcoes.Rows.Add(New Object() {8, "NOVA IGUAÇU / ESTADUAL", "CTC"})

            ' The ranges are contiguous and never overlap, running from 20000-000 to 28999-999, so
            ' a CEP matches at most one row and anything outside matches none. Each Centralizado
            ' value from 1 to 8 is a Controle in Direções. Example: 20040-020 falls in row 1 and
            ' maps to direction 3.
            Faixas.Rows.Add(New Object() {1, "20000-000", "20699-999", 3, 3})
            Faixas.Rows.Add(New Object() {2, "20700-000", "21999-999", 1, 1})
            Faixas.Rows.Add(New Object() {3, "22000-000", "22599-999", 3, 3})
            Faixas.Rows.Add(New Object() {4, "22600-000", "22769-999", 1, 1})
            Faixas.Rows.Add(New Object() {5, "22770-000", "23799-999", 2, 2})
            Faixas.Rows.Add(New Object() {6, "23800-000", "23999-999", 8, 8})
            Faixas.Rows.Add(New Object() {7, "24000-000", "24399-999", 3, 3})
            Faixas.Rows.Add(New Object() {8, "24400-000", "24899-999", 4, 4})
            Faixas.Rows.Add(New Object() {9, "24900-000", "24999-999", 5, 5})
            Faixas.Rows.Add(New Object() {10, "25000-000", "25599-999", 7, 7})
            Faixas.Rows.Add(New Object() {11, "25600-000", "25899-999", 8, 8})
            Faixas.Rows.Add(New Object() {12, "25900-000", "25949-999", 7, 7})
            Faixas.Rows.Add(New Object() {13, "25950-000", "25999-999", 8, 8})
            Faixas.Rows.Add(New Object() {14, "26000-000", "26649-999", 7, 7})
            Faixas.Rows.Add(New Object() {15, "26650-000", "27899-999", 8, 8})
            Faixas.Rows.Add(New Object() {16, "27900-000", "28349-999", 5, 5})
            Faixas.Rows.Add(New Object() {17, "28350-000", "28449-999", 6, 6})
            Faixas.Rows.Add(New Object() {18, "28450-000", "28459-999", 5, 5})
            Faixas.Rows.Add(New Object() {19, "28460-000", "28999-999", 6, 6})

            ' Reset drops the tables of any previous mode before the new pair is added under the
            ' names the lookups expect.
            DSDirecoes.Reset()
            DSDirecoes.Tables.Add(Direcoes)
            DSDirecoes.Tables.Add(Faixas)
        End Sub

        Private Sub MontaTabelaDirecoesDetalhado()
            Dim MyCn As New Data.SqlClient.SqlConnection("Server=srv07.cep-server.example,1533;Database=CEP;UID=CEP;PWD=YOUR_PASSWORD")
            ' Codigo is the sum of the two Id values, and it is the key used by LocalizaNome and
            ' for ordering the detailed lookup.
            Dim MyCm As New Data.SqlClient.SqlCommand("SELECT A.Id, A.DR, Inicio, Fim, Etiqueta, Centralizador, (B.Id + A.Id) AS Codigo FROM PLDirecoesBribetro A INNER JOIN PLCentralizadoresBribetro B ON A.Centralizador = B.Nome ", MyCn)
            Dim MyDA As New Data.SqlClient.SqlDataAdapter(MyCm)
            Dim Direcoes As DataTable = New DataTable("CEPDirecoes")

            DSDirecoes.Reset()
            ' The adapter opens and closes the connection itself. If the query fails, it throws
            ' from here, and because Reset already ran, the data set is left empty.
            MyDA.Fill(Direcoes)
            DSDirecoes.Tables.Add(Direcoes)
        End Sub

        Private Sub LocalizaFaixa()
            Dim Pesquisa As DataView

            ' The setter always passes the nine-character dashed form, so this test holds on that
            ' path.
            If vCEP.Length = 9 Then
                ' Inicio and Fim are compared as text. Because every value has the fixed 00000-000
                ' shape, text order matches numeric order, so 20040-020 sorts between 20000-000
                ' and 20699-999.
                Pesquisa = New DataView(DSDirecoes.Tables.Item("Faixas"), "Inicio <= '" & vCEP & "' AND Fim >= '" & vCEP & "'", "Controle", DataViewRowState.CurrentRows)
                Select Case Pesquisa.Count
                    Case 0
                        ' Não foi localizada uma faixa (não encontrado Código): 
                        vPMaquinaCodigo = 0
                    ' The Reduzido tables have no separate label or centralizer, so both take the
                    ' direction's description.
                    Case 1
                        ' Encontrou uma faixa (encontrou Código): 
                        vPMaquinaCodigo = Pesquisa.Item(0)("Centralizado")
                        vPMaquinaCEPInicio = Pesquisa.Item(0)("Inicio")
                        vPMaquinaCEPFim = Pesquisa.Item(0)("Fim")
                        Call LocalizaNome(vPMaquinaCodigo)
                        vPMaquinaEtiqueta = vPMaquinaNome
                        vPMaquinaCentralizador = vPMaquinaNome
                    ' More than one containing range means overlapping rows, and the lookup
                    ' refuses to pick one of them.
                    Case Else
                        ' O banco de dados está inconsistente: 
                        Throw New Exception("O banco de dados está inconsistente.  Favor informar ao autor deste programa o CEP que causou este problema: " & vCEP)

                End Select
            Else    ' Não é um CEP válido
                vPMaquinaCodigo = 0
            End If

        End Sub

        Private Sub LocalizaFaixaDetalhado()
            Dim Pesquisa As DataView

            If vCEP.Length = 9 Then
                ' Same text-range test as in Reduzido mode, but against the query's table, so
                ' uniqueness depends on the stored ranges rather than on the fixed list.
                Pesquisa = New DataView(DSDirecoes.Tables.Item("CEPDirecoes"), "Inicio <= '" & vCEP & "' AND Fim >= '" & vCEP & "'", "Codigo", DataViewRowState.CurrentRows)
                Select Case Pesquisa.Count
                    ' Unlike the Reduzido path, a miss here clears every PM field.
                    Case 0
                        ' Não foi localizada uma faixa (não encontrado Código): 
                        vPMaquinaCodigo = 0
                        vPMaquinaNome = String.Empty
                        vPMaquinaCEPInicio = String.Empty
                        vPMaquinaCEPFim = String.Empty
                        vPMaquinaEtiqueta = String.Empty
                        vPMaquinaCentralizador = String.Empty
                    Case 1
                        ' Encontrou uma faixa (encontrou Código): 
                        vPMaquinaCodigo = Pesquisa.Item(0)("Codigo")
                        ' The name joins label and centralizer, for example Etiqueta "X" and
                        ' Centralizador "Y" give "X # Y".
                        vPMaquinaNome = Pesquisa.Item(0)("Etiqueta") + " # " + Pesquisa.Item(0)("Centralizador")
                        vPMaquinaCEPInicio = Pesquisa.Item(0)("Inicio")
                        vPMaquinaCEPFim = Pesquisa.Item(0)("Fim")
                        vPMaquinaEtiqueta = Pesquisa.Item(0)("Etiqueta")
                        vPMaquinaCentralizador = Pesquisa.Item(0)("Centralizador")
                    Case Else
                        ' O banco de dados está inconsistente: 
                        Throw New Exception("O banco de dados está inconsistente.  Favor informar ao autor deste programa o CEP que causou este problema: " & vCEP)

                End Select
            Else    ' Não é um CEP válido
                vPMaquinaCodigo = 0
            End If

        End Sub

        ''' <summary>
        ''' Resolves a direction code to its name in the mode-specific table.
        ''' </summary>
        Private Sub LocalizaNome(ByVal Faixa As Integer)
            Dim Pesquisa As DataView
            Select Case vModoOperacao
                Case PlanoMaquina.ModoOperacao.Reduzido
                    ' In Reduzido mode, a positive Faixa also becomes the current code, so
                    ' PlanoMaquinaNome(Integer) changes PMCodigo; zero or less blanks the name.
                    If Faixa > 0 Then
                        vPMaquinaCodigo = Faixa
                        Pesquisa = New DataView(DSDirecoes.Tables.Item("Direções"), "Controle = " & Faixa.ToString(), "Controle", DataViewRowState.CurrentRows)
                        Select Case Pesquisa.Count
                            Case 0
                                vPMaquinaNome = String.Empty
                            Case 1
                                ' Encontrou uma faixa
                                vPMaquinaNome = Pesquisa.Item(0)("Descricao")
                            Case Else
                                ' O banco de dados está inconsistente: 
                                Throw New Exception("O banco de dados está inconsistente.  Favor informar ao autor deste programa o código que causou este problema: " & vPMaquinaCodigo.ToString())
                        End Select
                    Else
                        vPMaquinaNome = String.Empty
                    End If


                Case PlanoMaquina.ModoOperacao.Detalhado
                    ' In Detalhado mode, PMCodigo is not touched, and the name keeps its previous
                    ' value when the code matches zero or several rows.
                    Pesquisa = New DataView(DSDirecoes.Tables.Item("CEPDirecoes"), "Codigo = " & Faixa, "Codigo", DataViewRowState.CurrentRows)
                    If Pesquisa.Count = 1 Then
                        ' Encontrou uma faixa
                        vPMaquinaNome = Pesquisa.Item(0)("Etiqueta") + " # " + Pesquisa.Item(0)("Centralizador")
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Both CEP-based functions run the full CEP setter, so as a side effect they replace the
        ''' stored CEP and the PM fields before returning one of them.
        ''' </summary>
        Public Function PlanoMaquinaFaixa(ByVal CEP As String) As Integer
            Me.CEP = CEP
            Return vPMaquinaCodigo
        End Function

        Public Function PlanoMaquinaNome(ByVal CEP As String) As String
            Me.CEP = CEP
            Return vPMaquinaNome
        End Function

        ''' <summary>
        ''' Looks up by code only; the stored CEP and range fields are left as they are.
        ''' </summary>
        Public Function PlanoMaquinaNome(ByVal Faixa As Integer) As String
            ' Localiza o Nome a partir do código
            Call LocalizaNome(Faixa)
            Return vPMaquinaNome
        End Function

        ''' <summary>
        ''' The tables are built here, before any CEP can be set, because both lookups read them. In
        ''' Detalhado mode, the database must therefore be reachable at construction.
        ''' </summary>
        Public Sub New(Optional ByVal ModoOperacao As PlanoMaquina.ModoOperacao = PlanoMaquina.ModoOperacao.Reduzido)
            vModoOperacao = ModoOperacao
            If ModoOperacao = PlanoMaquina.ModoOperacao.Reduzido Then
                Call MontaTabelaDirecoes()
            Else
                Call MontaTabelaDirecoesDetalhado()
            End If
        End Sub

        Public Sub New(ByVal CEP As String)
            ' Chains to the optional-parameter constructor with its default, so this form always
            ' works in Reduzido mode.
            Me.New()
            Me.CEP = CEP
        End Sub


        ''' <summary>
        ''' The setter and constructor test for Reduzido explicitly and treat every other value as
        ''' Detalhado.
        ''' </summary>
        Public Enum ModoOperacao
            Reduzido = 1
            Detalhado = 2
        End Enum

    End Class


End Class
