Option Strict Off
Option Explicit On

Imports ADODB

''' <summary>
''' The ProgId attribute registers the class for COM clients under this name. Every public method
''' after the property setters first calls fMakeConexao, so the connection string and database class
''' must be set before any login or password call.
''' </summary>
<System.Runtime.InteropServices.ProgId("TelviVik.CRGerenciadorLogin")>
<VBLibrary.VB6Object("TelviVik.CRGerenciadorLogin")>
Public Class CRGerenciadorLogin
    Implements System.IDisposable

    ''' <summary>
    ''' Session data a caller can hand to CR_LoginOperador. Its fields are copied into the shared
    ''' oLgnAtivo record only when UserID is not Nothing.
    ''' </summary>
    Public Structure TD_ConexLoginAtivo
        Public FonteDados As String
        Public NroEstacao As Short
        Public UserID As String
        Public UsrNivel As Short
        Public CodEmpresa As String
    End Structure

    ''' <summary>
    ''' The single ADODB connection every method works through. It is created unopened here, may be
    ''' replaced through CR_BDConexao, and is opened lazily by fMakeConexao.
    ''' </summary>
    Private mCon As New Connection
    ''' <summary>
    ''' True only when the caller supplied an already open connection. Dispose and the failure exit
    ''' of CR_LoginGerenciador then leave that connection open.
    ''' </summary>
    Private mRecebeuConexaoAtiva As Boolean
    Private mSysAdmin As Boolean
    Private mNroEstacao As Short
    Private mUsrID As String = ""
    Private mUsrNivel As Short
    Private mConectString As String = ""
    ''' <summary>
    ''' Read by fMakeConexao: 1 adds the session date format, 2 selects server-side cursors, and -1
    ''' makes the connection fail. The default 0 passes the check and gets client-side cursors.
    ''' </summary>
    Private mTipoBD As Short
    Private mNomeEstacao As String = ""
    Private mCodEmpresa As String = ""
    Private mNroModulo As Short
    Private mDefUserID As String = ""
    Private mPrimeiroLogin As Boolean = False
    Private mUsuarioControle As Short
    ''' <summary>
    ''' Failed dictionary logins counted by CR_LoginDicionario for this instance, whichever user
    ''' made them. It is reset to 0 once it reaches mNroTentativasAcesso.
    ''' </summary>
    Private mCtTentativas As Short
    Private mNroTentativasAcesso As Short
    Private mRegistroUltAcesso As Short
    ''' <summary>
    ''' The user id recorded before an internal login changes oLGN.UserId. The internal login
    ''' methods compare against it to detect a change of user.
    ''' </summary>
    Private mUsuarioAtual As String = ""
    Private mLoginGerenciadorInterno As Boolean
    ''' <summary>
    ''' Once True, fMakeConexao returns at once without checking the connection's real state. Only
    ''' Dispose-style closes in CR_LoginGerenciador set it back to False.
    ''' </summary>
    Private mConectado As Boolean = False
    ''' <summary>
    ''' These three fields are filled only by fMakeConexao when it refuses or fails to connect.
    ''' </summary>
    Private mCodErro As Integer
    Private mMsgErro As String = ""
    Private mTipoErro As Short
    Private mOndeOcorreu As String = ""

    ''' <summary>
    ''' Must be non-empty before the first connected call, or fMakeConexao fails with code -1001.
    ''' </summary>
    Public WriteOnly Property CR_BDCnxStr() As String
        Set(ByVal Value As String)
            mConectString = Value
        End Set
    End Property
    Public Property CR_BDConexao() As Connection
        Get
            CR_BDConexao = mCon
        End Get
        Set(ByVal Value As Connection)
            ' A connection whose State is not 0 (closed) is taken as already connected and
            ' caller-owned. A closed connection passed here is opened later by fMakeConexao and
            ' owned by this class.
            mCon = Value
            If Not IsNothing(mCon) Then
                If mCon.State <> 0 Then
                    mConectado = True
                    mRecebeuConexaoAtiva = True
                End If
            End If
        End Set
    End Property
    Public WriteOnly Property CR_BDClasse() As Short
        Set(ByVal Value As Short)
            mTipoBD = Value
        End Set
    End Property

    ''' <summary>
    ''' The profile is returned in three ways. If fMakeConexao fails, the blank CRPerfil created
    ''' below is returned. The early exit for a missing connection returns Nothing, because the
    ''' result is never assigned. A failed LoginSysAdm (Retorno &lt;&gt; 0) returns the blank
    ''' profile.
    ''' </summary>
    Public Function CR_LoginGerenciadorInterno(ByVal pUserID As String, ByVal pSysAdmin As Boolean) As CRPerfil
        '** pUserId - obrigatório
        '** pSysAdmin - Se True, Login do SysAdmin
        '**           - Se False, Login do pUserId

        On Error GoTo CR_Erro

        Dim lRet As Short
        Dim oPerfil As New CRPerfil

        If fMakeConexao() Then
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: LoginGerenciadorInterno", 1)
                Exit Function
            End If

            ' Captured before UserId is overwritten, so the check after LoginSysAdm can tell
            ' whether the session user changed.
            mUsuarioAtual = oLGN.UserId

            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD
                .UserId = pUserID
                .UsrSenha = ""
                If pSysAdmin Then
                    .SysAdmin = True
                    ' LoginGerInternoOper is 0 for the SysAdmin case and 1 for a named user.
                    .LoginGerInternoOper = 0
                Else
                    .SysAdmin = False
                    .LoginGerInternoOper = 1
                End If

                .FixaUsuario = True
                .LoginSysAdm()
                If .Retorno = 0 Then
                    .NroModulo = mNroModulo
                    ' On a change of user, the freshly created profile's level is tested before
                    ' any lookup fills it. A non-zero level reports 851 and returns Nothing.
                    If mUsuarioAtual <> oLGN.UserId Then
                        If oPerfil.CR_UserNivel <> 0 Then
                            lRet = oErr.CR_ExibeErros(851, "", 16, "LgnMgr: LoginGerenciadorInterno", 1)
                            oPerfil = Nothing
                            GoTo sair_LoginMgr
                        End If
                    End If

                    If .SysAdmin = False Then
                        oPerfil = .LGN_fBuscaPrivPerfil
                    Else
                        ' The SysAdmin profile is built locally, with level 0 and privileges
                        ' "1111", instead of being read through LGN_fBuscaPrivPerfil.
                        oPerfil.CR_UserNivel = 0
                        oPerfil.CR_UserNomeNivel = "SysAdmin"
                        oPerfil.CR_UserPrivilegioNivel = "1111"
                    End If
                End If
            End With
        End If
sair_LoginMgr:
        CR_LoginGerenciadorInterno = oPerfil
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: LoginGerenciadorInterno", 0)
        Resume sair_LoginMgr
    End Function

    ''' <summary>
    ''' Unlike CR_LoginGerenciadorInterno, the profile is reset to Nothing once connected, so a
    ''' failed Login returns Nothing. The profile is also fetched before the user-change check, so
    ''' that check uses the new user's real level.
    ''' </summary>
    Public Function CR_LoginInternoFlexivel(ByVal pUserID As String) As CRPerfil
        '** pUserId - obrigatório
        '**         - Realiza o login automático do usuário passado

        On Error GoTo CR_Erro

        Dim lRet As Short
        Dim oPerfil As New CRPerfil

        If fMakeConexao() Then
            oPerfil = Nothing
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: LoginInternoRevalidação", 1)
                Exit Function
            End If

            ' Set only while empty, so every later call compares against the first user seen by
            ' this instance, not the previous call's user.
            If mUsuarioAtual = "" Then mUsuarioAtual = oLGN.UserId

            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD
                .UserId = pUserID
                .UsrSenha = ""
                .SysAdmin = False
                .FixaUsuario = False
                .Login()
                If .Retorno = 0 Then
                    .NroModulo = mNroModulo
                    oPerfil = .LGN_fBuscaPrivPerfil

                    If mUsuarioAtual <> oLGN.UserId Then
                        If oPerfil.CR_UserNivel <> 0 Then
                            lRet = oErr.CR_ExibeErros(851, "", 16, "LgnMgr: LoginInternoRevalidação", 1)
                            oPerfil = Nothing
                            GoTo sair_LoginMgr
                        End If
                    End If

                End If
            End With
        End If
sair_LoginMgr:
        CR_LoginInternoFlexivel = oPerfil
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: LoginInternoRevalidação", 0)
        Resume sair_LoginMgr
    End Function

    Public ReadOnly Property CR_NroEstacao() As Short
        Get
            CR_NroEstacao = mNroEstacao
        End Get
    End Property
    ''' <summary>
    ''' The parameters are untyped, so they arrive as Object under Option Strict Off. The user name
    ''' is upper-cased before saving. Nothing is saved, and no error is raised, when the connection
    ''' cannot be made.
    ''' </summary>
    Public Sub CR_SalvaHistSenha(ByRef pusuario, ByRef pSenha)

        If fMakeConexao() Then
            oLGN.LGN_SalvamentoSenha(UCase(pusuario), pSenha)
        End If

    End Sub

    ''' <summary>
    ''' Copied into oLGN.NroModulo before every profile lookup, so the privileges returned depend on
    ''' it.
    ''' </summary>
    Public WriteOnly Property CR_NroModulo() As Short
        Set(ByVal Value As Short)
            mNroModulo = Value
        End Set
    End Property
    Public WriteOnly Property CR_CtTentativas() As Short
        Set(ByVal Value As Short)
            mCtTentativas = Value
        End Set
    End Property
    Public WriteOnly Property CR_NroTentativasAcesso() As Short
        Set(ByVal Value As Short)
            mNroTentativasAcesso = Value
        End Set
    End Property
    Public WriteOnly Property CR_RegistroUltAcesso() As Short
        Set(ByVal Value As Short)
            mRegistroUltAcesso = Value
        End Set
    End Property
    Public Property CR_UsuarioControle() As Short
        Get
            CR_UsuarioControle = mUsuarioControle
        End Get
        Set(ByVal Value As Short)
            mUsuarioControle = Value
        End Set
    End Property
    Public WriteOnly Property CR_NomeEstacao() As String
        Set(ByVal Value As String)
            mNomeEstacao = Value
        End Set
    End Property
    Public WriteOnly Property CR_CodEmpresa() As String
        Set(ByVal Value As String)
            mCodEmpresa = Value
            ' Also pushed into the shared active-login record when one has already been fetched,
            ' keeping the session's company in step.
            If Not oLgnAtivo Is Nothing Then oLgnAtivo.CodEmpresa = mCodEmpresa
        End Set
    End Property
    Public WriteOnly Property CR_DefUserID() As String
        Set(ByVal Value As String)
            mDefUserID = Value
        End Set
    End Property
    Public ReadOnly Property CR_PrimeiroLogin() As Boolean
        Get
            CR_PrimeiroLogin = mPrimeiroLogin
        End Get
    End Property

    ''' <summary>
    ''' With On Error Resume Next, the result is True exactly when no error was raised. SysAdmin
    ''' sessions skip the logout call and so always return True.
    ''' </summary>
    Public Function CR_EfetuaLogout() As Boolean

        On Error Resume Next
        If oLGN.SysAdmin = False Then
            oLgnSvr.Logout()
        End If
        CR_EfetuaLogout = (Err.Number = 0)

    End Function

    ''' <summary>
    ''' This is the only password helper here that does not call fMakeConexao first.
    ''' </summary>
    Public Function CR_EncriptaSenha(ByVal pSenha As String) As String

        CR_EncriptaSenha = oLGN.LGN_fEncriptaSenha25(pSenha)

    End Function

    ''' <summary>
    ''' A False return can mean either that no connection is available or that the check failed.
    ''' Callers cannot tell the two apart.
    ''' </summary>
    Public Function CR_ValidaSenha(ByVal pSenha As String) As Boolean

        If Not fMakeConexao() Then
            CR_ValidaSenha = False
            Exit Function
        End If
        CR_ValidaSenha = oLGN.LGN_fChecaSenha(pSenha)
    End Function
    ''' <summary>
    ''' When the connection is unavailable this returns False, the same as "password not used
    ''' before". The user name is upper-cased, matching CR_SalvaHistSenha.
    ''' </summary>
    Public Function CR_SenhaJaFoiUsada(ByVal pusuario As String, ByVal pSenha As String) As Boolean

        If Not fMakeConexao() Then
            CR_SenhaJaFoiUsada = False
            Exit Function
        End If

        CR_SenhaJaFoiUsada = oLGN.LGN_fSenhaJaFoiUsada(UCase(pusuario), pSenha)

    End Function

    Public Function CR_ComparaSenhas(ByVal pSenha1 As String, ByVal pSenha2 As String) As Boolean

        If Not fMakeConexao() Then
            CR_ComparaSenhas = False
            Exit Function
        End If
        ' Passes 1 as the third comparison argument, while the stored-password checks in
        ' CR_ValidaSysAdmin and CR_ValidaUsuario pass 0.
        CR_ComparaSenhas = oLGN.LGN_fComparaSenhas(pSenha1, pSenha2, 1)

    End Function

    ''' <summary>
    ''' Returns True only when the SysAdmin record is found (LGN_fBuscaSysAdmin returns 0) and its
    ''' trimmed stored password matches pSenha, which is passed without encrypting. Errors are
    ''' reported and leave the result False.
    ''' </summary>
    Public Function CR_ValidaSysAdmin(ByVal pSenha As String) As Boolean

        On Error GoTo Err_Protect
        Dim lRet As Short
        If fMakeConexao() Then
            CR_ValidaSysAdmin = False
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "Valida SysAdmin", 1)
                Exit Function
            End If
            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD

                If .LGN_fBuscaSysAdmin <> 0 Then
                    Exit Function
                End If
                If .LGN_fComparaSenhas(Trim(.UsrSenhaEnc), pSenha, 0) = False Then
                    Exit Function
                End If
            End With
            CR_ValidaSysAdmin = True

        End If
        Exit Function
Err_Protect:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Valida SysAdmin", 0)
    End Function

    ''' <summary>
    ''' Validates against the caller's pCnx through a private o77Login, not mCon. A working mCon is
    ''' still required, because the method exits with False when fMakeConexao fails.
    ''' </summary>
    Public Function CR_ValidaUsuario(ByVal pCnx As Connection, ByVal pUsrID As String, ByVal pUsrPWD As String) As Boolean

        On Error GoTo CR_Erro
        Dim lRet As Short
        Dim oLogin As New o77Login
        Dim ls77senha As String = ""

        If Not fMakeConexao() Then Exit Function

        CR_ValidaUsuario = False

        With oLogin
            .Conexao = pCnx
            .TipoBD = mTipoBD
            ' The password's format is checked before the user lookup, so an invalid password is
            ' refused silently, without any message.
            If Not .LGN_fChecaSenha(pUsrPWD) Then GoTo sair_ValidaUsuario
            lRet = .LGN_fBuscaUsuario(pUsrID)
            ' Any positive lookup code, including the 3 and 4 that CR_LoginDicionario treats as
            ' expired or must-change, is reported here as 1047 and refused. A -1 code is refused
            ' silently.
            If lRet > 0 Then
                lRet = oErr.CR_ExibeErros(1047, "", 16, "LgnMgr: ValidaUsuario", 1)
                GoTo sair_ValidaUsuario
            ElseIf lRet = -1 Then
                GoTo sair_ValidaUsuario
            End If
            ' The typed password is encrypted and then compared with the stored encrypted value.
            ' The stored password is never decrypted.
            ls77senha = .LGN_fEncriptaSenha25(pUsrPWD)
            If .LGN_fComparaSenhas(.UsrSenhaEnc, ls77senha, 0) = False Then
                GoTo sair_ValidaUsuario
            End If
        End With

        CR_ValidaUsuario = True

sair_ValidaUsuario:
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: ValidaUsuario", 0)
        CR_ValidaUsuario = False
        Resume sair_ValidaUsuario

    End Function

    ''' <summary>
    ''' lseSenhaDIC holds the password that is finally checked. It starts as the typed one and is
    ''' replaced by the new password when the user changes an expired or flagged one. The blank
    ''' profile is returned when fMakeConexao fails, and Nothing on every other failure.
    ''' </summary>
    Public Function CR_LoginDicionario(ByVal pBDClasse As Short, ByVal pCnx As Connection, ByVal pUsrID As String, ByVal pUsrPWD As String) As CRPerfil

        On Error GoTo CR_Erro

        Dim lRet As Short
        Dim oPerfil As New CRPerfil
        Dim lseSenhaDIC As String
        Dim ls77senha As String = ""


        lseSenhaDIC = pUsrPWD

        If Not fMakeConexao() Then GoTo sair_LoginMgr

        ' A fresh instance is assigned to LGN, because fSenhaNova reads the new password back from
        ' LGN.UsrSenha.
        LGN = New o77Login
        oPerfil = Nothing

        With LGN
            .Conexao = pCnx
            .TipoBD = pBDClasse
            .NroModulo = mNroModulo
            .NomeEstacao = mNomeEstacao

            lRet = .LGN_fBuscaUsuario(pUsrID)
            ' UserId is assigned after the lookup, so the password-change calls and audit writes
            ' below act on the typed id.
            .UserId = pUsrID
            ' For codes 3 and 4, a wrong current password skips the change prompts and falls
            ' through to the final comparison, which rejects it and counts the attempt. For
            ' example, code 3 with a wrong password shows no prompt and increments mCtTentativas.
            If (lRet = 3 Or lRet = 4) AndAlso .UsrSenhaEnc <> "" AndAlso Not .LGN_fComparaSenhas(.UsrSenhaEnc, .LGN_fEncriptaSenha25(pUsrPWD), 1) Then
                '** Senha atual incorreta: a comparação abaixo a recusa e conta a tentativa
            ElseIf lRet = 3 Then
                '** Senha expirada
                If oErr.CR_ExibeErros(1044, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
                    ' An empty result means the form gave no new password. The login then ends
                    ' with Nothing, as it does when the user answers No to the prompt.
                    lseSenhaDIC = fSenhaNova()
                    If lseSenhaDIC <> "" Then
                        If .LGN_fTrocaSenha(.UserId, .UsrSenhaEnc) Then
                            ' After a successful change, the new plain password becomes the one
                            ' encrypted and compared with the stored value below.
                            lseSenhaDIC = .UsrSenha
                        Else
                            GoTo sair_LoginMgr
                        End If
                    Else
                        GoTo sair_LoginMgr
                    End If
                Else
                    GoTo sair_LoginMgr
                End If
            ElseIf lRet = 4 Then
                '** Senha precisa ser trocada
                If oErr.CR_ExibeErros(1043, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
                    lseSenhaDIC = fSenhaNova()
                    If lseSenhaDIC <> "" Then
                        If .LGN_fTrocaSenha(.UserId, .UsrSenhaEnc) Then
                            lseSenhaDIC = .UsrSenha
                        Else
                            GoTo sair_LoginMgr
                        End If
                    Else
                        GoTo sair_LoginMgr
                    End If
                Else
                    GoTo sair_LoginMgr
                End If
            ElseIf lRet = 5 Then
                ' Code 5 reports 849 and disables the user. Code 6 only reports 850. Both end the
                ' login with Nothing.
                lRet = oErr.CR_ExibeErros(849, "", 16, "LgnMgr: LoginDicionario", 1)
                lRet = .LGN_fDesabilitaAcesso(.UserId)
                GoTo sair_LoginMgr
            ElseIf lRet = 6 Then
                lRet = oErr.CR_ExibeErros(850, "", 16, "LgnMgr: LoginDicionario", 1)
                GoTo sair_LoginMgr
            ElseIf lRet > 0 Then
                lRet = oErr.CR_ExibeErros(1047, "", 16, "LgnMgr: LoginDicionario", 1)
                ' Other positive codes are treated as an unknown user and logged to the audit
                ' trail under "SysAdmin", with the typed id in the text.
                LGN.LGN_sGravaTrilha("SysAdmin", "Tentativa de Acesso ao Dicionário sem sucesso (Usuário Inexistente) - Usuário Informado: " & pUsrID)
                GoTo sair_LoginMgr
            ElseIf lRet = -1 Then
                GoTo sair_LoginMgr
            End If


            ls77senha = .LGN_fEncriptaSenha25(lseSenhaDIC)
            If Not .LGN_fComparaSenhas(.UsrSenhaEnc, ls77senha, 0) Then
                .LGN_sGravaTrilha(pUsrID, "Tentativa de Acesso sem sucesso (Senha Incorreta) - Usuário Informado: " & pUsrID)

                ' Example: with mNroTentativasAcesso = 3, the third failure since the last reset
                ' shows 1013, disables whichever id was typed in that attempt, and restarts the
                ' count. If the limit was never set it stays 0, so the first failure already
                ' disables.
                mCtTentativas += 1
                ' Invalid attempts are recorded per user only when mRegistroUltAcesso is 1.
                If mRegistroUltAcesso = 1 Then .LGN_fGravaTentativasInvalidas(pUsrID)

                If mCtTentativas >= mNroTentativasAcesso Then
                    lRet = oErr.CR_ExibeErros(1013, "", 16, "LgnMgr: LoginDicionario", 1)
                    .LGN_fDesabilitaAcesso(pUsrID)
                    mCtTentativas = 0
                End If
                GoTo sair_LoginMgr
            End If

            '** Login efetuado com sucesso
            .LGN_fGravaAcessoAtual(pUsrID)
            .UserId = pUsrID
            ' The module number is set to 0 just before the profile lookup, so this login's
            ' privileges are not read for mNroModulo.
            .NroModulo = 0
            oPerfil = .LGN_fBuscaPrivPerfil
        End With
sair_LoginMgr:
        CR_LoginDicionario = oPerfil
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: LoginDicionario", 0)
        Resume sair_LoginMgr
    End Function

    ''' <summary>
    ''' The form is shown modally, so execution waits until it closes. When no connection can be
    ''' made the result stays Nothing, which equals "" in VB string comparison, so callers treat it
    ''' as a cancelled change.
    ''' </summary>
    Private Function fSenhaNova() As String

        If fMakeConexao() Then
            fIncSenhaDic.Show(1, Nothing)
            VBLibrary.VB6Methods.DoEvents6()

            fSenhaNova = LGN.UsrSenha
        End If

    End Function

    ''' <summary>
    ''' The steps run in order: permission check, Login, modal entry form, encryption, history
    ''' check, then the change. An empty password from the form counts as success without any
    ''' change. Errors are reported and leave the result False.
    ''' </summary>
    Public Function CR_TrocaSenha(ByVal pUserID As Object) As Boolean

        On Error GoTo CR_Erro

        Dim lRet As Short
        Dim lseSenha As String = ""

        If Not fMakeConexao() Then Exit Function
        CR_TrocaSenha = False


        If mCon Is Nothing Then
            lRet = oErr.CR_ExibeErros(1005, "", 16, "Troca Senha", 1)
            Exit Function
        End If


        ' oLGN is created only when absent, so an existing session object is reused with its
        ' properties overwritten below.
        If oLGN Is Nothing Then oLGN = New o77Login

        With oLGN
            .Conexao = mCon
            .TipoBD = mTipoBD
            .UserId = pUserID
            .UsrSenha = ""
            .NroModulo = mNroModulo
            If Not .LGN_fJaPodeTrocarSenha(pUserID) Then
                GoTo sair_TrocaSenha
            End If

            .Login()
            If .Retorno <> 0 Then GoTo sair_TrocaSenha

            fIncSenha.Show(1, Nothing)
            VBLibrary.VB6Methods.DoEvents6()
            If .UsrSenha = "" Then
                CR_TrocaSenha = True
                GoTo sair_TrocaSenha
            End If

            lseSenha = .LGN_fEncriptaSenha25(.UsrSenha)
            ' The new password is checked against the history in encrypted form, using pUserID as
            ' given, without upper-casing.
            If .LGN_fSenhaJaFoiUsada(pUserID, lseSenha) Then GoTo sair_TrocaSenha

            If .LGN_fTrocaSenha(.UserId, lseSenha) = False Then GoTo sair_TrocaSenha
        End With

        CR_TrocaSenha = True
sair_TrocaSenha:
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Troca Senha", 0)
    End Function

    ''' <summary>
    ''' pSenha is passed unchanged to both the history check (under "SYSADMIN") and
    ''' LGN_fGravaSenhaSysAdmin. A password found in the history returns False.
    ''' </summary>
    Public Function CR_TrocaSenhaSysAdm(ByVal pSenha As String) As Boolean

        On Error GoTo CR_Erro

        Dim lRet As Short

        If Not fMakeConexao() Then Exit Function

        CR_TrocaSenhaSysAdm = False
        If mCon Is Nothing Then
            lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: Troca Senha SysAdmin", 1)
            Exit Function
        End If

        With oLGN
            .Conexao = mCon
            .TipoBD = mTipoBD

            If .LGN_fSenhaJaFoiUsada("SYSADMIN", pSenha) Then GoTo sair_TrocaSenhaSA

            If .LGN_fGravaSenhaSysAdmin(pSenha) Then
                CR_TrocaSenhaSysAdm = True
            End If
        End With

sair_TrocaSenhaSA:
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: Troca Senha SysAdmin", 0)
    End Function
    ''' <summary>
    ''' Runs the same sequence as CR_LoginInternoFlexivel with FixaUsuario True, but without the
    ''' user-change check. A failed Login or connection returns Nothing.
    ''' </summary>
    Public Function CR_LoginInterno(ByVal pUserID As String) As CRPerfil
        '** pUserId - obrigatório

        On Error GoTo CR_Erro

        Dim lRet As Short
        Dim oPerfil As New CRPerfil

        If fMakeConexao() Then
            oPerfil = Nothing
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: LoginInterno", 1)
                Exit Function
            End If

            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD
                .UserId = pUserID
                .UsrSenha = ""
                .SysAdmin = False
                .FixaUsuario = True
                .Login()
                If .Retorno = 0 Then
                    .NroModulo = mNroModulo
                    oPerfil = .LGN_fBuscaPrivPerfil
                End If

            End With
        End If
sair_LoginMgr:
        CR_LoginInterno = oPerfil
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LgnMgr: LoginInterno", 0)
        Resume sair_LoginMgr
    End Function

    Public Function CR_LoginOperador() As CRPerfil

        ' Passing Nothing for the structure parameter gives its default value, whose UserID is
        ' Nothing, so no session data is copied in.
        CR_LoginOperador = fCR_LoginOperador(Nothing)

    End Function

    Public Function CR_LoginOperador(ByVal pConexLoginAtivo As TD_ConexLoginAtivo) As CRPerfil

        CR_LoginOperador = fCR_LoginOperador(pConexLoginAtivo)

    End Function

    ''' <summary>
    ''' Works against the shared active-login record from oLgnSvr. An empty UsrID starts a fresh
    ''' login with the default user and then records the session there. Otherwise the recorded
    ''' session is reused without calling Login, and the profile comes from the database or, for
    ''' level 0 or below, from the local supervisor values.
    ''' </summary>
    Private Function fCR_LoginOperador(ByVal pConexLoginAtivo As TD_ConexLoginAtivo) As CRPerfil

        On Error GoTo CR_Erro
        Dim lRet As Short
        Dim oPerfil As New CRPerfil

        If Not fMakeConexao() Then GoTo sair_ValidaLogin
        If mCon Is Nothing Then
            lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: LoginOperador", 1)
            GoTo sair_ValidaLogin
        End If

        oLGN = New o77Login

        oLgnAtivo = oLgnSvr.GetLoginAtivo

        ' IsNothing on this boxed structure is always False, so only the UserID test decides
        ' whether the caller's session overrides the recorded one.
        If Not IsNothing(pConexLoginAtivo) Then
            If Not IsNothing(pConexLoginAtivo.UserID) Then
                oLgnAtivo.UsrID = pConexLoginAtivo.UserID
                oLgnAtivo.UsrNivel = pConexLoginAtivo.UsrNivel
                oLgnAtivo.NroEstacao = pConexLoginAtivo.NroEstacao
                oLgnAtivo.CodEmpresa = pConexLoginAtivo.CodEmpresa
            End If
        End If

        oPerfil.CR_SysAdmin = False

        ' An unset UsrID (Nothing) also equals "" here, so it starts a new login.
        If oLgnAtivo.UsrID = "" Then

            'começamos agora o login

            oLGN.Conexao = mCon
            oLGN.TipoBD = mTipoBD
            oLGN.UserId = mDefUserID
            oLGN.UsrSenha = ""
            oLGN.Gerenciador = False
            oLGN.FixaUsuario = False
            oLGN.NroModulo = mNroModulo
            oLGN.NomeEstacao = mNomeEstacao
            oLGN.Login()

            If oLGN.Retorno <> 0 Then
                GoTo falha_ValidaLogin
            End If

            With oLGN
                oPerfil.CR_UserID = .UserId
                .NroModulo = mNroModulo
                oPerfil = .LGN_fBuscaPrivPerfil

                If oPerfil Is Nothing Then
                    GoTo falha_ValidaLogin
                End If
            End With

            ' The station number is resolved from mNomeEstacao. A result of -1 fails the login
            ' even after Login and the profile lookup succeeded.
            mNroEstacao = oLGN.LGN_fGetIDEstacao(mNomeEstacao)


            If mNroEstacao = -1 Then
                GoTo falha_ValidaLogin
            End If
            mPrimeiroLogin = True

            'nova sessão deve ter seu usr_id e nro_estacao com login_ativo
            oLgnAtivo.CodEmpresa = ""
            oLgnAtivo.NroEstacao = mNroEstacao
            oLgnAtivo.UsrID = oPerfil.CR_UserID
            oLgnAtivo.UsrNivel = oPerfil.CR_UserNivel
        Else
            'temos uma sessão gravada no oLgnAtivo que será usada
            mPrimeiroLogin = False
            mNroEstacao = oLgnAtivo.NroEstacao
            mUsrID = oLgnAtivo.UsrID
            mUsrNivel = oLgnAtivo.UsrNivel
            mCodEmpresa = oLgnAtivo.CodEmpresa

            oLGN.Conexao = mCon
            oLGN.TipoBD = mTipoBD
            oLGN.Gerenciador = False
            oLGN.UserId = mUsrID
            oLGN.NroModulo = mNroModulo

            oPerfil.CR_SysAdmin = False
            oPerfil.CR_UserID = mUsrID
            ' Only users whose level is above 0 get their privileges from the database. Level 0 or
            ' below is treated like SysAdmin, with "1111".
            If mUsrNivel > 0 Then
                oLGN.NroModulo = mNroModulo
                oPerfil = oLGN.LGN_fBuscaPrivPerfil
                If oPerfil Is Nothing Then
                    GoTo falha_ValidaLogin
                Else
                    GoTo sair_ValidaLogin
                End If
            Else
                'é um supervisor - idêntico ao sysadmin
                oPerfil.CR_UserNivel = 0
                oPerfil.CR_UserNomeNivel = "Supervisor"
                oPerfil.CR_UserPrivilegioNivel = "1111"
            End If
        End If
sair_ValidaLogin:

        fCR_LoginOperador = oPerfil
        Exit Function

CR_Erro:
        ' An error whose description is "HUMANUS" is reported without its description text and
        ' with 1 as the last argument. Other errors keep their text and pass 0.
        If Err.Description = "HUMANUS" Then
            lRet = oErr.CR_ExibeErros(Err.Number, "", 16, "LoginConecta", 1)
        Else
            lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "LoginConecta", 0)
        End If
        oPerfil.CR_UserID = ""
        Resume sair_ValidaLogin
        Resume
' Failure keeps the profile object but blanks its user id. Callers of CR_LoginOperador must
' therefore test for an empty CR_UserID, not only for Nothing.
falha_ValidaLogin:
        If Not oPerfil Is Nothing Then oPerfil.CR_UserID = ""
        GoTo sair_ValidaLogin
    End Function

    Public Function CR_LoginGerenciador() As CRPerfil

        ' Declared without New, so every exit before the station lookup returns Nothing.
        Dim oPerfil As CRPerfil

        On Error GoTo CR_Erro

        Dim lRet As Short

        If fMakeConexao() Then
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: LoginGerenciador", 1)
                Exit Function
            End If


            oLGN = New o77Login
            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD
                .UserId = mDefUserID
                .UsrSenha = ""
                .Gerenciador = True
                .FixaUsuario = False
                .NroModulo = mNroModulo
                .NomeEstacao = mNomeEstacao

                .LoginSysAdm()

                If .Retorno <> 0 Then
                    GoTo sair_li
                End If

                mNroEstacao = .LGN_fGetIDEstacao(mNomeEstacao)
                If mNroEstacao = -1 Then
                    GoTo sair_li
                End If

                oPerfil = New CRPerfil
                oPerfil.CR_UserID = .UserId
                ' SysAdmin sessions get the local "1111" profile. All other users get their
                ' privileges through LGN_fBuscaPrivPerfil for mNroModulo.
                oPerfil.CR_SysAdmin = .SysAdmin
                If oPerfil.CR_SysAdmin = False Then
                    .NroModulo = mNroModulo
                    oPerfil = .LGN_fBuscaPrivPerfil
                Else
                    oPerfil.CR_UserNivel = 0
                    oPerfil.CR_UserNomeNivel = "SysAdmin"
                    oPerfil.CR_UserPrivilegioNivel = "1111"
                End If

            End With
        End If
sair_LoginMgr:
        CR_LoginGerenciador = oPerfil
        Exit Function
CR_Erro:
        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login do SysAdmin", 0)
        If Not oPerfil Is Nothing Then oPerfil.CR_UserID = ""
        Resume sair_LoginMgr

' On a failed login or station lookup, the connection is closed only when this class opened it.
' State is read as a Boolean, so any non-zero state counts as open.
sair_li:
        If Not mRecebeuConexaoAtiva Then
            If mCon.State Then
                mCon.Close()
                mConectado = False
            End If
        End If
        GoTo sair_LoginMgr
    End Function

    ''' <summary>
    ''' Returns True and shows 285 when the EMPRESA query yields no rows. It returns False when rows
    ''' exist, when the connection fails, or when the query raises an error.
    ''' </summary>
    Private Function fCadastroVazio() As Boolean

        On Error GoTo fCadastroVazio_Err

        Dim lRet As Short
        If Not fMakeConexao() Then Exit Function
        Dim lseSelect As String
        Dim rec As Recordset
        lseSelect = "SELECT * FROM EMPRESA "
        rec = mCon.Execute(lseSelect, , 0)

        fCadastroVazio = True
        If rec.EOF Then
            lRet = oErr.CR_ExibeErros(285, "", 16, "Cadastro de Empresas", 1)

            Exit Function
        End If
        fCadastroVazio = False
fCadastroVazio_Exit:
        Exit Function

fCadastroVazio_Err:

        lRet = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Cadastro de Empresas", 0)
        Resume fCadastroVazio_Exit
    End Function

    ''' <summary>
    ''' Called from New, so the VB6 support library is set up before any member is used.
    ''' </summary>
    Private Sub Class_Initialize_VB6()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()

    End Sub
    Private Sub Class_Terminate_VB6()

        ' Errors are ignored while the shared oLgnSvr, oLGN and oErr references are cleared.
        On Error Resume Next
        oLgnSvr = Nothing
        oLGN = Nothing
        oErr = Nothing
    End Sub

    ''' <summary>
    ''' Fetches the profile for pUserName and writes it into the shared active-login record. Any
    ''' error returns Nothing without a message.
    ''' </summary>
    Public Function CR_BuscaPrivPerfil(ByVal pUserName As String) As CRPerfil

        On Error GoTo CR_Erro
        Dim lRet As Short
        Dim oPerfil As New CRPerfil

        If fMakeConexao() Then
            If mCon Is Nothing Then
                lRet = oErr.CR_ExibeErros(1005, "", 16, "LgnMgr: BuscaPrivPerfil", 1)
                GoTo sair_LoginMgr
            End If

            oLGN = New o77Login
            oLgnAtivo = oLgnSvr.GetLoginAtivo

            With oLGN
                .Conexao = mCon
                .TipoBD = mTipoBD
                .UserId = pUserName
                oPerfil = .LGN_fBuscaPrivPerfil
                With oLgnAtivo
                    .CodEmpresa = ""
                    ' The record first receives the previous mNroEstacao. Only if that is 0 is it
                    ' replaced by the number looked up next. For example, on a first call
                    ' mNroEstacao is 0, so the looked-up number is stored.
                    .NroEstacao = mNroEstacao
                    .UsrID = oPerfil.CR_UserID
                    .UsrNivel = oPerfil.CR_UserNivel
                End With

                mNroEstacao = .LGN_fGetIDEstacao(mNomeEstacao)
                If oLgnAtivo.NroEstacao = 0 Then
                    oLgnAtivo.NroEstacao = mNroEstacao
                End If

            End With
        End If
sair_LoginMgr:
        CR_BuscaPrivPerfil = oPerfil
        Exit Function
CR_Erro:
        oPerfil = Nothing
        Resume sair_LoginMgr
    End Function
    Public Sub New()
        MyBase.New()
        Class_Initialize_VB6()
    End Sub
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Closes only a connection this class opened itself (mConectado set and not
        ' caller-supplied). A connection passed in open through CR_BDConexao is left to the
        ' caller.
        If disposing AndAlso mConectado AndAlso Not mRecebeuConexaoAtiva Then mCon.Close()
    End Sub
    ''' <summary>
    ''' This is the gate called by every connected method. It returns True immediately once
    ''' connected. It fails with a recorded code when the connection string is empty (-1001) or the
    ''' database class is -1 (-1002). Otherwise it opens mCon if it is not already open.
    ''' </summary>
    Private Function fMakeConexao() As Boolean
        On Error GoTo Err_Protect

        fMakeConexao = False

        'Se já estiver conectado, não faz nada
        If mConectado Then
            fMakeConexao = True
            Exit Function
        End If

        If mConectString = "" Then
            mCodErro = -1001
            mTipoErro = 2
            mMsgErro = "Falta string de conexão!"
            Exit Function
        End If

        If mTipoBD = -1 Then
            mCodErro = -1002
            mTipoErro = 2
            mMsgErro = "Falta classe do banco de dados!"
            Exit Function
        End If

        With mCon
            ' State 1 means already open, so a connection opened elsewhere is not reopened.
            If .State <> 1 Then
                ' The timeout is in seconds and applies to the Open below. Cursor location must be
                ' chosen before Open to affect this connection.
                .ConnectionTimeout = 300
                If mTipoBD = 2 Then
                    .CursorLocation = CursorLocationEnum.adUseServer
                Else
                    .CursorLocation = CursorLocationEnum.adUseClient
                End If
                .Open(mConectString, "", "", -1)
            End If
        End With

        ' For class 1 this runs an Oracle session statement that fixes the date format to
        ' day/month/year. It runs each time fMakeConexao establishes the connection.
        If mTipoBD = 1 Then mCon.Execute("ALTER SESSION SET NLS_DATE_FORMAT='DD/MM/YYYY'")

        mConectado = True
        fMakeConexao = True

sair_MakeConexao:
        Exit Function

Err_Protect:
        ' On failure the error is recorded and False is returned. mConectado stays False, so the
        ' next call tries to connect again.
        mCodErro = Err.Number()
        mMsgErro = Err.Description()
        mTipoErro = 0
        Resume sair_MakeConexao
    End Function

End Class
