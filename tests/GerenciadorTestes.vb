''' <summary>Jobs 3, 4 and 7: manager (SysAdmin) login, the internal logins, the SysAdmin password.</summary>
Public Class GerenciadorTestes
    Inherits LoginTeste

    ''' <summary>
    ''' Reads one column of the SYSADMIN row of SIS_ADMIN; campo is pasted into the query text, so
    ''' it must be a plain column name.
    ''' </summary>
    Private Function Admin(ByVal campo As String) As Object
        Return Valor("SELECT " & campo & " FROM SIS_ADMIN WHERE UserID = 'SYSADMIN'")
    End Function

    ''' <summary>
    ''' Finds the SysAdmin check box of a login form through all nested controls; Single fails the
    ''' test when there is none or more than one.
    ''' </summary>
    Private Shared Function Marca(ByVal f As Form) As VBLibrary.VB6CheckBox
        Return CType(f.Controls.Find("chkLogSysAdmin", True).Single(), VBLibrary.VB6CheckBox)
    End Function

    <Fact>
    Public Sub LoginGerenciador_PrimeiroSysAdminGravaASenha_DepoisAConfere()
        Dim caixa As String = ""
        ' The check runs when fLogin opens, before anything is typed, and records that the
        ' SysAdmin box is enabled and ticked and the user box holds SysAdmin; the password typed
        ' is then entered again in fIncSenha as the new password, and the test checks it was
        ' stored.
        Ui.Login(Nothing, "x", Sub(f) caixa = Marca(f).Enabled & " " & Marca(f).Checked & " " & Dialogos.Caixa(f, "UserIdTextBox").Text).NovaSenha("adm123")

        Dim p As CRPerfil = Gerenciador().CR_LoginGerenciador()

        Assert.Equal("True True SysAdmin", caixa)
        Assert.True(p.CR_SysAdmin)
        Assert.Equal({"0", "SysAdmin", "1111"}, {p.CR_UserNivel.ToString(), p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})
        Assert.True(Confere(Admin("Senha"), "adm123"))

        ' The wrong password comes first: its message box is answered OK and the login form shows
        ' again; no fIncSenha is planned this time, so a request for a new password would be
        ' recorded in Inesperados and cancelled.
        Ui.Login(Nothing, "errada").Mensagem().Login(Nothing, "adm123")
        p = Gerenciador().CR_LoginGerenciador()
        Assert.True(p.CR_SysAdmin)
        Assert.Equal({"Senha incorreta!"}, Ui.Mensagens)
        Assert.Equal({Today, "ESTACAO1"}, {Admin("DataAcessoAtu"), Admin("EstacaoAcessoAtu")})
    End Sub

    <Fact>
    Public Sub LoginGerenciador_SemMarcarSysAdmin_EntraOUsuario()
        Perfil(1, 1, "0101")
        Usuario("OPER", "abc123", 1)
        ' Setting Value raises Click as a user click would, so the form sees the box unticked
        ' before the user and password are typed.
        Dim desmarca As Action(Of Form) = Sub(f) Marca(f).Value = VBLibrary.VBRUN.CheckBoxConstants.vbUnchecked
        Ui.Login("OPER", "abc123", desmarca)

        Dim p As CRPerfil = Gerenciador().CR_LoginGerenciador()

        Assert.False(p.CR_SysAdmin)
        Assert.Equal({"OPER", "0101"}, {p.CR_UserID, p.CR_UserPrivilegioNivel})

        ' A password to change is changed only after the current one is typed.
        Exec("UPDATE SIS_USUARIO SET SenhaTrocaProxAcesso = 1")
        ' The planned order is the wrong password, its message, the login form again with the user
        ' box left as it is, Yes to the question about changing the password, and then the new
        ' password.
        Ui.Login("OPER", "errada", desmarca).Mensagem().Login(Nothing, "abc123").Mensagem(DialogResult.Yes).NovaSenha("nova123")
        Assert.Equal("OPER", Gerenciador().CR_LoginGerenciador().CR_UserID)
        Assert.Equal("Senha incorreta!", Ui.Mensagens(0))
        Assert.True(Confere(Valor("SELECT Senha FROM SIS_USUARIO"), "nova123"))
    End Sub

    <Fact>
    Public Sub LoginGerenciador_Cancelado_DeixaAbertaAConexaoDoChamador()
        Dim cnx As ADODB.Connection = AdoConexao()
        ' The caller's open connection is handed in rather than a connection string, so the test
        ' can check its State after a cancelled login.
        Dim g As New CRGerenciadorLogin With {.CR_BDConexao = cnx, .CR_NomeEstacao = "ESTACAO1"}
        ' Cancelling fLogin brings one message box and a Nothing result; the remaining steps serve
        ' the second call on the same manager.
        Ui.Cancela("fLogin").Mensagem().Login(Nothing, "adm123").NovaSenha("adm123")

        Assert.Null(g.CR_LoginGerenciador())
        Assert.Equal(1, cnx.State)
        Assert.True(g.CR_LoginGerenciador().CR_SysAdmin)
    End Sub

    <Fact>
    Public Sub LoginInterno_FixaOUsuarioEDevolveOPerfil()
        Perfil(1, 1, "1000")
        Usuario("OPER", "abc123", 1)
        Dim g As CRGerenciadorLogin = Logado("OPER", "abc123")
        Dim caixa As String = ""
        ' CR_LoginInterno gets the user in lower case, but the box must show it disabled and in
        ' upper case.
        Ui.Login(Nothing, "abc123", Sub(f) caixa = Dialogos.Caixa(f, "UserIdTextBox").Enabled & " " & Dialogos.Caixa(f, "UserIdTextBox").Text)

        Dim p As CRPerfil = g.CR_LoginInterno("oper")

        Assert.Equal("False OPER", caixa)
        Assert.Equal({"OPER", "1000"}, {p.CR_UserID, p.CR_UserPrivilegioNivel})
    End Sub

    <Fact>
    Public Sub LoginGerenciadorInterno_PedeASenhaDoSysAdminOuDoUsuario()
        ' Here the SysAdmin row already has a password, so each SysAdmin login answers only
        ' fLogin.
        Exec("INSERT INTO SIS_ADMIN (UserID, Senha) VALUES ('SYSADMIN', ?)", Codifica("adm123"))
        Perfil(1, 1, "0011")
        Usuario("OPER", "abc123", 1)
        Ui.Login(Nothing, "adm123")
        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_LoginGerenciador()

        Ui.Login(Nothing, "adm123")
        ' With True the SysAdmin choice stays: the SysAdmin password gives the SysAdmin profile,
        ' not the profile of OPER.
        Dim p As CRPerfil = g.CR_LoginGerenciadorInterno("OPER", True)
        Assert.Equal({"0", "SysAdmin", "1111"}, {p.CR_UserNivel.ToString(), p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})

        Ui.Login(Nothing, "abc123")
        p = g.CR_LoginGerenciadorInterno("OPER", False)
        Assert.Equal({"OPER", "Operador", "0011"}, {p.CR_UserID, p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})

        ' Unticking SysAdmin brings back the fixed user, whose own profile is returned.
        Ui.Login(Nothing, "abc123", Sub(f) Marca(f).Value = VBLibrary.VBRUN.CheckBoxConstants.vbUnchecked)
        p = g.CR_LoginGerenciadorInterno("OPER", True)
        Assert.Equal({"OPER", "Operador", "0011"}, {p.CR_UserID, p.CR_UserNomeNivel, p.CR_UserPrivilegioNivel})
    End Sub

    <Fact>
    Public Sub LoginInternoFlexivel_RecusaOutroUsuarioQueNaoESupervisor()
        Perfil(1, 1, "1000")
        Perfil(2, 0, "0000")
        Usuario("OPER", "abc123", 1)
        Usuario("OUTRO", "abc123", 1)
        Usuario("CHEFE", "abc123", 2)
        Dim g As CRGerenciadorLogin = Logado("OPER", "abc123")

        Ui.Login(Nothing, "abc123")
        Assert.Equal("OPER", g.CR_LoginInternoFlexivel("OPER").CR_UserID)
        Ui.Login(Nothing, "abc123").Mensagem()
        ' OUTRO, on the same profile as OPER, is refused with message 851 and a Nothing result;
        ' CHEFE, on profile 2, is accepted.
        Assert.Null(g.CR_LoginInternoFlexivel("OUTRO"))
        Assert.Equal({"O usuário informado não é supervisor."}, Ui.Mensagens)
        Ui.Login(Nothing, "abc123")
        Assert.Equal("Supervisor", g.CR_LoginInternoFlexivel("CHEFE").CR_UserNomeNivel)
    End Sub

    <Fact>
    Public Sub SenhaDoSysAdmin_TrocaForaDoHistoricoEValida()
        Opcao(2, 3)
        Exec("INSERT INTO SIS_ADMIN (UserID, Senha) VALUES ('SYSADMIN', ?)", Codifica("adm123"))
        Ui.Login(Nothing, "adm123")
        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_LoginGerenciador()

        ' The first change stores nova123; repeating it is refused as already used, so the history
        ' holds the current password too.
        Assert.True(g.CR_TrocaSenhaSysAdm(g.CR_EncriptaSenha("nova123")))
        Assert.True(Confere(Admin("Senha"), "nova123"))
        Ui.Mensagem()
        Assert.False(g.CR_TrocaSenhaSysAdm(g.CR_EncriptaSenha("nova123")))

        Assert.True(g.CR_ValidaSysAdmin(g.CR_EncriptaSenha("nova123")))
        ' A message step is queued only before a call that fails, since only failures show a box
        ' here.
        Ui.Mensagem()
        Assert.False(g.CR_ValidaSysAdmin(g.CR_EncriptaSenha("adm123")))
        Assert.Equal({"Esta senha já foi usada anteriormente!", "Senha incorreta!"}, Ui.Mensagens)
    End Sub
End Class
