Imports System.Data.Odbc

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests: a clean database, no active session, a manager set up as a calling program
''' sets it up, and the library's dialogs answered in order (Ui).
''' </summary>
Public MustInherit Class LoginTeste
    Implements IDisposable

    Public Const Conexao As String = "Driver={PostgreSQL Unicode};Server=localhost;Port=5432;Database=telvivik;Uid=telvivik;Pwd=telvivik;"
    Protected ReadOnly Ui As New Dialogos
    Protected ReadOnly Db As New OdbcConnection(Conexao)

    Protected Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        Db.Open()
        Exec("TRUNCATE SIS_USUARIO, SIS_ADMIN, SIS_PERFIL, SIS_USUARIO_PERFIL, SIS_PERFIL_MODULO, SIS_PERFIL_RESTRICAO, SIS_USUARIO_HIST_SENHA, SIS_OPCAO_MODULO, SIS_TRILHA_EXECUCAO, SIS_ESTACAO_TRABALHO")
        Call New CRLogSvr80.CRLoginServer().Logout()
        CRLgnMgrLib.oLGN = Nothing
        CRLgnMgrLib.oLgnAtivo = Nothing
        CRLgnMgrLib.LGN = Nothing
    End Sub

    ''' <summary>A manager as the suite's programs set it up: connection string, class 0, module, station.</summary>
    Protected Function Gerenciador(Optional ByVal modulo As Short = 1) As CRGerenciadorLogin
        Dim g As New CRGerenciadorLogin
        g.CR_BDCnxStr = Conexao
        g.CR_BDClasse = 0
        g.CR_NroModulo = modulo
        g.CR_NomeEstacao = "ESTACAO1"
        Return g
    End Function

    ''' <summary>A manager after the user's operator login, as the calls that need an earlier login find it.</summary>
    Protected Function Logado(ByVal usuario As String, ByVal senha As String) As CRGerenciadorLogin
        Ui.Login(usuario, senha)
        Dim g As CRGerenciadorLogin = Gerenciador()
        g.CR_LoginOperador()
        Return g
    End Function

    ''' <summary>The password encoded with the library's own encoding.</summary>
    Protected Function Codifica(ByVal senha As String) As String
        Return New o77Login With {.Conexao = AdoConexao()}.LGN_fEncriptaSenha25(senha)
    End Function

    ''' <summary>An open connection as the suite's programs hand it in.</summary>
    Protected Function AdoConexao() As ADODB.Connection
        Dim cnx As New ADODB.Connection
        cnx.Open(Conexao)
        Return cnx
    End Function

    ''' <summary>Whether an encoded password is that of the plain one.</summary>
    Protected Function Confere(ByVal codificada As Object, ByVal senha As String) As Boolean
        Return New o77Login().LGN_fComparaSenhas(CStr(codificada), Codifica(senha), 1)
    End Function

    Protected Function SessaoAtiva() As CRLogSvr80.CRLogin
        Return New CRLogSvr80.CRLoginServer().GetLoginAtivo()
    End Function

    ''' <summary>A user with an encoded password changed today, in the given profiles.</summary>
    Protected Sub Usuario(ByVal codigo As String, ByVal senha As String, ParamArray perfis() As Integer)
        Exec("INSERT INTO SIS_USUARIO (Codigo, Senha, SenhaDataAlteracao) VALUES (?, ?, ?)", codigo, Codifica(senha), Today)
        For Each p As Integer In perfis
            Exec("INSERT INTO SIS_USUARIO_PERFIL (CodUsuario, CodPerfil) VALUES (?, ?)", codigo, p)
        Next
    End Sub

    Protected Sub Perfil(ByVal codigo As Integer, ByVal supervisor As Integer, ByVal privilegios As String, Optional ByVal modulo As Integer = 1)
        Exec("INSERT INTO SIS_PERFIL (Codigo, Supervisor, Privilegios) VALUES (?, ?, ?)", codigo, supervisor, privilegios)
        Exec("INSERT INTO SIS_PERFIL_MODULO (CodPerfil, NroModulo) VALUES (?, ?)", codigo, modulo)
    End Sub

    ''' <summary>Option n of module 9, an integer.</summary>
    Protected Sub Opcao(ByVal nro As Integer, ByVal valor As Integer)
        Exec("INSERT INTO SIS_OPCAO_MODULO (cfgNroModulo, cfgNroOpcao, cfgTipo, cfgValorInt) VALUES (9, ?, 1, ?)", nro, valor)
    End Sub

    Protected Sub Exec(ByVal sql As String, ParamArray valores() As Object)
        Comando(sql, valores).ExecuteNonQuery()
    End Sub

    Protected Function Valor(ByVal sql As String, ParamArray valores() As Object) As Object
        Return Comando(sql, valores).ExecuteScalar()
    End Function

    Protected Function Valores(ByVal sql As String) As List(Of Object)
        Dim lidos As New List(Of Object)
        Using r As Data.IDataReader = Comando(sql, {}).ExecuteReader()
            While r.Read()
                lidos.Add(r(0))
            End While
        End Using
        Return lidos
    End Function

    Private Function Comando(ByVal sql As String, ByVal valores() As Object) As OdbcCommand
        Dim cmd As New OdbcCommand(sql, Db)
        For Each v As Object In valores
            cmd.Parameters.AddWithValue("p", v)
        Next
        Return cmd
    End Function

    ''' <summary>Each dialog the test planned was shown, and no other.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ui.Dispose()
        Db.Close()
        Assert.Empty(Ui.Inesperados)
        Assert.Empty(Ui.Pendentes)
    End Sub
End Class
