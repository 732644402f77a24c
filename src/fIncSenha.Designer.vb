<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fIncSenha
    Inherits VBLibrary.VB6Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fIncSenha))
        Me.Picture1 = New VBLibrary.VB6PictureBox()
        Me.Label2 = New VBLibrary.VB6Label()
        Me.Label6 = New VBLibrary.VB6Label()
        Me.txSenhaConf = New VBLibrary.VB6TextBox()
        Me.cmdCancela = New VBLibrary.VB6CommandButton()
        Me.cmdContinua = New VBLibrary.VB6CommandButton()
        Me.txtSenha = New VBLibrary.VB6TextBox()
        Me.UserIdBox = New VBLibrary.VB6TextBox()
        Me.Label5 = New VBLibrary.VB6Label()
        Me.Label4 = New VBLibrary.VB6Label()
        Me.lblDescricao = New VBLibrary.VB6Label()
        Me.lblMsgSenha = New VBLibrary.VB6Label()
        Me.Label1 = New VBLibrary.VB6Label()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Picture1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.Color.White
        Me.Picture1.BorderStyle = VBLibrary.VB6BorderStyleConstants.VB6FixedSingle
        Me.Picture1.Controls.Add(Me.Label2)
        Me.Picture1.Controls.Add(Me.Label6)
        Me.Picture1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Picture1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Location = New System.Drawing.Point(0, 0)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Size = New System.Drawing.Size(277, 49)
        Me.Picture1.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.BackStyle = VBLibrary.VB6BackStyleConstants.VB6Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Manutenção da Senha"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.BackStyle = VBLibrary.VB6BackStyleConstants.VB6Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(16, 28)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(215, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Permite incluir ou alterar a senha do usuário."
        '
        'txSenhaConf
        '
        Me.txSenhaConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txSenhaConf.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txSenhaConf.Location = New System.Drawing.Point(127, 164)
        Me.txSenhaConf.MaxLength = 10
        Me.txSenhaConf.Name = "txSenhaConf"
        Me.txSenhaConf.PasswordChar_ = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txSenhaConf.Size = New System.Drawing.Size(89, 20)
        Me.txSenhaConf.TabIndex = 1
        '
        'cmdCancela
        '
        Me.cmdCancela.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancela.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancela.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancela.Location = New System.Drawing.Point(148, 200)
        Me.cmdCancela.Name = "cmdCancela"
        Me.cmdCancela.Size = New System.Drawing.Size(69, 21)
        Me.cmdCancela.TabIndex = 3
        Me.cmdCancela.Text = "Ca&ncela"
        Me.cmdCancela.UseVisualStyleBackColor = False
        '
        'cmdContinua
        '
        Me.cmdContinua.BackColor = System.Drawing.SystemColors.Control
        Me.cmdContinua.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdContinua.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdContinua.Location = New System.Drawing.Point(72, 200)
        Me.cmdContinua.Name = "cmdContinua"
        Me.cmdContinua.Size = New System.Drawing.Size(73, 21)
        Me.cmdContinua.TabIndex = 2
        Me.cmdContinua.Text = "&Continua"
        Me.cmdContinua.UseVisualStyleBackColor = False
        '
        'txtSenha
        '
        Me.txtSenha.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenha.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtSenha.Location = New System.Drawing.Point(127, 136)
        Me.txtSenha.MaxLength = 10
        Me.txtSenha.Name = "txtSenha"
        Me.txtSenha.PasswordChar_ = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenha.Size = New System.Drawing.Size(89, 20)
        Me.txtSenha.TabIndex = 0
        '
        'UserIdBox
        '
        Me.UserIdBox.Enabled = False
        Me.UserIdBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserIdBox.Location = New System.Drawing.Point(84, 64)
        Me.UserIdBox.Name = "txUsrID"
        Me.UserIdBox.Size = New System.Drawing.Size(149, 20)
        Me.UserIdBox.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(53, 167)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Confirmação"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(81, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Senha"
        '
        'lblDescricao
        '
        Me.lblDescricao.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescricao.BackStyle = VBLibrary.VB6BackStyleConstants.VB6Transparent
        Me.lblDescricao.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescricao.ForeColor = System.Drawing.Color.Blue
        Me.lblDescricao.Location = New System.Drawing.Point(25, 104)
        Me.lblDescricao.Name = "lblDescricao"
        Me.lblDescricao.Size = New System.Drawing.Size(238, 27)
        Me.lblDescricao.TabIndex = 7
        Me.lblDescricao.Text = "Use apenas letras ou números."
        Me.lblDescricao.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMsgSenha
        '
        Me.lblMsgSenha.Appearance = VBLibrary.VB6AppearanceConstants.VB6Flat
        Me.lblMsgSenha.AutoSize = True
        Me.lblMsgSenha.BackColor = System.Drawing.SystemColors.Window
        Me.lblMsgSenha.BackStyle = VBLibrary.VB6BackStyleConstants.VB6Transparent
        Me.lblMsgSenha.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsgSenha.ForeColor = System.Drawing.Color.Blue
        Me.lblMsgSenha.Location = New System.Drawing.Point(44, 88)
        Me.lblMsgSenha.Name = "lblMsgSenha"
        Me.lblMsgSenha.Size = New System.Drawing.Size(193, 13)
        Me.lblMsgSenha.TabIndex = 6
        Me.lblMsgSenha.Text = "Digite uma senha de 6 a 10 caracteres."
        '
        'Label1
        '
        Me.Label1.Appearance = VBLibrary.VB6AppearanceConstants.VB6Flat
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.Label1.BackStyle = VBLibrary.VB6BackStyleConstants.VB6Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(36, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Usuário"
        '
        'fIncSenha
        '
        Me.AcceptButton = Me.cmdContinua
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BorderStyle = VBLibrary.VBRUN.FormBorderStyleConstants.Fixed_Single
        Me.ClientSize = New System.Drawing.Size(277, 234)
        Me.ControlBox = False
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.txSenhaConf)
        Me.Controls.Add(Me.cmdCancela)
        Me.Controls.Add(Me.cmdContinua)
        Me.Controls.Add(Me.txtSenha)
        Me.Controls.Add(Me.UserIdBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblDescricao)
        Me.Controls.Add(Me.lblMsgSenha)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(191, 134)
        Me.MaxButton = False
        Me.MinButton = False
        Me.MinimizeBox = False
        Me.Name = "fIncSenha"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Inclusão/Alteração de Senha"
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Picture1.ResumeLayout(False)
        Me.Picture1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Picture1 As VBLibrary.VB6PictureBox
    Public WithEvents Label6 As VBLibrary.VB6Label
    Public WithEvents Label2 As VBLibrary.VB6Label
    Public WithEvents txSenhaConf As VBLibrary.VB6TextBox
    Public WithEvents cmdCancela As VBLibrary.VB6CommandButton
    Public WithEvents cmdContinua As VBLibrary.VB6CommandButton
    Public WithEvents txtSenha As VBLibrary.VB6TextBox
    Public WithEvents UserIdBox As VBLibrary.VB6TextBox
    Public WithEvents Label5 As VBLibrary.VB6Label
    Public WithEvents Label4 As VBLibrary.VB6Label
    Public WithEvents lblDescricao As VBLibrary.VB6Label
    Public WithEvents lblMsgSenha As VBLibrary.VB6Label
    Public WithEvents Label1 As VBLibrary.VB6Label
End Class
