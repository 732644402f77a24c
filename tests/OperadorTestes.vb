''' <summary>Jobs 1, 2 and 10: operator login, session reuse and logout, profile lookup; and the rules of the login.</summary>
Public Class OperadorTestes
    Inherits LoginTeste

    ''' <summary>
    ''' The field name is pasted into the SQL as a column while the user code goes in as a
    ''' parameter, and the raw scalar comes back, so callers compare it with Short or Date values as
    ''' the driver returns them.
    ''' </summary>
    Private Function Usuarios(ByVal campo As String, ByVal codigo As String) As Object
        Return Valor("SELECT " & campo & " FROM SIS_USUARIO WHERE Codigo = ?", codigo)
    End Function

    ''' <summary>
    ''' Counts audit rows whose operation text contains the given text anywhere, since it is wrapped
    ''' in % wildcards.
    ''' </summary>
    Private Function Trilha(ByVal texto As String) As Integer
        Return CInt(Valor("SELECT COUNT(*) FROM SIS_TRILHA_EXECUCAO WHERE audOperacao LIKE ?", "%" & texto & "%"))
    End Function

    <Fact>
    Public Sub LoginOperador_SenhaCerta_DevolvePerfilERegistraAcessoEstacaoESessao()
        ' Profiles 1 and 2 belong to module 1 and profile 3 to module 2, so the expected "1010" is
        ' 1000 OR 0010 alone; the module-2 profile's 0001 must not show up.
        Perfil(1, 1, "1000")
        Perfil(2, 1, "0010")
        Perfil(3, 1, "0001", modulo:=2)
        Usuario("OPER", "abc123", 1, 2, 3)
        ' Seeds an earlier access so the test can see the login shift the current date, hour and
        ' station into the previous ones.
        Exec("UPDATE SIS_USUARIO SET DataAcessoAtu = ?, HoraAcessoAtu = '08:00:00', EstacaoAcessoAtu = 'VELHA'", New Date(2026, 1, 2))
        ' The user is typed in lower case, yet the profile and the stored row use "OPER".
        Ui.Login("oper", "abc123")

        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_CodEmpresa = "001" ' set up before any login, with no session yet
        Dim p As CRPerfil = g.CR_LoginOperador()

        Assert.Equal({"OPER", "Operador", "1010"}, {p.CR_UserID, p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})
        Assert.Equal(1S, p.CR_UserNivel)
        ' First login is true because the constructor logged out, so no session existed before
        ' this call.
        Assert.True(g.CR_PrimeiroLogin)
        ' The station number must be the one of the row the login wrote for ESTACAO1.
        Assert.Equal(CShort(Valor("SELECT NroEstacao FROM SIS_ESTACAO_TRABALHO WHERE NomeEstacao = 'ESTACAO1'")), g.CR_NroEstacao)
        Assert.Equal({Today, New Date(2026, 1, 2)}, {Usuarios("DataAcessoAtu", "OPER"), Usuarios("DataAcessoAnt", "OPER")})
        Assert.Equal({"ESTACAO1", "VELHA", "08:00:00"}, {Usuarios("EstacaoAcessoAtu", "OPER"), Usuarios("EstacaoAcessoAnt", "OPER"), Usuarios("HoraAcessoAnt", "OPER")})
        Assert.Equal({"OPER", g.CR_NroEstacao.ToString()}, {SessaoAtiva().UsrID, SessaoAtiva().NroEstacao.ToString()})
    End Sub

    <Fact>
    Public Sub LoginOperador_PerfilSupervisor_DaNivelZeroETodosOsPrivilegios()
        Perfil(1, 1, "1000")
        ' One profile with Supervisor 0 is enough to give level 0, the name "Supervisor" and all
        ' four privileges, though the profiles only grant 1000.
        Perfil(2, 0, "0000")
        Usuario("CHEFE", "abc123", 1, 2)
        Ui.Login("CHEFE", "abc123")

        Dim p As CRPerfil = Gerenciador().CR_LoginOperador()

        Assert.Equal({"CHEFE", "Supervisor", "1111"}, {p.CR_UserID, p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})
        Assert.Equal(0S, p.CR_UserNivel)
    End Sub

    <Fact>
    Public Sub LoginOperador_SenhaErrada_GravaTrilhaEReabreAteDesabilitar()
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        ' Without option 4 the user gets three tries: each wrong password shows one message and
        ' reopens the dialog, and the third adds the exhaustion message, so four messages in all.
        Ui.Login("OPER", "errada").Mensagem().Login(Nothing, "errada").Mensagem().Login(Nothing, "errada").Mensagem().Mensagem()

        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal(3, Trilha("(Senha Incorreta)"))
        Assert.Equal(1S, Usuarios("Situacao", "OPER"))

        ' Option 9/4 sets the number of tries.
        Opcao(4, 1)
        Usuario("OUTRO", "abc123", 1)
        ' With option 4 set to 1, one wrong password shows "Senha incorreta!" and then the
        ' exhaustion message; Skip(4) leaves out the four messages from the first user.
        Ui.Login("OUTRO", "errada").Mensagem().Mensagem()
        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal(1S, Usuarios("Situacao", "OUTRO"))
        Assert.Equal({"Senha incorreta!", "Esgotadas todas as tentativas de acesso."}, Ui.Mensagens.Skip(4))
    End Sub

    <Fact>
    Public Sub LoginOperador_UsuarioInexistenteReabre_CancelaDevolvePerfilVazio()
        ' An unknown user shows its message and reopens the dialog; cancelling it shows one more
        ' message, and the audit row records the typed code.
        Ui.Login("NINGUEM", "abc123").Mensagem().Cancela("fLogin").Mensagem()

        Dim p As CRPerfil = Gerenciador().CR_LoginOperador()

        Assert.Equal("", p.CR_UserID)
        Assert.Equal({"Usuário inexistente!", "Verificação cancelada."}, Ui.Mensagens)
        Assert.Equal(1, Trilha("(Usuário Inexistente) - Usuário Informado: NINGUEM"))
    End Sub

    <Fact>
    Public Sub LoginOperador_SenhaATrocarOuVencida_PedeNovaSenhaOuCancela()
        Opcao(2, 5)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Exec("UPDATE SIS_USUARIO SET SenhaTrocaProxAcesso = 1, SenhaDataAlteracao = ?", Today.AddDays(-3))
        ' The change is forced by SenhaTrocaProxAcesso, not by age, since the password is only 3
        ' days old; the wrong try comes first, then the right one, Yes to the question, and the
        ' new password.
        Ui.Login("OPER", "errada").Mensagem().Login(Nothing, "abc123").Mensagem(DialogResult.Yes).NovaSenha("nova123")

        Assert.Equal("OPER", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal("Senha incorreta!", Ui.Mensagens(0)) ' the current password is checked before the change
        Assert.Equal(1, Trilha("(Senha Incorreta)"))
        Assert.True(Confere(Usuarios("Senha", "OPER"), "nova123"))
        Assert.Equal({Today, 0S}, {Usuarios("SenhaDataAlteracao", "OPER"), Usuarios("SenhaTrocaProxAcesso", "OPER")})
        Assert.True(Confere(Valor("SELECT SenhaAnterior FROM SIS_USUARIO_HIST_SENHA WHERE Codigo = 'OPER' AND DataAlteracao = ?", Today), "nova123"))

        ' A password older than SenhaPrazoValidade days asks too; No cancels.
        Call New CRLogSvr80.CRLoginServer().Logout()
        Exec("UPDATE SIS_USUARIO SET SenhaDataAlteracao = ?", Today.AddDays(-31))
        ' Index 2 is the question here because messages 0 and 1 are the wrong-password message and
        ' the change question from the first part.
        Ui.Login("OPER", "nova123").Mensagem(DialogResult.No).Mensagem()
        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal("Sua senha está vencida. Deseja alterá-la agora?", Ui.Mensagens(2))
    End Sub

    <Fact>
    Public Sub SessaoAtiva_ReusadaSemDialogo_AteOLogout()
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        ' Leaves an active session, so the next manager must reuse it without any dialog and
        ' report first login as false.
        Logado("OPER", "abc123")

        Dim g As CRGerenciadorLogin = Gerenciador()
        Dim p As CRPerfil = g.CR_LoginOperador()
        Assert.Equal({"OPER", "1000"}, {p.CR_UserID, p.CR_UserPrivilegioNivel})
        Assert.False(g.CR_PrimeiroLogin)

        ' The caller hands in its own session.
        Dim s As New CRGerenciadorLogin.TD_ConexLoginAtivo With {.UserID = "CHEFE", .UsrNivel = 0, .NroEstacao = 7}
        Dim g2 As CRGerenciadorLogin = Gerenciador()
        ' The handed-in session's level 0 yields supervisor privileges, and its station 7 becomes
        ' the manager's station.
        p = g2.CR_LoginOperador(s)
        Assert.Equal({"CHEFE", "Supervisor", "1111"}, {p.CR_UserID, p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})
        Assert.Equal(7S, g2.CR_NroEstacao)

        g.CR_EfetuaLogout()
        ' After logout no session exists, so the dialog opens again; it is cancelled and its
        ' message answered.
        Ui.Cancela("fLogin").Mensagem()
        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
    End Sub

    <Fact>
    Public Sub BuscaPrivPerfil_DevolvePerfilSemDialogoEAtivaASessao()
        Perfil(1, 1, "0110")
        Usuario("OPER", "abc123", 1)

        ' The code is given in lower case, and no dialog is queued, so any dialog shown would fail
        ' the test on Dispose.
        Dim p As CRPerfil = Gerenciador().CR_BuscaPrivPerfil("oper")

        Assert.Equal({"OPER", "0110"}, {p.CR_UserID, p.CR_UserPrivilegioNivel})
        Assert.Equal("OPER", SessaoAtiva().UsrID)
        Assert.Equal(1S, SessaoAtiva().NroEstacao)
    End Sub

    <Fact>
    Public Sub RestricaoDeHorario_RecusaNoHorarioDoPerfil()
        Opcao(10, 1)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        ' Option 10 turns restrictions on; the window 0000 to 2359 covers all of today's weekday.
        Exec("INSERT INTO SIS_PERFIL_RESTRICAO (CodPerfil, DiaSemana, InicioRestricao, FimRestricao) VALUES (1, ?, '0000', '2359')", Weekday(Today))
        Ui.Login("OPER", "abc123").Mensagem()
        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal(1, Trilha("(Acesso em Horário com Restrição)"))

        ' Moves the restriction to the next weekday: Saturday 7 gives 7 Mod 7 + 1 = 1 (Sunday),
        ' Monday 2 gives 3.
        Exec("UPDATE SIS_PERFIL_RESTRICAO SET DiaSemana = ?", Weekday(Today) Mod 7 + 1)
        Ui.Login("OPER", "abc123")
        Assert.Equal("OPER", Gerenciador().CR_LoginOperador().CR_UserID)
    End Sub

    <Fact>
    Public Sub DiasSemUso_AlemDaOpcaoDesabilita()
        Opcao(7, 10)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Usuario("OUTRO", "abc123", 1)
        ' With option 7 at 10 days, 11 days unused disables OPER while exactly 10 still lets OUTRO
        ' in.
        Exec("UPDATE SIS_USUARIO SET DataAcessoAtu = ? WHERE Codigo = 'OPER'", Today.AddDays(-11))
        Exec("UPDATE SIS_USUARIO SET DataAcessoAtu = ? WHERE Codigo = 'OUTRO'", Today.AddDays(-10))
        Ui.Login("OPER", "abc123").Mensagem()
        Assert.Equal("", Gerenciador().CR_LoginOperador().CR_UserID)
        Assert.Equal(1S, Usuarios("Situacao", "OPER"))

        Ui.Login("OUTRO", "abc123")
        Assert.Equal("OUTRO", Gerenciador().CR_LoginOperador().CR_UserID)
    End Sub

    <Fact>
    Public Sub TipoDeUsuario_SoEntraNosModulos9E21()
        Opcao(3, 1)
        Perfil(1, 1, "1000", modulo:=9)
        Usuario("MSG", "abc123", 1)
        ' With option 3 set, this user type passes in module 9 and is treated as unknown in module
        ' 1.
        Exec("UPDATE SIS_USUARIO SET TipoUsuario = 1")
        Ui.Login("MSG", "abc123")
        Assert.Equal("MSG", Gerenciador(9).CR_LoginOperador().CR_UserID)

        ' Logout is needed, or the module-9 session would be reused without the dialog.
        Call New CRLogSvr80.CRLoginServer().Logout()
        Ui.Login("MSG", "abc123").Mensagem().Cancela("fLogin").Mensagem()
        Assert.Equal("", Gerenciador(1).CR_LoginOperador().CR_UserID)
        Assert.Equal("Usuário inexistente!", Ui.Mensagens(0))
    End Sub

    <Fact>
    Public Sub NumeroDaEstacao_PelaOpcao11VemDoCodigoDoUsuario()
        Opcao(11, 1)
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Ui.Login("OPER", "abc123")

        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_LoginOperador()

        ' O, P, E, R give 46×1 + 47×2 + 36×3 + 49×4 = 444, and eleven z at positions 5 to 15 give
        ' 89×110 = 9790, summing 10234.
        Assert.Equal(10234S, g.CR_NroEstacao) ' "OPER" filled with "z" to 15, (code - 33) x position
        ' With option 11 the number is computed, so no station row is written.
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM SIS_ESTACAO_TRABALHO")))
    End Sub

    <Fact>
    Public Sub CaixaDoUsuario_RecusaAVirgula()
        Dim texto As String = ""
        Ui.Passo("fLogin", Sub(f)
                               Dim caixa As TextBox = Dialogos.Caixa(f, "UserIdTextBox")
                               caixa.Focus()
                               ' DoEvents lets the typed keys reach the box before its text is
                               ' read; the comma must be dropped.
                               SendKeys.SendWait("AB,")
                               Application.DoEvents()
                               texto = caixa.Text
                               Dialogos.Botao(f, "cmdCancela").PerformClick()
                           End Sub).Mensagem()

        Gerenciador().CR_LoginOperador()

        Assert.Equal("AB", texto)
    End Sub
End Class
