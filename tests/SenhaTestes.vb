''' <summary>Jobs 5, 6, 8 and 9: dictionary login, password change, the password helpers, user validation.</summary>
Public Class SenhaTestes
    Inherits LoginTeste

    Private Function Usuarios(ByVal campo As String) As Object
        ' Every test here works only with user OPER.
        Return Valor("SELECT " & campo & " FROM SIS_USUARIO WHERE Codigo = 'OPER'")
    End Function

    <Fact>
    Public Sub LoginDicionario_SemDialogo_ConfereContaTentativasEDesabilita()
        Perfil(1, 1, "1000", modulo:=5)
        Usuario("OPER", "abc123", 1)
        Dim cnx As ADODB.Connection = AdoConexao()
        Dim g As CRGerenciadorLogin = Gerenciador()
        ' The limit is 2 tries; RegistroUltAcesso is set so that the successful login's access
        ' date can be checked.
        g.CR_NroTentativasAcesso = 2
        g.CR_RegistroUltAcesso = 1

        Dim p As CRPerfil = g.CR_LoginDicionario(0, cnx, "OPER", "abc123")
        Assert.Equal({"OPER", "1000"}, {p.CR_UserID, p.CR_UserPrivilegioNivel})
        Assert.Equal(Today, Usuarios("DataAcessoAtu"))

        ' With no dialog, each failure's message answers are queued before the call: the first
        ' failure counts one try and keeps Situacao 0, and the second reaches the limit, showing
        ' two messages and disabling the user.
        Ui.Mensagem()
        Assert.Null(g.CR_LoginDicionario(0, cnx, "OPER", "errada"))
        Assert.Equal({"1", "0"}, {Usuarios("TentativasSemSucessoAtu").ToString(), Usuarios("Situacao").ToString()})
        Ui.Mensagem().Mensagem()
        Assert.Null(g.CR_LoginDicionario(0, cnx, "OPER", "errada"))
        Assert.Equal(1S, Usuarios("Situacao"))
        Assert.Equal(2, CInt(Valor("SELECT COUNT(*) FROM SIS_TRILHA_EXECUCAO WHERE audOperacao LIKE '%(Senha Incorreta)%'")))

        Ui.Mensagem()
        ' An unknown user shows one message and writes an audit row with its own text.
        Assert.Null(g.CR_LoginDicionario(0, cnx, "NINGUEM", "abc123"))
        Assert.Equal({"Senha incorreta!", "Senha incorreta!", "Esgotadas todas as tentativas de acesso.", "Usuário inexistente!"}, Ui.Mensagens)
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM SIS_TRILHA_EXECUCAO WHERE audOperacao LIKE '%Dicionário sem sucesso (Usuário Inexistente)%'")))
    End Sub

    <Fact>
    Public Sub LoginDicionario_SenhaATrocar_AbreFIncSenhaDicEUsaANova()
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Exec("UPDATE SIS_USUARIO SET SenhaTrocaProxAcesso = 1")
        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_NroTentativasAcesso = 3
        Ui.Mensagem()
        ' A wrong password returns Nothing before any change question, so only one message is
        ' queued.
        Assert.Null(g.CR_LoginDicionario(0, AdoConexao(), "OPER", "errada"))
        Assert.Equal({"Senha incorreta!"}, Ui.Mensagens)
        ' The change form here is fIncSenhaDic, not the one used by the operator login.
        Ui.Mensagem(DialogResult.Yes).NovaSenha("nova123", form:="fIncSenhaDic")

        Dim p As CRPerfil = g.CR_LoginDicionario(0, AdoConexao(), "OPER", "abc123")

        Assert.Equal("OPER", p.CR_UserID)
        Assert.True(Confere(Usuarios("Senha"), "nova123"))
    End Sub

    <Fact>
    Public Sub TrocaSenha_AntesDoPrazoMinimo_Recusa()
        Usuario("OPER", "abc123")
        Exec("UPDATE SIS_USUARIO SET SenhaValidadeMinima = 5")
        Ui.Mensagem()

        ' Usuario stored today as the change date, so a minimum of 5 days refuses the change
        ' before any form opens.
        Assert.False(Gerenciador().CR_TrocaSenha("OPER"))
        Assert.Equal({"A senha ainda não pode ser trocada: o prazo mínimo de validade não terminou."}, Ui.Mensagens)
    End Sub

    <Fact>
    Public Sub TrocaSenha_FIncSenhaCriticaEGravaANova()
        Opcao(1, 8)
        Opcao(2, 3)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Exec("INSERT INTO SIS_USUARIO_HIST_SENHA (Codigo, DataAlteracao, SenhaAnterior) VALUES ('OPER', ?, ?)", Today.AddDays(-40), Codifica("velha123"))
        Exec("UPDATE SIS_USUARIO SET SenhaDataAlteracao = ?", Today.AddDays(-10))
        ' The current password is asked first; then the tries fail for being 7 characters long,
        ' then 11, then for a sign, then for a password in the history, then for a confirmation
        ' that differs; the last is accepted.
        Ui.Login(Nothing, "abc123").
            NovaSenha("abc1234").Mensagem().
            NovaSenha("abcdefgh123").Mensagem().
            NovaSenha("abc-12345").Mensagem().
            NovaSenha("velha123").Mensagem().
            NovaSenha("nova1234", "nova9999").Mensagem().
            NovaSenha("nova1234")

        Assert.True(Gerenciador().CR_TrocaSenha("OPER"))

        Assert.Equal({"A senha deve ter de 8 a 10 caracteres!", "A senha deve ter de 8 a 10 caracteres!", "Caracter inválido na senha! Use somente letras e números.",
                      "Esta senha já foi usada anteriormente!", "As senhas não conferem!"}, Ui.Mensagens)
        Assert.True(Confere(Usuarios("Senha"), "nova1234"))
        Assert.Equal(Today, Usuarios("SenhaDataAlteracao"))
        Assert.True(Confere(Valor("SELECT SenhaAnterior FROM SIS_USUARIO_HIST_SENHA WHERE DataAlteracao = ?", Today), "nova1234"))
        Ui.Mensagem()
        ' The old password now fails with one message.
        Assert.False(Gerenciador().CR_ValidaUsuario(AdoConexao(), "OPER", "abc123"))
    End Sub

    <Fact>
    Public Sub AjudasDeSenha_DepoisDoLogin()
        Opcao(2, 2)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Dim g As CRGerenciadorLogin = Logado("OPER", "abc123")

        Dim a As String = g.CR_EncriptaSenha("abc123"), b As String = g.CR_EncriptaSenha("abc123")
        ' Two encodings of the same password differ, yet they compare as equal.
        Assert.NotEqual(a, b)
        Assert.True(g.CR_ComparaSenhas(a, b))
        Assert.False(g.CR_ComparaSenhas(a, g.CR_EncriptaSenha("abc124")))

        Assert.True(g.CR_ValidaSenha("Abc123"))
        Ui.Mensagem()
        Assert.False(g.CR_ValidaSenha("abc-123"))

        ' History: one row a day, trimmed to option 9/2 rows.
        Exec("INSERT INTO SIS_USUARIO_HIST_SENHA (Codigo, DataAlteracao, SenhaAnterior) VALUES ('OPER', ?, 'X'), ('OPER', ?, 'X')", Today.AddDays(-30), Today.AddDays(-20))
        ' Both saves fall on today, so the second replaces the first; trimming to two rows keeps
        ' today and the row from 20 days ago.
        g.CR_SalvaHistSenha("oper", g.CR_EncriptaSenha("outra1"))
        g.CR_SalvaHistSenha("oper", a)
        Assert.Equal(New Object() {Today, Today.AddDays(-20)}, Valores("SELECT DataAlteracao FROM SIS_USUARIO_HIST_SENHA ORDER BY 1 DESC"))
        Ui.Mensagem()
        ' b matches a, which is the saved one; outra1 was replaced, so it is no longer found.
        Assert.True(g.CR_SenhaJaFoiUsada("oper", b))
        Assert.False(g.CR_SenhaJaFoiUsada("oper", g.CR_EncriptaSenha("outra1")))

        ' Option 9/8: digits, lower and upper case letters and a sign, each.
        Opcao(8, 1)
        Assert.True(g.CR_ValidaSenha("Abc12#"))
        Ui.Mensagem()
        Assert.False(g.CR_ValidaSenha("Abc123"))
        Assert.Equal({"Caracter inválido na senha! Use somente letras e números.", "Esta senha já foi usada anteriormente!", "A senha não está composta pelos caracteres obrigatórios!"}, Ui.Mensagens)
    End Sub

    <Fact>
    Public Sub ValidaUsuario_SemDialogo()
        Usuario("OPER", "abc123")
        Dim g As CRGerenciadorLogin = Gerenciador()
        Dim cnx As ADODB.Connection = AdoConexao()

        Assert.True(g.CR_ValidaUsuario(cnx, "OPER", "abc123"))
        ' Each of the three failures below shows one message, all queued ahead.
        Ui.Mensagem().Mensagem().Mensagem()
        Assert.False(g.CR_ValidaUsuario(cnx, "OPER", "errada1"))
        Assert.False(g.CR_ValidaUsuario(cnx, "NINGUEM", "abc123"))
        Assert.False(g.CR_ValidaUsuario(cnx, "OPER", "abc-123"))
        Assert.Equal({"Senha incorreta!", "Usuário inexistente!", "Caracter inválido na senha! Use somente letras e números."}, Ui.Mensagens)
    End Sub
End Class
