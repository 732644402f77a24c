' Stand-in for CRErro80, the suite's error manager, which can't be had here. CR_ExibeErros shows a
' message box and returns the button pressed. Kind 1 shows the catalogue message of the code (the
' codes TelviVik uses, worded from its callers), kind 2 the given text, kind 0 the code and the
' error description.

Namespace CRErro80

    Public Class CRGerenciadorDeErros
        Private Shared ReadOnly Catalogo As New Dictionary(Of Integer, String) From {
            {285, "Não há empresas cadastradas!"},
            {846, "A senha ainda não pode ser trocada: o prazo mínimo de validade não terminou."},
            {849, "Ultrapassado o tempo limite sem uso. O acesso do usuário foi desativado."},
            {850, "Acesso em horário com restrição!"},
            {851, "O usuário informado não é supervisor."},
            {1001, "Verificação cancelada."},
            {1005, "Falta a conexão com o banco de dados!"},
            {1013, "Esgotadas todas as tentativas de acesso."},
            {1021, "Caracter inválido na senha! Use somente letras e números."},
            {1031, "Usuário inexistente!"},
            {1032, "Senha incorreta!"},
            {1042, "As senhas não conferem!"},
            {1043, "Sua senha está vencida. Deseja alterá-la agora?"},
            {1044, "Sua senha deve ser trocada neste acesso. Deseja alterá-la agora?"},
            {1045, "Usuário desativado!"},
            {1046, "Erro na tentativa de salvar a senha!"},
            {1047, "Usuário inexistente!"},
            {1051, "Esta senha já foi usada anteriormente!"}}

        Public Function CR_ExibeErros(ByVal pCodErro As Integer, ByVal pMsgErro As String, ByVal pEstilo As Integer, ByVal pTitulo As String, ByVal pTipo As Short) As MsgBoxResult
            Dim texto As String = ""
            Select Case pTipo
                Case 1
                    If Not Catalogo.TryGetValue(pCodErro, texto) Then texto = "Erro " & pCodErro
                Case 2
                    texto = pMsgErro
                Case Else
                    texto = "Erro " & pCodErro & ": " & pMsgErro
            End Select
            Return MsgBox(texto, CType(pEstilo, MsgBoxStyle), pTitulo)
        End Function
    End Class

End Namespace
