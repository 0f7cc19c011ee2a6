Imports System.Reflection
Imports System.Windows.Forms

''' <summary>frmCEP's own handlers, reached as the window's events reach them (needs a display: xvfb-run).</summary>
Public Class FormularioTestes
    ''' <summary>
    ''' Both public and non-public instance members, so private handlers and designer fields can be
    ''' reached by name.
    ''' </summary>
    Private Const Privado As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private F As New BrasilCEP.frmCEP()

    Public Sub New()
        ' Each test gets this setup: the form's Obj field points at the test database before any
        ' handler runs.
        Campo("Obj").BancoDeDados = BaseCEP.Arquivo()
    End Sub

    Private Function Campo(ByVal Nome As String) As Object
        Return GetType(BrasilCEP.frmCEP).GetField(Nome, Privado).GetValue(F)
    End Function

    Private Function Controle(ByVal Nome As String) As Control
        Return GetType(BrasilCEP.frmCEP).GetProperty(Nome, Privado).GetValue(F)
    End Function

    Private Sub Evento(ByVal Nome As String)
        ' Handlers are called directly with the form as sender and empty arguments, so no message
        ' loop or timer is needed.
        GetType(BrasilCEP.frmCEP).GetMethod(Nome, Privado).Invoke(F, {F, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub CodigoDeNoveCaracteresNaoPesquisaLogradouro()
        ' A nine-character code of digits and a dash yields one row. The same length with a letter
        ' yields none.
        Controle("txtLogradouro").Text = "20040-020"
        Evento("tmrMontaEndereco_Tick")
        Assert.Equal(1, CType(Campo("tbLog"), DataTable).Rows.Count)
        Controle("txtLogradouro").Text = "2004A-020"
        Evento("tmrMontaEndereco_Tick")
        Assert.Equal(0, CType(Campo("tbLog"), DataTable).Rows.Count)
    End Sub

    <Fact>
    Public Sub CidadeListaOsBairrosDepoisDeUmEstadoSemCidades()
        ' Load and then Activated run before the combo boxes are used, in the order the window
        ' raises them.
        Evento("frmCEP_Load")
        Evento("frmCEP_Activated")
        Dim UF As ComboBox = Controle("cmbUF"), Local As ComboBox = Controle("cmbLocal")
        UF.SelectedValue = "RN"
        Assert.Equal(0, Local.Items.Count)
        Evento("frmCEP_Activated")
        Assert.Equal("RN", UF.SelectedValue)
        UF.SelectedValue = "RJ"
        Local.SelectedValue = 7043
        Assert.Equal({"Centro", "Cidade Nova", "Copacabana", "Ipanema", "Tijuca"}, CType(Controle("cmbBairro"), ComboBox).Items.Cast(Of DataRowView).Select(Function(R) R("Nome")).ToArray())
        CType(Controle("cmbBairro"), ComboBox).SelectedValue = 12205
        ' Entering row 0 copies its street into txtEndereco, ending with a comma and space for the
        ' number.
        GetType(BrasilCEP.frmCEP).GetMethod("Grade_RowEnter", Privado).Invoke(F, {F, New DataGridViewCellEventArgs(0, 0)})
        Assert.Equal("Rua Barata Ribeiro, ", Controle("txtEndereco").Text)
    End Sub

    <Fact>
    Public Sub OkDevolveOEnderecoEditadoECancelaFecha()
        Controle("txtLogradouro").Text = "Mau"
        Evento("tmrMontaEndereco_Tick")
        ' With both boxes checked, the address arrives upper-case and without accents.
        CType(Controle("chkMaiusculas"), CheckBox).Checked = True
        CType(Controle("chkAcentua"), CheckBox).Checked = True
        GetType(BrasilCEP.frmCEP).GetMethod("Grade_RowEnter", Privado).Invoke(F, {F, New DataGridViewCellEventArgs(0, 0)})
        Assert.Equal("PRACA MAUA, ", Controle("txtEndereco").Text)
        ' OK returns the text as edited rather than as the grid gave it.
        Controle("txtEndereco").Text &= "10"
        Evento("cmdOk_Click")
        Assert.Equal(DialogResult.OK, F.DialogResult)
        Assert.Equal("PRACA MAUA, 10", F.Endereco.Endereco)
        Assert.Equal("CENTRO", F.Endereco.BairroInicio)
        ' A fresh form is used for Cancel, so the first form's result is left untouched.
        Dim G As New BrasilCEP.frmCEP()
        GetType(BrasilCEP.frmCEP).GetMethod("cmdCancela_Click", Privado).Invoke(G, {G, EventArgs.Empty})
        Assert.Equal(DialogResult.Cancel, G.DialogResult)
    End Sub
End Class
