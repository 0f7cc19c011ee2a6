<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCEP
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Label7 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCEP))
        Me.grpOpcoes = New System.Windows.Forms.GroupBox()
        Me.lblResposta = New System.Windows.Forms.Label()
        Me.cmdArqDownload = New System.Windows.Forms.Button()
        Me.txtEndAnterior = New System.Windows.Forms.TextBox()
        Me.chkMaiusculas = New System.Windows.Forms.CheckBox()
        Me.txtBairro = New System.Windows.Forms.TextBox()
        Me.tmrMontaEndereco = New System.Windows.Forms.Timer(Me.components)
        Me.cmdUtil = New System.Windows.Forms.Button()
        Me.chkAcentua = New System.Windows.Forms.CheckBox()
        Me.txtComplemento = New System.Windows.Forms.TextBox()
        Me.txtEndereco = New System.Windows.Forms.TextBox()
        Me.cmdCancela = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.chkBairro = New System.Windows.Forms.CheckBox()
        Me.chkLocal = New System.Windows.Forms.CheckBox()
        Me.chkUF = New System.Windows.Forms.CheckBox()
        Me.txtLogradouro = New System.Windows.Forms.TextBox()
        Me.cmbBairro = New System.Windows.Forms.ComboBox()
        Me.cmbLocal = New System.Windows.Forms.ComboBox()
        Me.cmbUF = New System.Windows.Forms.ComboBox()
        Me.Grade = New System.Windows.Forms.DataGridView()
        Label7 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Me.grpOpcoes.SuspendLayout()
        CType(Me.Grade, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label7
        '
        Label7.AutoSize = True
        Label7.Location = New System.Drawing.Point(16, 647)
        Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(78, 40)
        Label7.TabIndex = 52
        Label7.Text = "Endereço" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Anterior"
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.Location = New System.Drawing.Point(16, 607)
        Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(51, 20)
        Label5.TabIndex = 50
        Label5.Text = "Bairro"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(16, 567)
        Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(108, 20)
        Label4.TabIndex = 49
        Label4.Text = "Complemento"
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(16, 527)
        Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(78, 20)
        Label3.TabIndex = 48
        Label3.Text = "Endereço"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(16, 104)
        Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(91, 20)
        Label2.TabIndex = 38
        Label2.Text = "Logradouro"
        '
        'grpOpcoes
        '
        Me.grpOpcoes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOpcoes.Controls.Add(Me.lblResposta)
        Me.grpOpcoes.Controls.Add(Me.cmdArqDownload)
        Me.grpOpcoes.Location = New System.Drawing.Point(20, 140)
        Me.grpOpcoes.Name = "grpOpcoes"
        Me.grpOpcoes.Size = New System.Drawing.Size(1098, 374)
        Me.grpOpcoes.TabIndex = 55
        Me.grpOpcoes.TabStop = False
        Me.grpOpcoes.Text = "Opções"
        Me.grpOpcoes.Visible = False
        '
        'lblResposta
        '
        Me.lblResposta.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResposta.Location = New System.Drawing.Point(487, 36)
        Me.lblResposta.Name = "lblResposta"
        Me.lblResposta.Size = New System.Drawing.Size(592, 309)
        Me.lblResposta.TabIndex = 35
        Me.lblResposta.Text = "-"
        '
        'cmdArqDownload
        '
        Me.cmdArqDownload.Location = New System.Drawing.Point(27, 36)
        Me.cmdArqDownload.Name = "cmdArqDownload"
        Me.cmdArqDownload.Size = New System.Drawing.Size(422, 41)
        Me.cmdArqDownload.TabIndex = 34
        Me.cmdArqDownload.Text = "Download do Banco de Dados de CEP"
        Me.cmdArqDownload.UseVisualStyleBackColor = True
        '
        'txtEndAnterior
        '
        Me.txtEndAnterior.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndAnterior.Location = New System.Drawing.Point(148, 643)
        Me.txtEndAnterior.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtEndAnterior.Multiline = True
        Me.txtEndAnterior.Name = "txtEndAnterior"
        Me.txtEndAnterior.Size = New System.Drawing.Size(704, 49)
        Me.txtEndAnterior.TabIndex = 51
        '
        'chkMaiusculas
        '
        Me.chkMaiusculas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMaiusculas.AutoSize = True
        Me.chkMaiusculas.Location = New System.Drawing.Point(887, 573)
        Me.chkMaiusculas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkMaiusculas.Name = "chkMaiusculas"
        Me.chkMaiusculas.Size = New System.Drawing.Size(163, 24)
        Me.chkMaiusculas.TabIndex = 47
        Me.chkMaiusculas.Text = "Letras Maiúsculas"
        Me.chkMaiusculas.UseVisualStyleBackColor = True
        '
        'txtBairro
        '
        Me.txtBairro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBairro.Location = New System.Drawing.Point(148, 603)
        Me.txtBairro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtBairro.Name = "txtBairro"
        Me.txtBairro.Size = New System.Drawing.Size(704, 26)
        Me.txtBairro.TabIndex = 46
        '
        'tmrMontaEndereco
        '
        Me.tmrMontaEndereco.Interval = 500
        '
        'cmdUtil
        '
        Me.cmdUtil.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUtil.BackgroundImage = Global.BrasilCEP.My.Resources.Resources.Tools01
        Me.cmdUtil.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.cmdUtil.Location = New System.Drawing.Point(1072, 562)
        Me.cmdUtil.Name = "cmdUtil"
        Me.cmdUtil.Size = New System.Drawing.Size(44, 43)
        Me.cmdUtil.TabIndex = 54
        Me.cmdUtil.UseVisualStyleBackColor = True
        '
        'chkAcentua
        '
        Me.chkAcentua.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAcentua.AutoSize = True
        Me.chkAcentua.Location = New System.Drawing.Point(888, 607)
        Me.chkAcentua.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkAcentua.Name = "chkAcentua"
        Me.chkAcentua.Size = New System.Drawing.Size(158, 24)
        Me.chkAcentua.TabIndex = 53
        Me.chkAcentua.Text = "Sem Acentuação"
        Me.chkAcentua.UseVisualStyleBackColor = True
        '
        'txtComplemento
        '
        Me.txtComplemento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComplemento.Location = New System.Drawing.Point(148, 563)
        Me.txtComplemento.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtComplemento.Name = "txtComplemento"
        Me.txtComplemento.Size = New System.Drawing.Size(704, 26)
        Me.txtComplemento.TabIndex = 45
        '
        'txtEndereco
        '
        Me.txtEndereco.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndereco.Location = New System.Drawing.Point(148, 523)
        Me.txtEndereco.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtEndereco.Name = "txtEndereco"
        Me.txtEndereco.Size = New System.Drawing.Size(968, 26)
        Me.txtEndereco.TabIndex = 44
        '
        'cmdCancela
        '
        Me.cmdCancela.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancela.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancela.Location = New System.Drawing.Point(1006, 652)
        Me.cmdCancela.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdCancela.Name = "cmdCancela"
        Me.cmdCancela.Size = New System.Drawing.Size(112, 35)
        Me.cmdCancela.TabIndex = 43
        Me.cmdCancela.Text = "Cancela"
        Me.cmdCancela.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(884, 652)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(112, 35)
        Me.cmdOk.TabIndex = 42
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'chkBairro
        '
        Me.chkBairro.AutoSize = True
        Me.chkBairro.Location = New System.Drawing.Point(17, 63)
        Me.chkBairro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkBairro.Name = "chkBairro"
        Me.chkBairro.Size = New System.Drawing.Size(77, 24)
        Me.chkBairro.TabIndex = 41
        Me.chkBairro.Text = "Bairro"
        Me.chkBairro.UseVisualStyleBackColor = True
        '
        'chkLocal
        '
        Me.chkLocal.AutoSize = True
        Me.chkLocal.Location = New System.Drawing.Point(17, 20)
        Me.chkLocal.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkLocal.Name = "chkLocal"
        Me.chkLocal.Size = New System.Drawing.Size(112, 24)
        Me.chkLocal.TabIndex = 40
        Me.chkLocal.Text = "Localidade"
        Me.chkLocal.UseVisualStyleBackColor = True
        '
        'chkUF
        '
        Me.chkUF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUF.AutoSize = True
        Me.chkUF.Checked = True
        Me.chkUF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUF.Location = New System.Drawing.Point(783, 20)
        Me.chkUF.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkUF.Name = "chkUF"
        Me.chkUF.Size = New System.Drawing.Size(57, 24)
        Me.chkUF.TabIndex = 39
        Me.chkUF.Text = "UF"
        Me.chkUF.UseVisualStyleBackColor = True
        '
        'txtLogradouro
        '
        Me.txtLogradouro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogradouro.Location = New System.Drawing.Point(148, 100)
        Me.txtLogradouro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtLogradouro.Name = "txtLogradouro"
        Me.txtLogradouro.Size = New System.Drawing.Size(602, 26)
        Me.txtLogradouro.TabIndex = 37
        '
        'cmbBairro
        '
        Me.cmbBairro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbBairro.FormattingEnabled = True
        Me.cmbBairro.Location = New System.Drawing.Point(148, 58)
        Me.cmbBairro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbBairro.MaxDropDownItems = 25
        Me.cmbBairro.Name = "cmbBairro"
        Me.cmbBairro.Size = New System.Drawing.Size(602, 28)
        Me.cmbBairro.TabIndex = 36
        '
        'cmbLocal
        '
        Me.cmbLocal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLocal.FormattingEnabled = True
        Me.cmbLocal.Location = New System.Drawing.Point(148, 16)
        Me.cmbLocal.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbLocal.MaxDropDownItems = 25
        Me.cmbLocal.Name = "cmbLocal"
        Me.cmbLocal.Size = New System.Drawing.Size(602, 28)
        Me.cmbLocal.TabIndex = 35
        '
        'cmbUF
        '
        Me.cmbUF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbUF.FormattingEnabled = True
        Me.cmbUF.Location = New System.Drawing.Point(850, 16)
        Me.cmbUF.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbUF.MaxDropDownItems = 25
        Me.cmbUF.Name = "cmbUF"
        Me.cmbUF.Size = New System.Drawing.Size(266, 28)
        Me.cmbUF.TabIndex = 34
        '
        'Grade
        '
        Me.Grade.AllowUserToAddRows = False
        Me.Grade.AllowUserToDeleteRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Grade.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.Grade.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grade.Location = New System.Drawing.Point(20, 140)
        Me.Grade.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Grade.Name = "Grade"
        Me.Grade.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grade.Size = New System.Drawing.Size(1098, 374)
        Me.Grade.TabIndex = 33
        Me.Grade.Text = "DataGridView1"
        '
        'frmCEP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1134, 708)
        Me.Controls.Add(Me.grpOpcoes)
        Me.Controls.Add(Label7)
        Me.Controls.Add(Me.txtEndAnterior)
        Me.Controls.Add(Label5)
        Me.Controls.Add(Label4)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.chkMaiusculas)
        Me.Controls.Add(Me.txtBairro)
        Me.Controls.Add(Me.cmdUtil)
        Me.Controls.Add(Me.chkAcentua)
        Me.Controls.Add(Me.txtComplemento)
        Me.Controls.Add(Me.txtEndereco)
        Me.Controls.Add(Me.cmdCancela)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkBairro)
        Me.Controls.Add(Me.chkLocal)
        Me.Controls.Add(Me.chkUF)
        Me.Controls.Add(Me.txtLogradouro)
        Me.Controls.Add(Me.cmbBairro)
        Me.Controls.Add(Me.cmbLocal)
        Me.Controls.Add(Me.cmbUF)
        Me.Controls.Add(Me.Grade)
        Me.Controls.Add(Label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCEP"
        Me.Text = "Ralbeza Brasil CEP"
        Me.grpOpcoes.ResumeLayout(False)
        CType(Me.Grade, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpOpcoes As GroupBox
    Friend WithEvents lblResposta As Label
    Friend WithEvents cmdArqDownload As Button
    Friend WithEvents txtEndAnterior As TextBox
    Friend WithEvents chkMaiusculas As CheckBox
    Friend WithEvents txtBairro As TextBox
    Friend WithEvents tmrMontaEndereco As Timer
    Friend WithEvents cmdUtil As Button
    Friend WithEvents chkAcentua As CheckBox
    Friend WithEvents txtComplemento As TextBox
    Friend WithEvents txtEndereco As TextBox
    Friend WithEvents cmdCancela As Button
    Friend WithEvents cmdOk As Button
    Friend WithEvents chkBairro As CheckBox
    Friend WithEvents chkLocal As CheckBox
    Friend WithEvents chkUF As CheckBox
    Friend WithEvents txtLogradouro As TextBox
    Friend WithEvents cmbBairro As ComboBox
    Friend WithEvents cmbLocal As ComboBox
    Friend WithEvents cmbUF As ComboBox
    Friend WithEvents Grade As DataGridView
End Class
