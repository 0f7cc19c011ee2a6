' Lets the user find a street address and hands the chosen one back to the caller through the
' public Endereco field. The user can narrow down by state, then locality, then neighborhood in
' the combo boxes, or type a street name or postal code. Every query goes through the one shared
' Obj: the form sets its Pesquisa and Criterio properties, then reads a List property and binds
' the result to the grid and often to the next combo box. Street results are kept in tbLog. Moving
' through their rows builds TempLog, and OK copies TempLog into Endereco. The caller must assign
' Endereco before showing the form, because Load reads it.
Imports Ralbeza.Generico
Imports Ralbeza.Generico.CEP
Imports System.Windows
Public Class frmCEP
    ''' <summary>
    ''' Shared query object whose search properties carry state from one query to the next, so each
    ''' query depends on what earlier handlers left set.
    ''' </summary>
    Dim Obj As CEP = New CEP
    ''' <summary>
    ''' Stays False until the first Activated pass, so the state combo's change handler ignores
    ''' selections made before then.
    ''' </summary>
    Dim JaNasceu As Boolean = False
    Public Endereco As Logradouro
    ''' <summary>
    ''' Address built from the current grid row; it is committed to Endereco only on OK, and Cancel
    ''' leaves Endereco unchanged.
    ''' </summary>
    Dim TempLog As Logradouro
    ''' <summary>
    ''' Holds the latest street result; RowEnter checks its row count before building an address.
    ''' </summary>
    Dim tbLog As DataTable = New DataTable

    Private Sub frmCEP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The data source setting comes from the current user's registry value BDCEP and must be
        ' set before ChecaArquivoAusente compares it.
        Obj.BancoDeDados = My.Computer.Registry.CurrentUser.GetValue("BDCEP", "")
        ChecaArquivoAusente()

        ' When the connection fails, the combo stays empty, so Activated's Items.Count check never
        ' selects a default state.
        If Obj.ConexaoBemSucedida Then
            Grade.DataSource = Obj.ListaUF
            Grade.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            cmbUF.DataSource = Obj.ListaUF
            cmbUF.DisplayMember = "Exibe"
            cmbUF.ValueMember = "UF"
        End If
        ' Shows the caller's previous address for reference, so Endereco must not be Nothing here.
        txtEndAnterior.Text = Endereco.Endereco & vbNewLine & Endereco.BairroInicio & vbNewLine
    End Sub

    Private Sub frmCEP_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If cmbUF.Items.Count > 0 And Not JaNasceu Then
            ' Activated fires every time the form regains focus, so only the first one selects the
            ' state at index 18 (RJ). The state list must have at least 19 entries.
            cmbUF.SelectedIndex = 18
            JaNasceu = True
            txtLogradouro.Focus()
        End If
    End Sub

    Private Sub cmbUF_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUF.SelectedIndexChanged
        If Not JaNasceu Then Exit Sub
        Obj.PesquisaUF = cmbUF.SelectedValue
        Grade.DataSource = Obj.ListaLocalidades
        Grade.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        cmbLocal.DataSource = Obj.ListaLocalidades
        cmbLocal.DisplayMember = "Nome"
        cmbLocal.ValueMember = "Codigo"
    End Sub

    Private Sub cmbLocal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLocal.SelectedIndexChanged
        ' While DataSource is being assigned and ValueMember is not yet set, SelectedValue is the
        ' bound row rather than an Int32 code, so those intermediate events are skipped.
        If Not cmbLocal.SelectedValue.GetType.ToString = "System.Int32" Then Exit Sub
        Obj.PesquisaLocalidadeCodigo = cmbLocal.SelectedValue
        Grade.DataSource = Obj.ListaBairros
        Grade.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        cmbBairro.DataSource = Obj.ListaBairros
        cmbBairro.DisplayMember = "Nome"
        cmbBairro.ValueMember = "Codigo"
    End Sub

    Private Sub cmbBairro_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBairro.SelectedIndexChanged
        If Not cmbBairro.SelectedValue.GetType.ToString = "System.Int32" Then Exit Sub
        Obj.PesquisaBairroCodigo = cmbBairro.SelectedValue
        ' Choosing a neighborhood lists all its streets by turning on all three criteria with
        ' empty street text; the next typed search resets the criteria from the check boxes.
        Obj.CriterioBairro = True
        Obj.CriterioLocalidade = True
        Obj.CriterioUF = True
        Obj.PesquisaLogradouro = String.Empty
        tbLog = Obj.ListaLogradouros
        Grade.DataSource = tbLog
        FormataLogradouro()
    End Sub

    Private Sub txtCEP_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
            PesquisaCEP()
            Grade.Focus()
        End If
    End Sub

    Private Sub txtLogradouro_KeyDown(sender As Object, e As KeyEventArgs) Handles txtLogradouro.KeyDown
        If e.KeyCode.Equals(Keys.Down) Then
            Grade.Focus()
            Exit Sub
        End If
        ' Turning the timer off and back on restarts its interval, so a search runs only after the
        ' user stops typing.
        tmrMontaEndereco.Enabled = False
        tmrMontaEndereco.Enabled = True
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Endereco = TempLog
        ' Takes the address text from the box, which the user may have edited, for example by
        ' adding a house number after the ", ".
        Endereco.Endereco = txtEndereco.Text
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancela_Click(sender As Object, e As EventArgs) Handles cmdCancela.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tmrMontaEndereco_Tick(sender As Object, e As EventArgs) Handles tmrMontaEndereco.Tick
        ' Stops the timer so that one pause triggers exactly one search.
        tmrMontaEndereco.Enabled = False
        If txtLogradouro.Text = String.Empty Then Exit Sub
        ' "12345678" or "12345" is searched as a postal code. "12345-678" has 9 characters, digits
        ' at positions 0–4 and 6–8, and an unchecked character at position 5, so it also goes to
        ' PesquisaCEP. Any other text, such as "Rua A", searches street names.
        If IsNumeric(txtLogradouro.Text) And (txtLogradouro.Text.Length = 8 Or txtLogradouro.Text.Length = 5) Then
            PesquisaCEP()
        Else
            If txtLogradouro.Text.Length = 9 Then
                If IsNumeric(txtLogradouro.Text.Substring(0, 5) & txtLogradouro.Text.Substring(6, 3)) Then
                    PesquisaCEP()
                    Exit Sub
                End If
            End If
            PesquisaLogradouros()
        End If
    End Sub

    Private Sub Grade_KeyDown(sender As Object, e As KeyEventArgs) Handles Grade.KeyDown
        If e.KeyCode.Equals(Keys.Enter) Then
            ' Handling Enter stops the grid from moving to the next row, which would change
            ' TempLog, and puts the caret at the end of the address so a number can be typed.
            e.Handled = True
            txtEndereco.Focus()
            txtEndereco.SelectionStart = txtEndereco.Text.Length
            Exit Sub
        End If
    End Sub

    Private Sub Grade_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles Grade.RowEnter
        ' Grids with fewer than 12 columns, and an empty last street result, do not build an
        ' address.
        If Grade.Columns.Count < 12 Or tbLog.Rows.Count = 0 Then
            Exit Sub
        End If
        ' The accent flag is passed inverted: checking chkAcentua sends False.
        TempLog = Obj.DefineLogradouro(e.RowIndex, chkMaiusculas.Checked, Not chkAcentua.Checked)
        txtEndereco.Text = TempLog.Endereco & ", "
        txtComplemento.Text = TempLog.Complemento
        txtBairro.Text = TempLog.BairroInicio
        ' A street spanning two neighborhoods shows them as "start / end".
        If TempLog.BairroFim.Length > 0 Then txtBairro.Text &= " / " & TempLog.BairroFim
    End Sub

    Private Sub PesquisaLogradouros()
        Me.Cursor = Cursors.WaitCursor
        Obj.CriterioUF = chkUF.Checked
        Obj.CriterioLocalidade = chkLocal.Checked
        Obj.CriterioBairro = chkBairro.Checked
        Try
            Obj.PesquisaLogradouro = txtLogradouro.Text
            tbLog = Obj.ListaLogradouros
            Grade.DataSource = tbLog
            ' Formatting runs only when rows exist, because FormataLogradouro indexes columns up
            ' to 14.
            If tbLog.Rows.Count > 0 Then FormataLogradouro()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Shows the inner exception when one exists, otherwise the exception itself, first its
            ' message and then its full text; the cursor is restored on both paths.
            MessageBox.Show(If(ex.InnerException, ex).Message & vbNewLine & vbNewLine & If(ex.InnerException, ex).ToString(), "Erro!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub PesquisaCEP()
        Me.Cursor = Cursors.WaitCursor
        ' Passes the raw typed text, including the hyphen in the 9-character form.
        Obj.PesquisaCEP = txtLogradouro.Text
        tbLog = Obj.ListaLogradouros
        Grade.DataSource = tbLog
        If tbLog.Rows.Count > 0 Then FormataLogradouro()
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub FormataLogradouro()
        ' Expects the street result to have at least 15 columns.
        Grade.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        Grade.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        Grade.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grade.Columns(4).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Grade.Columns(5).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        Grade.Columns(11).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        Grade.Columns(1).Visible = False
        Grade.Columns(6).Visible = False
        Grade.Columns(7).Visible = False
        Grade.Columns(8).Visible = False
        Grade.Columns(9).Visible = False
        Grade.Columns(10).Visible = False
        Grade.Columns(12).Visible = False
        Grade.Columns(13).Visible = False
        ' Column 14 is shown only while Obj holds a non-empty postal-code search.
        If Obj.PesquisaCEP.Length = 0 Then
            Grade.Columns(14).Visible = False
        Else
            Grade.Columns(14).Visible = True
        End If
    End Sub
    Private Sub cmdUtil_Click(sender As Object, e As EventArgs) Handles cmdUtil.Click
        If Not grpOpcoes.Visible Then
            grpOpcoes.Visible = True
        Else
            grpOpcoes.Visible = False
        End If
    End Sub

    Private Sub cmdArqVerifica_Click(sender As Object, e As EventArgs)
        ChecaArquivoAusente()
    End Sub

    Private Sub ChecaArquivoAusente()
        ' The "(Internet)" value means online queries, so the user gets the warning and the
        ' download button; any other value counts as installed.
        If Obj.BancoDeDados = "(Internet)" Then
            lblResposta.Text = "Banco de dados de CEP não está presente neste computador.  As consultas estão sendo processadas online." & vbNewLine & vbNewLine
            lblResposta.Text &= "Para obter melhor performance, utilize o sistema de consulta de CEP offline.  Para tal faça o download e instalação do programa Ralbeza Brasil CEP clicando no botão ao lado."
            lblResposta.ForeColor = Drawing.Color.Red
            cmdArqDownload.Visible = True
        Else
            lblResposta.Text = "O banco de dados de CEP está devidamente instalado neste computador."
            lblResposta.ForeColor = Drawing.Color.Black
            cmdArqDownload.Visible = False
        End If
    End Sub

    Private Sub cmdArqDownload_Click(sender As Object, e As EventArgs) Handles cmdArqDownload.Click
        ' Opens the download page in the default browser.
        Process.Start("http://www.ralbeza.example/BrasilCEP")
    End Sub
End Class
