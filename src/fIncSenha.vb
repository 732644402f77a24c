' Dialog that collects a new password for the user shown in UserIdBox and returns it through
' oLGN.UsrSenha. On load it reads the minimum length from module option (9, 1) and a complexity
' flag from option (9, 8), and shows them in the labels. Continue runs its checks in a fixed
' order: length, LGN_fChecaSenha, reuse of the encrypted value, then confirmation match. UsrSenha
' is set only when every check passes; Cancel or a control-menu close clears it.
Imports VBLibrary
Imports VBLibrary.Compatibility
Imports VBLibrary.FileSystem
Imports VBLibrary.Methods
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6Helpers
Imports VBLibrary.VB6.Support.ExtensionMethods
Imports CRLogSvr80
Imports CRSql80
Imports ADODB
Imports CRErro80

Friend Class fIncSenha
    Inherits VB6Form
    Private sSenha As String = ""
    ''' <summary>
    ''' Minimum password length, set in Form_Load and used as the lower bound in cmdContinua_Click;
    ''' the upper bound is always 10.
    ''' </summary>
    Private iTamSenha As Short

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeComponents()
        MyBase.ObjectIsInitializing = True
        InitializeComponent()
        MyBase.ObjectIsInitializing = False
    End Sub

    Private Sub cmdCancela_Click() Handles cmdCancela.Click
        ' An empty UsrSenha tells the caller the dialog was abandoned.
        oLGN.UsrSenha = ""
        Unload6(Me)
    End Sub

    Private Sub cmdContinua_Click() Handles cmdContinua.Click
        Dim r As Short

        ' With iTamSenha = 6, entries of 5 or 11 characters are rejected and 6 to 10 are accepted.
        If Len6(txtSenha.Text) < iTamSenha Or Len6(txtSenha.Text) > 10 Then

            If iTamSenha = 10 Then
                r = oErr.CR_ExibeErros(-1, "A senha deve ter 10 caracteres!", vbCritical, "Crítica", 2)
            Else
                r = oErr.CR_ExibeErros(-1, "A senha deve ter de " & CStr(iTamSenha) & " a 10 caracteres!", vbCritical, "Crítica", 2)
            End If

            txtSenha.SetFocus()
            Exit Sub
        End If

        ' No message is raised here; focus just returns to the field.
        If Not oLGN.LGN_fChecaSenha(txtSenha.Text) Then
            txtSenha.SetFocus()
            Exit Sub
        End If

        ' The encrypted value is stored before the reuse check because that check receives it as
        ' an argument.
        oLGN.UsrSenhaEnc = oLGN.LGN_fEncriptaSenha25(txtSenha.Text)

        ' Checa se esta senha ja foi usada anteriormente
        If oLGN.LGN_fSenhaJaFoiUsada(UserIdBox.Text, oLGN.UsrSenhaEnc) Then
            txtSenha.Text = ""
            txSenhaConf.Text = ""
            txtSenha.SetFocus()
            Exit Sub
        End If

        ' Confirmation is compared only after the reuse check; on mismatch both fields are
        ' cleared.
        If txtSenha.Text <> txSenhaConf.Text Then
            ' As senhas nao conferem!
            r = oErr.CR_ExibeErros(1042, "", vbCritical, "Crítica", 1)
            txtSenha.Text = ""
            txSenhaConf.Text = ""
            txtSenha.SetFocus()
            Exit Sub
        End If

        oLGN.UsrSenha = txtSenha.Text

        Unload6(Me)

    End Sub

    Private Sub Form_Load() Handles MyBase.Load


        Dim sValor As String = ""

        'Centraliza a tela na janela
        Me.Top = (VisualBasic6_Support.Screen6.Height - Me.Height) / 2
        Me.Left = (VisualBasic6_Support.Screen6.Width - Me.Width) / 2

        UserIdBox.Text = oLGN.UserId

        Try

            ' Default minimum is 6; a missing, non-numeric or zero option keeps 6. A value too
            ' large for Short throws into the empty Catch, leaving 6 and skipping the captions.
            iTamSenha = 6
            If oLGN.LGN_fGetOpcaoModulo(9, 1, sValor) Then
                If IsNumeric6(sValor) Then
                    iTamSenha = CShort(sValor)
                    If iTamSenha = 0 Then iTamSenha = 6
                End If
            End If

            ' A minimum of 10 leaves one valid length, so the caption drops the range wording.
            If iTamSenha = 10 Then
                lblMsgSenha.Caption = "Digite uma senha de 10 caracteres."
            Else
                lblMsgSenha.Caption = "Digite uma senha de " & CStr(iTamSenha) & " a 10 caracteres."
            End If

            If oLGN.LGN_fGetOpcaoModulo(9, 8, sValor) Then
                If IsNumeric6(sValor) Then
                    ' Only the value 1 shows the complexity requirement; other numbers leave
                    ' lblDescricao unchanged.
                    If CShort(sValor) = 1 Then
                        lblDescricao.Text = "Obrigatório alternar entre letras maiúsculas, minúsculas, números e caracteres especiais."
                    End If
                End If
            End If

            sSenha = ""

        Catch excThrown As Exception


        End Try

    End Sub

    Private Sub Form_QueryUnload(ByRef Cancel As Short, ByRef UnloadMode As Short) Handles MyBase.QueryUnload

        ' Only the window's control menu clears UsrSenha here; the buttons handle their own
        ' outcome before calling Unload6.
        If UnloadMode = vbFormControlMenu Then
            oLGN.UsrSenha = ""
        End If

    End Sub

    Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload

    End Sub


End Class
