''' <summary>
''' Login dialog that collects a user id and password and passes them, with a system-administrator
''' choice, to the shared CRLgnMgrLib.oLGN object. Form_Load reads oLGN's FixaUsuario, UserId,
''' Gerenciador, HabilitaSysAdmin and SysAdmin to decide which controls are locked and whether the
''' admin checkbox starts checked. The checkbox handler switches between the fixed "SysAdmin" id and
''' the normal id and writes the choice back to oLGN at once. OK and Cancel report their outcome
''' only through oLGN.LoginOK before unloading the form.
''' </summary>
Friend Class fLogin
    Inherits VBLibrary.VB6Form

    Private lfCancela As Short ' Flag para avaliar o término
    ''' <summary>
    ''' Set by Form_Load and by the checkbox handler, then copied into oLGN.SysAdmin on every toggle
    ''' and again on OK.
    ''' </summary>
    Private fSysAdmin As Boolean
    ' Indica que o usuario é um adm, veja a tabela de usuários
    ' O flag SysAdmim neste module serve para controlar a view do
    ' formulário Empresa

    Private Sub chkLogSysAdmin_Click() Handles chkLogSysAdmin.Click

        ' Any error in a step, such as a SetFocus that cannot take effect, is skipped so the
        ' remaining assignments to the boxes and oLGN still run.
        On Error Resume Next

        If chkLogSysAdmin.Value = VBLibrary.VBRUN.CheckBoxConstants.vbChecked Then
            ' Checked mode forces the fixed admin id and locks the box, so only the password is
            ' typed.
            UserIdTextBox.Text = "SysAdmin" '<=== bV1.22
            UserIdTextBox.Enabled = False
            fSysAdmin = True
            PasswordTextBox.SetFocus()
            '<--- fCRLgnMgrLib.fLOGIN                                          '<=== bV1.23
            CRLgnMgrLib.oLGN.HabilitaSysAdmin = True '<=== bV1.23
            '---> fCRLgnMgrLib.fLOGIN
        Else
            ' A user fixed at load comes back to the box, which stays locked.
            UserIdTextBox.Text = IIf(CRLgnMgrLib.oLGN.FixaUsuario, CRLgnMgrLib.oLGN.UserId, "")
            PasswordTextBox.Text = ""
            UserIdTextBox.Enabled = Not CRLgnMgrLib.oLGN.FixaUsuario
            fSysAdmin = False
            UserIdTextBox.SetFocus()
            '<--- fCRLgnMgrLib.fLOGIN                                          '<=== bV1.23
            CRLgnMgrLib.oLGN.HabilitaSysAdmin = False '<=== bV1.23
            '---> fCRLgnMgrLib.fLOGIN
        End If

        ' Written on every toggle, not only on OK, so a later Cancel still leaves oLGN.SysAdmin at
        ' the last checkbox state.
        CRLgnMgrLib.oLGN.SysAdmin = fSysAdmin

    End Sub

    '    Form Privado
    Private Sub cmdCancela_Click() Handles cmdCancela.Click

        ' Only LoginOK is cleared; UserId and UsrSenha in oLGN keep whatever they held before.
        CRLgnMgrLib.oLGN.LoginOK = False
        VBLibrary.VB6Methods.Unload6(Me)
    End Sub

    Private Sub cmdOK_Click() Handles cmdOK.Click

        ' User id is checked before password; each failure warns, focuses the empty box and keeps
        ' the form open.
        If UserIdTextBox.Text = "" Then
            VBLibrary.VB6Methods.MsgBox6("Falta identificação do usuário!", MsgBoxStyle.Critical, "Aviso")
            UserIdTextBox.SetFocus()
            Exit Sub
        End If

        If PasswordTextBox.Text = "" Then
            VBLibrary.VB6Methods.MsgBox6("Falta senha do usuário!", MsgBoxStyle.Critical, "Login")
            PasswordTextBox.SetFocus()
            Exit Sub
        End If

        ' This form does not check the password itself, so LoginOK True below means both fields
        ' were filled in.
        CRLgnMgrLib.oLGN.UserId = UserIdTextBox.Text
        CRLgnMgrLib.oLGN.UsrSenha = PasswordTextBox.Text
        CRLgnMgrLib.oLGN.SysAdmin = fSysAdmin

        CRLgnMgrLib.oLGN.LoginOK = True
        VBLibrary.VB6Methods.Unload6(Me)

    End Sub

    Private Sub Form_Load() Handles MyBase.Load

        '*******************************
        ' Chamar no Form_Load (inicialização)
        ' VB6 Manual => Visual Styles

        System.Windows.Forms.Application.EnableVisualStyles()

        '1.15 Controle central para Version num /DEBUG
        '1.13.5 inicializar no Form_Load
        'bV1.17
        'bV1.15.8
        '<<<===
        Me.Left = (VisualBasic6_Support.Screen6.Width - Me.Width) / 2
        ' Centres the form; for a screen 1024 wide and a form 400 wide, Left = (1024 - 400) / 2 =
        ' 312.
        Me.Top = (VisualBasic6_Support.Screen6.Height - Me.Height) / 2
        ' With Major 2 and Minor 5 the label reads "Versao 2.5".
        Label1.Caption = "Versao " & VisualBasic6_Support.App6.Major & "." & VisualBasic6_Support.App6.Minor
        '===>>>
        'eV1.15.8
        'bV1.17
        '<<<===
        'eV1.13.5
        'eV1.15

        'Assumir usar por Form_Load
        ' Componentes
        '=========================================
        '   Usuário
        '=========================================

        If CRLgnMgrLib.oLGN.FixaUsuario Then UserIdTextBox.Enabled = False
        ' The stored id is shown even when the box is not locked, while the password always starts
        ' empty.
        UserIdTextBox.Text = CRLgnMgrLib.oLGN.UserId
        PasswordTextBox.Text = ""

        ' Without Gerenciador the admin option is never offered; with it, HabilitaSysAdmin starts
        ' it checked, and otherwise the box stays usable only if oLGN.SysAdmin is already True.
        If CRLgnMgrLib.oLGN.Gerenciador Then

            chkLogSysAdmin.Enabled = True

            If CRLgnMgrLib.oLGN.HabilitaSysAdmin Then
                chkLogSysAdmin.Value = VBLibrary.VBRUN.CheckBoxConstants.vbChecked
                fSysAdmin = True
            Else
                chkLogSysAdmin.Value = VBLibrary.VBRUN.CheckBoxConstants.vbUnchecked
                fSysAdmin = False
                '<--- fCRLgnMgrLib.fLOGIN
                If Not (CRLgnMgrLib.oLGN.SysAdmin) Then chkLogSysAdmin.Enabled = False
                '---> fCRLgnMgrLib.fLOGIN
            End If

        Else
            chkLogSysAdmin.Enabled = False '<=== bV1.26
            fSysAdmin = False '<=== bV1.26
        End If

        '========================================
        'eV1.05

    End Sub

    Private Sub txUsrID_GotFocus() Handles UserIdTextBox.GotFocus

        ' Selecting the whole text on focus lets the next keystroke replace it; the password box
        ' does the same.
        UserIdTextBox.SelStart = 0
        UserIdTextBox.SelLength = VBLibrary.VB6Methods.Len6(UserIdTextBox.Text)

    End Sub

    Private Sub txUsrPWD_GotFocus() Handles PasswordTextBox.GotFocus

        PasswordTextBox.SelStart = 0
        PasswordTextBox.SelLength = VBLibrary.VB6Methods.Len6(PasswordTextBox.Text)
    End Sub

    Private Sub txUsrID_Change() Handles UserIdTextBox.Change
        ' <=== bV1.18.02
        If InStr(UserIdTextBox.Text, ",") Then
            ' InStr returns the comma's position, so any nonzero result counts as True; the
            ' backspace removes the character before the caret.
            Beep()
            My.Computer.Keyboard.SendKeys("{BS}", True)
        End If

        ' ===>
    End Sub

    Private Sub fLogin_KeyPress(ByRef keyAscii As Short) Handles MyBase.KeyPress

    End Sub

    Private Sub fLogin_KeyUp(ByRef keyCode As Short, ByRef shift As Short) Handles MyBase.KeyUp

    End Sub

End Class
