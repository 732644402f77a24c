' Dialog that collects a new password and its confirmation. Form_Load must run first because it
' sets the minimum length. Continue checks length, then LGN_fChecaSenha, then prior use, then that
' both fields match. On success it leaves the plain text in LGN.UsrSenha; cancelling clears it.
Imports VBLibrary.VB6Methods

Friend Class fIncSenhaDic
    Inherits VBLibrary.VB6Form

	
	Dim sSenha As String = ""
    ''' <summary>
    ''' Minimum length from module option 9/1, defaulting to 6; the maximum is fixed at 10.
    ''' </summary>
    Dim iTamSenha As Short
	
	Private Sub cmdCancela_Click() Handles cmdCancela.Click
		LGN.UsrSenha = ""
        Unload6(Me)
	End Sub

	Private Sub cmdContinua_Click() Handles cmdContinua.Click
        ' With a minimum of 6, "abc" (3) and an 11-character entry both fail; a minimum of 10
        ' allows exactly 10.
        If Len6(txtSenha.Text) < iTamSenha Or Len6(txtSenha.Text) > 10 Then
            If iTamSenha = 10 Then
                oErr.CR_ExibeErros(-1, "A senha deve ter 10 caracteres!", vbCritical, "Crítica", 2)
            Else
                oErr.CR_ExibeErros(-1, "A senha deve ter de " & iTamSenha & " a 10 caracteres!", vbCritical, "Crítica", 2)
            End If
            txtSenha.SetFocus()
            Exit Sub
        End If
		' No message is shown here on failure; only focus returns.
		If Not LGN.LGN_fChecaSenha(txtSenha.Text) Then
			txtSenha.SetFocus()
			Exit Sub
        End If

        LGN.UsrSenhaEnc = LGN.LGN_fEncriptaSenha25(txtSenha.Text)

        ' The reuse check runs before the match check, so a reused password clears both fields
        ' even if they differ.
        If LGN.LGN_fSenhaJaFoiUsada(txUsrID.Text, LGN.UsrSenhaEnc) Then
            txtSenha.Text = ""
            txSenhaConf.Text = ""
            txtSenha.SetFocus()
            Exit Sub
        ElseIf txtSenha.Text <> txSenhaConf.Text Then
			oErr.CR_ExibeErros(1042, "", vbCritical, "Crítica", 1)
			txtSenha.Text = ""
			txSenhaConf.Text = ""
			txtSenha.SetFocus()
			Exit Sub
		End If
        LGN.UsrSenha = txtSenha.Text
        Unload6(Me)
	End Sub
	
	Private Sub Form_Load() Handles MyBase.Load
		Dim sOpc As String = ""
		
		Me.Top = (VisualBasic6_Support.Screen6.Height - Me.Height) / 2
		Me.Left = (VisualBasic6_Support.Screen6.Width - Me.Width) / 2

        ' A non-numeric option keeps 6, "0" falls back to 6, and "8" gives 8.
        iTamSenha = 6
        If LGN.LGN_fGetOpcaoModulo(9, 1, sOpc) Then
            If IsNumeric6(sOpc) Then
                iTamSenha = CShort(sOpc)
                If iTamSenha = 0 Then iTamSenha = 6
            End If
        End If
        If iTamSenha = 10 Then
            lblMsgSenha.Caption = "Digite uma senha de 10 caracteres."
        Else
            lblMsgSenha.Caption = "Digite uma senha de " & iTamSenha & " a 10 caracteres."
        End If
        ' Option 9/8 equal to 1 only changes the description text here.
        If LGN.LGN_fGetOpcaoModulo(9, 8, sOpc) Then
            If IsNumeric6(sOpc) Then
                If CShort(sOpc) = 1 Then
                    lblDescricao.Text = "Obrigatório alternar entre letras maiúsculas, minúsculas, números e caracteres especiais."
                End If
            End If
        End If

        sSenha = ""
        txUsrID.Text = LGN.UserId
		
	End Sub
	
	Private Sub Form_QueryUnload(ByRef Cancel As Short, ByRef UnloadMode As Short) Handles MyBase.QueryUnload
        ' A close from the control menu is treated like Cancel.
        If UnloadMode = vbFormControlMenu Then
            LGN.UsrSenha = ""
        End If
	End Sub
	
    ''' <summary>
    ''' Unloads from code, including the two buttons, leave UsrSenha as those handlers set it.
    ''' </summary>
    Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload
    End Sub
End Class
