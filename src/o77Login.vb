Option Strict Off
Option Explicit On

Imports VBLibrary

Friend Class o77Login
	''' <summary>
	''' Connection that every query in the class runs on. Each method calls Execute on it directly,
	''' so it has to be open before any lookup or login method is called. Replacing it through
	''' Conexao redirects all of them.
	''' </summary>
	Private mlocBDADO As New ADODB.Connection 'Banco de dados Temporario
	Private mlocUsrID As String = "" ' Código do usuario
	Private mlocTipoBanco As Short 'tipo do banco, SQL Anywhere, SQL Server, ORACLE, etc
	Private mlocUsrSenha As String = "" 'Senha do usuário
	''' <summary>
	''' Stored encrypted password. LGN_fBuscaUsuario or LGN_fBuscaSysAdmin loads it. The login
	''' routines compare the encrypted typed password against it, and the change-password paths pass
	''' its current content to LGN_fTrocaSenha.
	''' </summary>
	Private mlocUsrSenhaEnc As String = "" 'Senha do usuário encriptada ou do sistema
	Private mlocUsrNivel As Short 'Nivel do usuário ( 0=Supervisor, 1=Operador)
	Private mlocUsrPriv As String = "" 'Privilégio de espera '1111' ( Incluir, Excluir, Consultar, Alterar)
	Private mlocUsrNomeNivel As String = "" ' Nome do nível/perfil que o usuário faz parte
	Private mlocUsrPrivNivel As String = "" ' Privilégios do nível/perfil que o usuário faz parte
	Private mlocStrConect As String = "" ' String de conexão do banco de dados
	Private mlocLgnConect As String = ""
	Private mlocLoginOK As Boolean 'Flag que indica que o login foi aceito pelo usuário
	''' <summary>
	''' Set at the end of Login and LoginSysAdm from the final code: 0 success, 2 cancelled, 3
	''' attempts exhausted, 4 password save failed, 5 idle limit exceeded, 6 restricted hour, -1
	''' error.
	''' </summary>
	Private mlocRetorno As Short 'Código de retorno 0: ok, diferente = erro
	Private mlocODBCUsrId As String = "" 'Usuario ID
	Private mlocODBCUsrPwd As String = "" 'Usuario Senha
	''' <summary>
	''' Workstation name written into the access columns by the GravaAcessoAtual methods and into
	''' every audit trail row.
	''' </summary>
	Private mlocNomeWS As String = "" ' Nome da estaçção de trabalho
	Private mlocSysAdmin As Boolean ' Indica se é sysadmin ou não
	Private mlocHabSysAdmin As Boolean ' Habilita o user sys administrator nos parametros de conexao
	Private mlocGerenciador As Boolean ' Indica que é gerado para gerenciador
	Private mlocFixaUsuario As Boolean 'Indica que usuário já esta fixado. Em sistemas de gerenciamento
	''' <summary>
	''' Module number. It is stored in each trail row, limits the profile query in
	''' LGN_fBuscaPrivPerfil when nonzero, and decides which user type LGN_fBuscaUsuario accepts (9
	''' or 21 versus others).
	''' </summary>
	Private mlocNroModulo As Short 'Numero do módulo de login. O módulo é da tabela SIS_OPCAO_MODULO
	''' <summary>
	''' Only the value 1 has an effect: LoginSysAdm then starts with mlocHabSysAdmin False instead
	''' of True.
	''' </summary>
	Private mlocLoginGerInternoOper As Short 'Identifica se é um login para uso de gerenciador interno
	
	
	
	Public Sub New()
		MyBase.New()
	End Sub
	''' <summary>
	''' Records a successful login in SIS_USUARIO. It moves the current date, time, station and
	''' failed-attempt count into the "Ant" columns, then stamps today, now, mlocNomeWS and zero
	''' attempts as current. Returns False when the user row is absent or a step fails.
	''' </summary>
	Friend Function LGN_fGravaAcessoAtual(ByVal pUsrID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		Dim lDataAnterior As String = ""
		Dim lHoraAnterior As String = ""
		Dim lEstacaoAnterior As String = ""
		Dim lTentativasAnterior As Short
		' Stage marker read by the error handler: 1 while the first probe query runs, 2 while the
		' UPDATE executes, 0 otherwise.
		Dim lSQL As Short = 1
		Dim lRetorno As Short
		
		LGN_fGravaAcessoAtual = False
		
		' Probe query whose result is never read. If it raises an error while lSQL is still 1, the
		' handler returns True and skips the whole update, so a failing column lookup does not
		' block the login.
		lQry = "SELECT U.SenhaValidadeMinima FROM SIS_USUARIO U" & " WHERE U.Codigo = $[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtual", 0)
				GoTo Final
			End If
		End With
		
		' From here on an error is reported and the method returns False instead of being treated
		' as success.
		lSQL = 0
		
		' Salva informações anteriores
		lQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE U.Codigo = $[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtual", 0)
				GoTo Final
			End If
		End With
		
		' With no matching row nothing is written and the result stays False.
		If Not lRc.EOF Then
			' Null columns become "" or 0 so that the string concatenation below never sees a
			' Null.
			If VB6VariantMethods.IsNull6(lRc.Fields("DataAcessoAtu").Value) Then
				lDataAnterior = ""
			Else
				lDataAnterior = lRc.Fields("DataAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("HoraAcessoAtu").Value) Then
				lHoraAnterior = ""
			Else
				lHoraAnterior = lRc.Fields("HoraAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("EstacaoAcessoAtu").Value) Then
				lEstacaoAnterior = ""
			Else
				lEstacaoAnterior = lRc.Fields("EstacaoAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("TentativasSemSucessoAtu").Value) Then
				lTentativasAnterior = 0
			Else
				lTentativasAnterior = lRc.Fields("TentativasSemSucessoAtu").Value
			End If
			
			' Builds one UPDATE that first copies the old current values into the previous-access
			' columns. The $[...], @ and % markers are not plain SQL; CR_Traduz rewrites the query
			' into CR_SQLGerado for the configured database.
			lQry = "UPDATE SIS_USUARIO "
			lQry = lQry & "SET DataAcessoAnt=@" & lDataAnterior
			lQry = lQry & ",HoraAcessoAnt=$[" & lHoraAnterior
			lQry = lQry & "],EstacaoAcessoAnt=$[" & lEstacaoAnterior
			lQry = lQry & "],TentativasSemSucessoAnt=%" & CStr(lTentativasAnterior)
			
			' salva as informações atuais
			lQry = lQry & ",DataAcessoAtu=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
			' The date goes out as dd/mm/yyyy and the time as hh:mm:ss text. Any new date column
			' must use the same format string to stay consistent with the other writers in this
			' class.
			lQry = lQry & ",HoraAcessoAtu=$[" & VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)
			lQry = lQry & "],EstacaoAcessoAtu=$[" & mlocNomeWS
			' A successful login resets the failed-attempt counter that
			' LGN_fGravaTentativasInvalidas increments.
			lQry = lQry & "],TentativasSemSucessoAtu=%0"
			lQry = lQry & " WHERE Codigo=$[" & UCase(pUsrID) & "]"
			With oSql
				If .CR_Traduz(lQry, False) Then
					' Setting 2 only around the Execute lets the handler append the generated SQL
					' to the error message for this statement alone.
					lSQL = 2
					mlocBDADO.Execute(.CR_SQLGerado)
					lSQL = 0
				Else
					lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtual", 0)
					GoTo Final
				End If
			End With
			LGN_fGravaAcessoAtual = True
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		
		' A failure during the probe query counts as success and leaves the access columns
		' untouched.
		If lSQL = 1 Then
			LGN_fGravaAcessoAtual = True
			Resume Final
		End If
		
		If lSQL = 2 Then
			lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description & "Sql: " & oSql.CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtual", 0)
		Else
			lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: LGN_fGravaAcessoAtual", 0)
		End If
		LGN_fGravaAcessoAtual = False
		Resume Final
	End Function
	''' <summary>
	''' Same access bookkeeping as LGN_fGravaAcessoAtual, applied to the SIS_ADMIN row keyed by
	''' UserID. It has no probe step, so every error is reported and returns False.
	''' </summary>
	Friend Function LGN_fGravaAcessoAtualSysAdmin(ByVal pUsrID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		Dim lDataAnterior As String = ""
		Dim lHoraAnterior As String = ""
		Dim lEstacaoAnterior As String = ""
		Dim lTentativasAnterior As Short
		Dim lRetorno As Short
		
		LGN_fGravaAcessoAtualSysAdmin = False
		
		' Salva informações anteriores
		lQry = "SELECT U.* FROM SIS_ADMIN U" & " WHERE U.UserID = $[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtualSysAdmin", 0)
				GoTo Final
			End If
		End With
		
		' The empty Then branch means that a missing admin row writes nothing and returns False.
		If lRc.EOF Then
		Else
			If VB6VariantMethods.IsNull6(lRc.Fields("DataAcessoAtu").Value) Then
				lDataAnterior = ""
			Else
				lDataAnterior = lRc.Fields("DataAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("HoraAcessoAtu").Value) Then
				lHoraAnterior = ""
			Else
				lHoraAnterior = lRc.Fields("HoraAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("EstacaoAcessoAtu").Value) Then
				lEstacaoAnterior = ""
			Else
				lEstacaoAnterior = lRc.Fields("EstacaoAcessoAtu").Value
			End If
			
			If VB6VariantMethods.IsNull6(lRc.Fields("TentativasSemSucessoAtu").Value) Then
				lTentativasAnterior = 0
			Else
				lTentativasAnterior = lRc.Fields("TentativasSemSucessoAtu").Value
			End If
			
			' Shifts the current access data to the "Ant" columns and stamps the new values,
			' mirroring the user-table version.
			lQry = "UPDATE SIS_ADMIN "
			lQry = lQry & "SET DataAcessoAnt=@" & lDataAnterior
			lQry = lQry & ",HoraAcessoAnt=$[" & lHoraAnterior
			lQry = lQry & "],EstacaoAcessoAnt=$[" & lEstacaoAnterior
			lQry = lQry & "],TentativasSemSucessoAnt=%" & CStr(lTentativasAnterior)
			
			' salva as informações atuais
			lQry = lQry & ",DataAcessoAtu=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
			lQry = lQry & ",HoraAcessoAtu=$[" & VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)
			lQry = lQry & "],EstacaoAcessoAtu=$[" & mlocNomeWS
			lQry = lQry & "],TentativasSemSucessoAtu=%0"
			lQry = lQry & " WHERE UserID=$[" & UCase(pUsrID) & "]"
			With oSql
				If .CR_Traduz(lQry, False) Then
					mlocBDADO.Execute(.CR_SQLGerado)
				Else
					lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: LGN_fGravaAcessoAtualSysAdmin", 0)
					GoTo Final
				End If
			End With
			LGN_fGravaAcessoAtualSysAdmin = True
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: LGN_fGravaAcessoAtualSysAdmin", 0)
		LGN_fGravaAcessoAtualSysAdmin = False
		Resume Final
		Resume
	End Function
	''' <summary>
	''' Adds one to TentativasSemSucessoAtu of the SIS_USUARIO row. Login calls it only when module
	''' option 9/9 is "1". Returns False if the user is not found or the update fails.
	''' </summary>
	Friend Function LGN_fGravaTentativasInvalidas(ByVal pUsrID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		Dim lTentativasAnterior As Short
		Dim lRetorno As Short
		LGN_fGravaTentativasInvalidas = False
		
		' Salva informações anteriores
		lQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE U.Codigo = $[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: GravaTentativasInválidas", 0)
				GoTo Final
			End If
		End With
		
		If Not lRc.EOF Then
			If VB6VariantMethods.IsNull6(lRc.Fields("TentativasSemSucessoAtu").Value) Then
				lTentativasAnterior = 0
			Else
				lTentativasAnterior = lRc.Fields("TentativasSemSucessoAtu").Value
			End If
			
			' Null is read as 0, so a first failure stores 1, and a stored 2 becomes 3.
			lTentativasAnterior = lTentativasAnterior + 1
			lQry = "UPDATE SIS_USUARIO "
			
			' salva as informações atuais
			lQry = lQry & " SET TentativasSemSucessoAtu=%" & CStr(lTentativasAnterior)
			lQry = lQry & " WHERE Codigo=$[" & UCase(pUsrID) & "]"
			With oSql
				If .CR_Traduz(lQry, False) Then
					mlocBDADO.Execute(.CR_SQLGerado)
				Else
					lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: GravaTentativasInválidas", 0)
					GoTo Final
				End If
			End With
			LGN_fGravaTentativasInvalidas = True
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: GravaTentativasInválidas", 0)
		LGN_fGravaTentativasInvalidas = False
		Resume Final
	End Function
	''' <summary>
	''' SIS_ADMIN counterpart of LGN_fGravaTentativasInvalidas, keyed by UserID. LoginSysAdm uses it
	''' when the sysadmin password is wrong.
	''' </summary>
	Friend Function LGN_fGravaTentativasInvalidasSysAdmin(ByVal pUsrID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		Dim lTentativasAnterior As Short
		Dim lRetorno As Short
		LGN_fGravaTentativasInvalidasSysAdmin = False
		
		' Salva informações anteriores
		lQry = "SELECT U.* FROM SIS_ADMIN U" & " WHERE U.UserID = $[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: GravaTentativasInválidasSysAdmin", 0)
				GoTo Final
			End If
		End With
		
		If Not lRc.EOF Then
			If VB6VariantMethods.IsNull6(lRc.Fields("TentativasSemSucessoAtu").Value) Then
				lTentativasAnterior = 0
			Else
				lTentativasAnterior = lRc.Fields("TentativasSemSucessoAtu").Value
			End If
			
			' Same increment rule as the user table: Null counts as 0 before adding one.
			lTentativasAnterior = lTentativasAnterior + 1
			lQry = "UPDATE SIS_ADMIN "
			
			' salva as informações atuais
			lQry = lQry & " SET TentativasSemSucessoAtu=%" & CStr(lTentativasAnterior)
			lQry = lQry & " WHERE UserID=$[" & UCase(pUsrID) & "]"
			With oSql
				If .CR_Traduz(lQry, False) Then
					mlocBDADO.Execute(.CR_SQLGerado)
				Else
					lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: GravaTentativasInválidasSysAdmin", 0)
					GoTo Final
				End If
			End With
			LGN_fGravaTentativasInvalidasSysAdmin = True
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: GravaTentativasInválidasSysAdmin", 0)
		LGN_fGravaTentativasInvalidasSysAdmin = False
		Resume Final
	End Function
	Friend Function LGN_fJaPodeTrocarSenha(ByVal pUserID As String) As Boolean
		' Upper-cases the id and delegates, so callers can pass the id in any case.
		LGN_fJaPodeTrocarSenha = LGN_fVerificaPrazoMinimo(UCase(pUserID))
	End Function
	
	''' <summary>
	''' Decides whether the password may be changed yet. A disabled user (Situacao 1) gets message
	''' 1045 and False. A permanent password (SenhaTipoValidade 1) gets True. Otherwise the days
	''' since SenhaDataAlteracao must exceed SenhaValidadeMinima. An unknown user returns False with
	''' no message.
	''' </summary>
	Private Function LGN_fVerificaPrazoMinimo(ByVal pUserID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRestricao As Short
		Dim lRc As ADODB.Recordset
		Dim lRetorno As Short
		LGN_fVerificaPrazoMinimo = False
		
		lQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE U.Codigo = $[" & UCase(pUserID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				'// Erro relacionado ao modulo, perda de conexao ou versao do registro
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: VerificaPrazoMínimo", 0)
				GoTo Final
			End If
		End With
		
		If Not lRc.EOF Then
			If (lRc.Fields("Situacao").Value = 1) Then ' Está desativado
				lRetorno = oErr.CR_ExibeErros(1045, "", 16, "Login: VerificaPrazoMínimo", 1)
				LGN_fVerificaPrazoMinimo = False
			ElseIf (lRc.Fields("SenhaTipoValidade").Value = 1) Then 
				' tem senha permanente
				LGN_fVerificaPrazoMinimo = True
			Else
				' Counts whole days from the last change to today. For example, a change two days
				' ago gives 2.
				lRestricao = CShort(VB6VariantMethods.DateDiff6("d", lRc.Fields("SenhaDataAlteracao").Value, Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
				' A Null or zero minimum disables the rule and allows the change.
				If Not VB6VariantMethods.IsNull6(lRc.Fields("SenhaValidadeMinima").Value) Then
					If lRc.Fields("SenhaValidadeMinima").Value <> 0 Then
						' The comparison is inclusive. With a minimum of 3, a password changed 3
						' days ago is still refused with message 846, and one changed 4 days ago
						' is accepted.
						If lRestricao <= lRc.Fields("SenhaValidadeMinima").Value Then
							LGN_fVerificaPrazoMinimo = False
							lRetorno = oErr.CR_ExibeErros(846, "", 16, "Login: VerificaPrazoMínimo", 1)
						Else
							LGN_fVerificaPrazoMinimo = True
						End If
					Else
						LGN_fVerificaPrazoMinimo = True
					End If
				Else
					LGN_fVerificaPrazoMinimo = True
				End If
			End If
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: VerificaPrazoMínimo", 0)
		LGN_fVerificaPrazoMinimo = False
		Resume Final
	End Function
	
	''' <summary>
	''' Returns True when the current time falls inside a restriction window of any non-supervisor
	''' profile of the user for today's weekday. No rows, or a time outside all windows, gives
	''' False, and so does an error.
	''' </summary>
	Private Function LGN_fVerificaRestrHorario(ByVal pUserID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lDiaSem As Short
		Dim lHorario As String
		Dim lRc As ADODB.Recordset
		Dim lRetorno As Short
		
		lQry = "SELECT PR.* FROM SIS_PERFIL_RESTRICAO PR, SIS_USUARIO_PERFIL UP, SIS_PERFIL P"
		' Weekday number with Sunday as day 1, so Saturday is 7. It must match how
		' SIS_PERFIL_RESTRICAO.DiaSemana is stored.
		lDiaSem = VB6Support.Weekday6(Today, 1)
		lHorario = CStr(TimeOfDay)
		' Keeps the first two characters and characters 4-5 of the time text, so "14:05:30"
		' becomes "1405".
		lHorario = Left(lHorario, 2) & Mid(lHorario, 4, 2)
		LGN_fVerificaRestrHorario = False
		lQry = lQry & " WHERE UP.CodUsuario = $[" & UCase(pUserID) & "]"
		lQry = lQry & " AND UP.CodPerfil = PR.CodPerfil"
		lQry = lQry & " AND UP.CodPerfil = P.Codigo" ' Faz a intersecação com o perfil ativo
		' Profiles whose Supervisor column is 0 are the supervisor profiles in
		' LGN_fBuscaPrivPerfil, so their restrictions never block a login.
		lQry = lQry & " AND P.Supervisor <> %0" ' Ignora os perfis de Supervisor
		
		lQry = lQry & " AND PR.DiaSemana = %" & CStr(lDiaSem)
		lQry = lQry & " ORDER BY PR.InicioRestricao ASC"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: VerificaRestriçãoHorário", 0)
				GoTo Final
			End If
		End With
		
		If lRc.EOF Then
			GoTo Final
		End If
		Do While Not lRc.EOF
			'verifica se está no intervalo de restrição
			If lHorario >= lRc.Fields("InicioRestricao").Value And lHorario <= lRc.Fields("FimRestricao").Value Then
				LGN_fVerificaRestrHorario = True
				Exit Do
			End If
			lRc.MoveNext()
		Loop 
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: VerificaRestriçãoHorário", 0)
		LGN_fVerificaRestrHorario = False
		Resume Final
	End Function
	
	Friend Property UsrSenha() As String
		Set(ByVal Value As String)
			mlocUsrSenha = Value
		End Set
		Get
			UsrSenha = mlocUsrSenha
		End Get
	End Property
	
	Friend WriteOnly Property NomeEstacao() As String
		Set(ByVal Value As String)
			mlocNomeWS = Value
		End Set
	End Property
	
	Public WriteOnly Property LoginGerInternoOper() As Short
		Set(ByVal Value As Short)
			mlocLoginGerInternoOper = Value
		End Set
	End Property
	
	Public Property NroModulo() As Short
		Get
			NroModulo = mlocNroModulo
		End Get
		Set(ByVal Value As Short)
			mlocNroModulo = Value
		End Set
	End Property
	
	''' <summary>
	''' The value is trimmed on the way in, so surrounding spaces never take part in a password
	''' comparison.
	''' </summary>
	Friend Property UsrSenhaEnc() As String
		Set(ByVal Value As String)
			mlocUsrSenhaEnc = Trim(Value)
		End Set
		Get
			UsrSenhaEnc = mlocUsrSenhaEnc
		End Get
	End Property
	
	Friend Property SysAdmin() As Boolean
		Set(ByVal Value As Boolean)
			mlocSysAdmin = Value
		End Set
		Get
			SysAdmin = mlocSysAdmin
		End Get
	End Property
	
	Friend Property HabilitaSysAdmin() As Boolean
		Set(ByVal Value As Boolean)
			mlocHabSysAdmin = Value
		End Set
		Get
			HabilitaSysAdmin = mlocHabSysAdmin
		End Get
	End Property
	
	Friend Property Gerenciador() As Boolean
		Set(ByVal Value As Boolean)
			mlocGerenciador = Value
		End Set
		Get
			Gerenciador = mlocGerenciador
		End Get
	End Property
	
	''' <summary>
	''' Readable everywhere but only settable within the assembly.
	''' </summary>
	Public Property UserId() As String
		Get
			UserId = mlocUsrID
		End Get
		Friend Set(ByVal Value As String)
			' Stored trimmed and upper-cased, so every query built from mlocUsrID uses the
			' upper-case code.
			mlocUsrID = UCase(Trim(Value))
		End Set
	End Property
	
	Friend Property UsrPrivilegios() As String
		Set(ByVal Value As String)
			mlocUsrPriv = Value
		End Set
		Get
			UsrPrivilegios = mlocUsrPriv
		End Get
	End Property
	
	Public Property OdbcUserId() As String
		Get
			OdbcUserId = mlocODBCUsrId
		End Get
		Set(ByVal Value As String)
			mlocODBCUsrId = Value
		End Set
	End Property
	
	Public Property OdbcUserPassword() As String
		Get
			OdbcUserPassword = mlocODBCUsrPwd
		End Get
		Set(ByVal Value As String)
			mlocODBCUsrPwd = Value
		End Set
	End Property
	
	Public Property FixaUsuario() As Boolean
		Get
			FixaUsuario = mlocFixaUsuario
		End Get
		Set(ByVal Value As Boolean)
			mlocFixaUsuario = Value
		End Set
	End Property
	
	''' <summary>
	''' Swaps the connection used by every method of the class; assign it before calling any lookup.
	''' </summary>
	Public Property Conexao() As ADODB.Connection
		Get
			Conexao = mlocBDADO
		End Get
		Set(ByVal Value As ADODB.Connection)
			mlocBDADO = Value
		End Set
	End Property
	
	Friend Property LoginOK() As Boolean
		Set(ByVal Value As Boolean)
			mlocLoginOK = Value
		End Set
		Get
			LoginOK = mlocLoginOK
		End Get
	End Property
	
	Friend ReadOnly Property Retorno() As Short
		Get
			Retorno = mlocRetorno
		End Get
	End Property
	
	''' <summary>
	''' Also sets oSql.CR_DBClasse, which CR_Traduz uses when it generates SQL. Set it before the
	''' first translated query.
	''' </summary>
	Public Property TipoBD() As Short
		Get
			TipoBD = mlocTipoBanco
		End Get
		Set(ByVal Value As Short)
			mlocTipoBanco = Value
			oSql.CR_DBClasse = mlocTipoBanco
		End Set
	End Property
	
	''' <summary>
	''' Only LGN_fBuscaSysAdmin assigns this: 0 on success, -1 on error.
	''' </summary>
	Public ReadOnly Property UsrNivel() As Short
		Get
			UsrNivel = mlocUsrNivel
		End Get
	End Property
	
	''' <summary>
	''' Pulls the UID= and PWD= values out of an ODBC connection string into the OdbcUserId and
	''' OdbcUserPassword fields. Returns False only for a blank string or an error. A key that is
	''' not present leaves its field unchanged.
	''' </summary>
	Public Function LGN_fGetUsrPwd(ByVal pConectStr As String) As Boolean
		On Error GoTo TrataErro
		Dim lPosIni As Short
		Dim lPosFim As Short
		
		If Trim(pConectStr) = "" Then
			LGN_fGetUsrPwd = False
			Exit Function
		End If
		
		' The match is case-sensitive, so "uid=" is not found.
		lPosIni = InStr(pConectStr, "UID=")
		If lPosIni > 0 Then
			' The value starts right after the four characters of "UID=".
			lPosIni = lPosIni + 4
			lPosFim = InStr(lPosIni, pConectStr, ";")
			' With no closing ";" the value runs to the end of the string. For "UID=abc" the start
			' is 5 and the end is 8, which gives Mid(…, 5, 3) = "abc".
			If lPosFim = 0 Then lPosFim = VB6Methods.Len6(pConectStr) + 1
			mlocODBCUsrId = Mid(pConectStr, lPosIni, lPosFim - lPosIni)
		End If
		
		lPosIni = InStr(pConectStr, "PWD=")
		If lPosIni > 0 Then
			lPosIni = lPosIni + 4
			lPosFim = InStr(lPosIni, pConectStr, ";")
			' Same rule for the password: without a trailing ";" the rest of the string is taken.
			If lPosFim = 0 Then
				mlocODBCUsrPwd = Mid(pConectStr, lPosIni)
			Else
				mlocODBCUsrPwd = Mid(pConectStr, lPosIni, lPosFim - lPosIni)
			End If
		End If
		
		LGN_fGetUsrPwd = True
		Exit Function
TrataErro: 
		LGN_fGetUsrPwd = False
	End Function
	
	''' <summary>
	''' Builds a CRPerfil for mlocUsrID. Any profile with Supervisor = 0 makes the user a supervisor
	''' with "1111". Otherwise the four privilege flags are OR-ed across the user's profiles,
	''' limited to this module when mlocNroModulo is nonzero, and the result is named "Operador". On
	''' error it returns Nothing.
	''' </summary>
	Friend Function LGN_fBuscaPrivPerfil() As CRPerfil
		On Error GoTo TrataErro
		Dim oPerfil As New CRPerfil
		Dim lQry As String
		Dim lRcPrv As New ADODB.RecordsetClass
		Dim lPriv(4) As String
		Dim lPrivPerfil As String = ""
		Dim lIndice As Short
		Dim lRetorno As Short
		
		' Cria Objeto de perfil com retorno vazio
		
		With oPerfil
			' Defaults to level 1. The loop below lowers it to 0 for a supervisor profile or
			' raises it to 2 when a profile has Supervisor = 2.
			.CR_UserNivel = 1
			.CR_UserID = UCase(mlocUsrID)
		End With
		
		' All four flags start denied; a flag only turns on when some profile grants it.
		lPriv(1) = "0"
		lPriv(2) = "0"
		lPriv(3) = "0"
		lPriv(4) = "0"
		
		'Verifica se usuário é SuperUsuario ou tem algum perfil de Supervisão
		lQry = "SELECT P.* FROM SIS_USUARIO_PERFIL UP, SIS_PERFIL P"
		lQry = lQry & " WHERE UP.CodPerfil = P.Codigo"
		lQry = lQry & " AND UP.CodUsuario=$[" & UCase(mlocUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRcPrv = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: BuscaPrivPerfil", 0)
				GoTo Final
			End If
		End With
		' The first supervisor profile ends the scan. Level 2 can still be overwritten by 0 if a
		' supervisor profile appears later.
		Do While Not lRcPrv.EOF
			If lRcPrv.Fields.Item("Supervisor").Value = 0 Then
				oPerfil.CR_UserNivel = 0
				oPerfil.CR_UserPrivilegioNivel = "1111"
				oPerfil.CR_UserNomeNivel = "Supervisor"
				Exit Do
			Else
				If lRcPrv.Fields.Item("Supervisor").Value = 2 Then ' Super Gerenciador
					oPerfil.CR_UserNivel = 2
				End If
			End If
			lRcPrv.MoveNext()
		Loop 
		
		' A supervisor needs no privilege merge and returns with "1111".
		If oPerfil.CR_UserNivel = 0 Then ' supervisor
			GoTo Final
		End If
		
		lQry = "SELECT P.* FROM SIS_USUARIO_PERFIL UP, SIS_PERFIL P, SIS_PERFIL_MODULO PM"
		lQry = lQry & " WHERE UP.CodPerfil = P.Codigo"
		lQry = lQry & " and UP.CodPerfil = PM.CodPerfil"
		lQry = lQry & " AND UP.CodUsuario=$[" & UCase(mlocUsrID) & "]"
		' A module number of 0 means no module filter, so the profiles of every module are merged.
		If mlocNroModulo Then
			lQry = lQry & " AND PM.NroModulo=%" & CStr(mlocNroModulo)
		End If
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRcPrv = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: BuscaPrivPerfil", 0)
				GoTo Final
			End If
		End With
		
		' Monta as privilégios em cima dos perfis do usuário
		Do While Not lRcPrv.EOF
			
			lPrivPerfil = lRcPrv.Fields.Item("Privilegios").Value
			
			' Bitwise OR by position. Profiles with "1000" and "0110" merge to "1110". A
			' Privilegios text shorter than four characters simply contributes nothing for the
			' missing positions.
			For lIndice = 1 To 4 ' privilégios: incluir, consultar, alterar e excluir
				
				If Mid(lPrivPerfil, lIndice, 1) = "1" Then
					lPriv(lIndice) = "1"
				End If
			Next lIndice
			lRcPrv.MoveNext()
		Loop 
		With oPerfil
			.CR_UserNomeNivel = "Operador"
			.CR_UserPrivilegioNivel = lPriv(1) & lPriv(2) & lPriv(3) & lPriv(4)
		End With
		
Final: 
		' Closes the recordset only when it is open, because it can still be the unopened instance
		' from the declaration.
		If (Not lRcPrv Is Nothing) Then
			If lRcPrv.State = 1 Then ' Esta aberto
				lRcPrv.Close()
			End If
		End If
		lRcPrv = Nothing
		LGN_fBuscaPrivPerfil = oPerfil
		Exit Function
TrataErro: 
		' A failure yields Nothing, so callers must check the result before using it.
		oPerfil = Nothing
		Resume Final
	End Function
	
	''' <summary>
	''' Validates a user code before the password check and returns a status. 1 means SIS_USUARIO
	''' has no rows at all. 2 means the code is not found for this module's user type. -1 means
	''' disabled or an error. 5 means idle too long, 6 a restricted hour, 3 a change is required at
	''' this access, 4 an expired password, and 0 OK. For 0, 3 and 4 it loads the stored password
	''' into mlocUsrSenhaEnc.
	''' </summary>
	Friend Function LGN_fBuscaUsuario(ByVal pUsrCod As String) As Short
		On Error GoTo TrataErro
		Dim lQry As String = ""
		Dim lCmpQry As String = ""
		Dim lRc As ADODB.Recordset
		Dim lTpUserSistema As Short
		Dim lTempo As Short
		Dim lRestrHorario As Short
		Dim lValor As String = ""
		Dim lRetorno As Short
		
		
		' Tipo de usuários do sistema
		If LGN_fGetOpcaoModulo(9, 3, lValor) Then
			If lValor = "1" Then
				lTpUserSistema = 1
			Else
				lTpUserSistema = 0
			End If
		End If
		
		lTempo = 0
		' Tempo que o usuário pode ficar sem uso - log
		If LGN_fGetOpcaoModulo(9, 7, lValor) Then
			If Not Trim(lValor) = "" Then
				If VB6Methods.IsNumeric6(Trim(lValor)) Then
					lTempo = CShort(Val(Trim(lValor)))
				End If
			End If
		End If
		
		' Verificar restrição de horário
		If LGN_fGetOpcaoModulo(9, 10, lValor) Then
			If lValor = "1" Then
				lRestrHorario = 1
			Else
				lRestrHorario = 0
			End If
		End If
		
		' This first query has no WHERE clause. It only tests whether the user table has any row,
		' which separates code 1 from code 2.
		lQry = "SELECT U.Codigo FROM SIS_USUARIO U"
		' primeiro verifica somente o perfil de ODMA- Mensagens
		If lTpUserSistema = 1 Then
			' Modules 9 and 21 accept only users with TipoUsuario 1. All other modules accept only
			' the rest, including a Null TipoUsuario.
			If mlocNroModulo = 9 Or mlocNroModulo = 21 Then
				lCmpQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE U.TipoUsuario = %1" & " AND U.Codigo = $[" & UCase(pUsrCod) & "]"
			Else
				lCmpQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE (U.TipoUsuario Is Null OR U.TipoUsuario <> %1)" & " AND U.Codigo = $[" & UCase(pUsrCod) & "]"
			End If
		Else
			lCmpQry = "SELECT U.* FROM SIS_USUARIO U" & " WHERE U.Codigo = $[" & UCase(pUsrCod) & "]"
		End If
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: BuscaUsuario", 0)
				GoTo Final
			End If
		End With
		If lRc.EOF Then
			LGN_fBuscaUsuario = 1
		Else
			
			With oSql
				If .CR_Traduz(lCmpQry, False) Then
					lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
				Else
					lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: BuscaUsuario", 0)
					GoTo Final
				End If
			End With
			If lRc.EOF Then
				LGN_fBuscaUsuario = 2
			ElseIf lRc.Fields("Situacao").Value = 1 Then 'Usuario desativado
				' Message 1045 is shown and the attempt goes to the trail. The -1 result makes
				' Login end without counting a retry.
				lRetorno = oErr.CR_ExibeErros(1045, "", 16, "Login: BuscaUsuario", 1)
				LGN_sGravaTrilha(pUsrCod, "Tentativa de Acesso sem sucesso (Usuário Desativado) - Usuário Informado: " & pUsrCod)
				LGN_fBuscaUsuario = -1
			ElseIf lRc.Fields("SenhaTipoValidade").Value = 1 Then 
				
				' senha permanente
				
				mlocUsrSenhaEnc = "" & lRc.Fields("Senha").Value
				' A permanent password skips the idle, hour, forced-change and expiry checks that
				' follow, so their order matters.
				LGN_fBuscaUsuario = 0
			ElseIf lTempo <> 0 AndAlso Not VB6VariantMethods.IsNull6(lRc.Fields("DataAcessoAtu").Value) AndAlso CShort(VB6VariantMethods.DateDiff6("d", lRc.Fields("DataAcessoAtu").Value, Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > lTempo Then 
				' Idle check: with a limit of 30 and a last access 31 days ago, 31 > 30 gives 5. A
				' user who never accessed (Null date) is not affected.
				LGN_fBuscaUsuario = 5
			ElseIf lRestrHorario = 1 AndAlso LGN_fVerificaRestrHorario(pUsrCod) Then 
				' Only reached when the restriction option is on. The restriction query then runs
				' for the same code.
				LGN_fBuscaUsuario = 6
			ElseIf lRc.Fields("SenhaTrocaProxAcesso").Value = 1 Then 
				' for a primeira vez solicita a troca da senha
				mlocUsrSenhaEnc = "" & lRc.Fields("Senha").Value
				' Forced change takes priority over the expiry check below.
				LGN_fBuscaUsuario = 3
				
			ElseIf CShort(VB6VariantMethods.DateDiff6("d", lRc.Fields("SenhaDataAlteracao").Value, Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > lRc.Fields("SenhaPrazoValidade").Value Then 
				' Expiry: with SenhaPrazoValidade 90 and the last change 91 days ago, the result
				' is 4. On exactly 90 days the password is still valid.
				mlocUsrSenhaEnc = "" & lRc.Fields("Senha").Value
				LGN_fBuscaUsuario = 4
			Else
				mlocUsrSenhaEnc = "" & lRc.Fields("Senha").Value
				LGN_fBuscaUsuario = 0
			End If
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: BuscaUsuario", 0)
		LGN_fBuscaUsuario = -1
		Resume Final
	End Function
	
	''' <summary>
	''' Looks at the first SIS_ADMIN row, with no filter. It returns 1 when the table is empty,
	''' which tells LoginSysAdm to create the admin password. Otherwise it returns 0 and loads the
	''' stored password with full privileges and level 0. On error it returns -1.
	''' </summary>
	Friend Function LGN_fBuscaSysAdmin() As Short
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		Dim lRetorno As Short
		
		lQry = "SELECT * FROM SIS_ADMIN "
		' This query is plain SQL and does not go through oSql.CR_Traduz.
		lRc = mlocBDADO.Execute(lQry, , 0)
		If lRc.EOF Then
			LGN_fBuscaSysAdmin = 1
		Else
			LGN_fBuscaSysAdmin = 0
			mlocUsrNivel = 0
			mlocUsrSenhaEnc = "" & lRc.Fields("Senha").Value
			mlocUsrPriv = "1111"
		End If
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Busca SysAdmin""", 0)
		LGN_fBuscaSysAdmin = -1
		mlocUsrNivel = -1
		Resume Final
	End Function
	
	''' <summary>
	''' Stores pSenha as the user's password, stamps today as the change date, clears the
	''' forced-change flag, and then records pSenha in the password history. Returns False on
	''' translation or execution failure, and in that case the history is not written.
	''' </summary>
	Friend Function LGN_fTrocaSenha(ByVal pUsrID As String, ByVal pSenha As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRetorno As Short
		
		lQry = "UPDATE SIS_USUARIO "
		LGN_fTrocaSenha = False
		' pSenha is written as given. The login routines pass the content of mlocUsrSenhaEnc here,
		' so the value must already be in the stored form.
		lQry = lQry & " SET Senha=$[" & pSenha
		lQry = lQry & "],SenhaDataAlteracao=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		lQry = lQry & ", SenhaTrocaProxAcesso=%0"
		lQry = lQry & " WHERE Codigo=$[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				mlocBDADO.Execute(.CR_SQLGerado)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: Gravação da Senha do Usuário", 0)
				Exit Function
			End If
		End With
		'grava a parada para histortico!!
		LGN_SalvaHistSenha(UCase(pUsrID), pSenha)
		LGN_fTrocaSenha = True
Final: 
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Gravação da Senha do Usuário", 0)
		LGN_fTrocaSenha = False
		Resume Final
	End Function
	
	''' <summary>
	''' Sets Situacao to 1. LGN_fBuscaUsuario and LGN_fVerificaPrazoMinimo treat that value as a
	''' disabled user, so later logins stop with message 1045.
	''' </summary>
	Friend Function LGN_fDesabilitaAcesso(ByVal pUsrID As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRetorno As Short
		
		lQry = "UPDATE SIS_USUARIO "
		LGN_fDesabilitaAcesso = False
		lQry = lQry & " SET Situacao=%1"
		lQry = lQry & " WHERE Codigo=$[" & UCase(pUsrID) & "]"
		With oSql
			If .CR_Traduz(lQry, False) Then
				mlocBDADO.Execute(.CR_SQLGerado)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: Desabilita acesso do Usuário", 0)
				Exit Function
			End If
		End With
		LGN_fDesabilitaAcesso = True
Final: 
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Desabilita acesso do Usuário", 0)
		LGN_fDesabilitaAcesso = False
		Resume Final
	End Function
	
	''' <summary>
	''' Inserts the SYSADMIN row on first use, otherwise updates its password, and then adds the
	''' value to the password history. It uses plain SQL with quotes doubled instead of the
	''' translation layer.
	''' </summary>
	Friend Function LGN_fGravaSenhaSysAdmin(ByVal pSenha As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRetorno As Short
		
		lQry = "SELECT * FROM SIS_ADMIN"
		lQry = lQry & " WHERE UserID='SYSADMIN'"
		' Existence check decides between INSERT and UPDATE, so only one SYSADMIN row is ever
		' created by this method.
		If mlocBDADO.Execute(lQry, , 0).EOF Then
			lQry = "INSERT INTO SIS_ADMIN "
			lQry = lQry & " (UserID, Senha)VALUES ('SYSADMIN','"
			lQry = lQry & Replace(pSenha, "'", "''") & "')"
		Else
			lQry = "UPDATE SIS_ADMIN "
			lQry = lQry & " SET Senha='" & Replace(pSenha, "'", "''") & "'"
			lQry = lQry & " WHERE UserID='SYSADMIN'"
		End If
		mlocBDADO.Execute(lQry)
		LGN_SalvaHistSenha("SYSADMIN", pSenha)
		LGN_fGravaSenhaSysAdmin = True
Final: 
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Gravação da Senha do SysAdmin", 0)
		LGN_fGravaSenhaSysAdmin = False
		Resume Final
	End Function
	
	''' <summary>
	''' Interactive user login. It reads the attempt limit and the failed-attempt logging option,
	''' then repeatedly shows the modal fLogin form. Each pass validates the code through
	''' LGN_fBuscaUsuario and compares passwords. Success records the access. Each ending is
	''' reported in the Select at Final and stored in mlocRetorno.
	''' </summary>
	Friend Sub Login()
		On Error GoTo TrataErro
		Dim lRetornoLoc As Short
		Dim lCodRetorno As Short
		Dim lLoopCount As Short
		Dim lSenhaEnc As String = ""
		Dim lQtdMaxTentativa As Short = 3
		Dim lRetorno As String = ""
		Dim lGravaSenha As Short
		Dim lValor As String = ""
		
		' Quantidade de tentativas permitidas
		If LGN_fGetOpcaoModulo(9, 4, lValor) Then
			' Option 9/4 replaces the default limit of 3 only when it is a positive number.
			If VB6Methods.IsNumeric6(lValor) Then
				If Val(lValor) > 0 Then
					lQtdMaxTentativa = CShort(Val(lValor))
				End If
			End If
		End If
		
		' Option 9/9 = "1" makes each wrong password also increment the counter in SIS_USUARIO.
		If LGN_fGetOpcaoModulo(9, 9, lValor) Then
			If lValor = "1" Then
				lGravaSenha = 1
			Else
				lGravaSenha = 0
			End If
		End If
		
		' Reset before the form opens. The form closing with this flag still False is read as a
		' cancel.
		mlocLoginOK = False
		' The regular login never enables the system administrator mode.
		mlocHabSysAdmin = False
		Do
			
			' When global parameter 6 equals either of these two codes, the user field accepts up
			' to 64 characters.
			lRetornoLoc = CR_fGetParametrosSistema(0, "", 0, 6, lRetorno)
			If lRetorno = "CST0139" Or lRetorno = "CST0106" Then
				fLogin.UserIdTextBox.MaxLength = 64
			End If
			
			' Modal show. mlocLoginOK, mlocUsrID and mlocUsrSenha are read only after the form
			' closes.
			fLogin.Show(1, Nothing)
			VB6Methods.DoEvents6()
			If mlocLoginOK = False Then
				lCodRetorno = 2
				GoTo Final
			End If
			lRetornoLoc = LGN_fBuscaUsuario(mlocUsrID) ' retorna 0 se ok
			' An unknown user ends the loop only when the count goes past the limit. With a limit
			' of 3 the fourth unknown code ends it, while a wrong password ends it on the third
			' try.
			If lRetornoLoc = 1 Or lRetornoLoc = 2 Then
				lRetornoLoc = oErr.CR_ExibeErros(1031, "", 16, "Login: Valida Usuário", 1)
				LGN_sGravaTrilha("SysAdmin", "Tentativa de Acesso sem sucesso (Usuário Inexistente) - Usuário Informado: " & mlocUsrID)
				lLoopCount = lLoopCount + 1
				If lLoopCount > lQtdMaxTentativa Then
					lCodRetorno = 3
					GoTo Final
				Else
					' Re-shows the form without reaching the password comparison below.
					Continue Do
				End If
			ElseIf (lRetornoLoc = 3 Or lRetornoLoc = 4) AndAlso mlocUsrSenhaEnc <> "" AndAlso Not LGN_fComparaSenhas(mlocUsrSenhaEnc, LGN_fEncriptaSenha25(mlocUsrSenha), 1) Then 
				' senha atual incorreta: a comparação abaixo a recusa e conta a tentativa
			ElseIf lRetornoLoc = 3 Then 
				' Sua Senha Esta Vencida. Deseja alteralá agora ?
				If oErr.CR_ExibeErros(1044, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
					'  É verificado o prazo mínimo antes do acesso inicial
					If fSenhaNova() = "" Then 'Não digitou nada
						' An empty new password is treated as a cancel (code 2).
						lCodRetorno = 2
						GoTo Final
						'// Grava a senha
					ElseIf LGN_fTrocaSenha(mlocUsrID, mlocUsrSenhaEnc) = False Then 
						' erro na gravação da senha
						lCodRetorno = 4
						GoTo Final
					Else ' Novo Login
						' After a successful change the loop ends with code 0 without the later
						' password comparison, and LGN_fGravaAcessoAtual is not called on this
						' path.
						lCodRetorno = 0
						GoTo Final ' senha digitada corretamente
					End If
				Else
					lCodRetorno = 2
					GoTo Final
				End If
			ElseIf lRetornoLoc = 4 Then 
				' Sua Senha Esta Vencida. Deseja alteralá agora ?
				If oErr.CR_ExibeErros(1043, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
					
					If fSenhaNova() = "" Then ' Não digitou nada
						lCodRetorno = 2
						GoTo Final
					ElseIf LGN_fTrocaSenha(mlocUsrID, mlocUsrSenhaEnc) = False Then 
						' erro na gravação da senha
						lCodRetorno = 4
						GoTo Final
					Else ' Nova Login
						lCodRetorno = 0
						GoTo Final ' senha digitada corretamente
					End If
				Else
					lCodRetorno = 2
					GoTo Final
				End If
			ElseIf lRetornoLoc = 5 Then 
				lCodRetorno = 5
				GoTo Final
			ElseIf lRetornoLoc = 6 Then 
				lCodRetorno = 6
				GoTo Final
			ElseIf lRetornoLoc = -1 Then 
				' Erro foi tratado na função interna
				lCodRetorno = -1
				' The error was already shown inside LGN_fBuscaUsuario, so Final shows nothing
				' more for -1.
				GoTo Final
			End If
			
			' Re-encrypting the typed password gives different random filler each time.
			' LGN_fComparaSenhas therefore compares only the embedded characters, never the whole
			' string.
			lSenhaEnc = LGN_fEncriptaSenha25(mlocUsrSenha)
			' mlocUsrSenhaEnc - senha do usuário no banco
			If LGN_fComparaSenhas(mlocUsrSenhaEnc, lSenhaEnc) = True Then
				GoTo PrivilegiosOK
			Else 'Tentar de novo
				LGN_sGravaTrilha(mlocUsrID, "Tentativa de Acesso sem sucesso (Senha Incorreta) - Usuário Informado: " & mlocUsrID)
				lLoopCount = lLoopCount + 1
				If lGravaSenha = 1 Then
					LGN_fGravaTentativasInvalidas(mlocUsrID)
				End If
				' Unlike the unknown-user branch, the limit is reached with >=, so a limit of 3
				' allows three wrong passwords.
				If lLoopCount >= lQtdMaxTentativa Then
					lCodRetorno = 3
					GoTo Final
				End If
			End If
		Loop 
		
		' Only reached if the Do loop ends some other way; it treats that as exhausted attempts.
		lCodRetorno = 3
		GoTo Final
		
PrivilegiosOK: 
		
		' The return value is ignored, so a failure to record the access does not undo a
		' successful login.
		LGN_fGravaAcessoAtual(mlocUsrID)
		
		lCodRetorno = 0 ' retorno ok - senha valida
		
Final: 
		' Code 0 needs no message. Codes 3 and 5 also disable the account, and 3, 5 and 6 write a
		' trail row.
		Select Case lCodRetorno
			Case 0
			Case 2 ' retornou censel
				lRetornoLoc = oErr.CR_ExibeErros(1001, "", 16, "Login: Login(User)", 1) ' Verificacao cancelada
			Case 3
				lRetornoLoc = oErr.CR_ExibeErros(1013, "", 16, "Login: Login(User)", 1) ' Esgotadas todas as tentativas de acesso // Aviso para encerrar
				' Attempts-exhausted disables mlocUsrID, which is the last code typed.
				lRetornoLoc = LGN_fDesabilitaAcesso(mlocUsrID)
				LGN_sGravaTrilha(mlocUsrID, "Tentativa de Acesso sem sucesso (Nro. Tentativas Esgotadas) - Usuário Informado: " & mlocUsrID)
			Case 4
				lRetornoLoc = oErr.CR_ExibeErros(1046, "", 16, "Login: Login(User)", 1) ' Erro na tentativa de salvar
			Case 5
				lRetornoLoc = oErr.CR_ExibeErros(849, "", 16, "Login: Login(User)", 1)
				lRetornoLoc = LGN_fDesabilitaAcesso(mlocUsrID)
				LGN_sGravaTrilha(mlocUsrID, "Tentativa de Acesso sem sucesso (Ultrapassou Tempo Limite sem Uso) - Usuário Informado: " & mlocUsrID)
			Case 6
				lRetornoLoc = oErr.CR_ExibeErros(850, "", 16, "Login: Login(User)", 1)
				LGN_sGravaTrilha(mlocUsrID, "Tentativa de Acesso sem sucesso (Acesso em Horário com Restrição) - Usuário Informado: " & mlocUsrID)
		End Select
		' Callers read the outcome through the Retorno property.
		mlocRetorno = lCodRetorno
		
		Exit Sub
TrataErro: 
		lRetornoLoc = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Login(User)", 0)
		lCodRetorno = -1
		Resume Final
	End Sub
	
	' Esta função não pode ter traducao nas mensagens, pois ela pode existe antes da existência
	' da camada de tradução
	Friend Sub LGN_sGravaTrilha(ByVal pCodUsuario As String, ByVal pOperacao As String)
		' Inserts one audit row for a user and an operation text, stamped with today, the current
		' time, the station and the module. If the insert fails, the time is moved forward one
		' second and the insert is tried again, up to 1000 retries, before the error is shown.
		On Error GoTo TrataErro
		Dim lQry As String = ""
		Dim lHH As String = ""
		Dim lMM As String = ""
		Dim lSS As String
		Dim lTmpHh As Short
		Dim lTmpMm As Short
		Dim lTmpSs As Short
		Dim lQtdVez As Short
		Dim lRetorno As Short
		
		lQtdVez = 1
		
		' Date and time are taken once, before the retry label, so every retry starts from the
		' last adjusted value.
		Dim lDataExec As Object = VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		Dim lHoraExec As String = VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)
		
RepetirInsert: 
		lQry = "INSERT INTO SIS_TRILHA_EXECUCAO "
		lQry = lQry & "(audIdUsuario,audCodEmpresa,audDataExecucao,"
		lQry = lQry & "audHoraExecucao,audEstacao,audModulo,audOperacao)"
		lQry = lQry & " VALUES ($["
		lQry = lQry & pCodUsuario
		lQry = lQry & "],$[000"
		lQry = lQry & ("],@" & lDataExec)
		lQry = lQry & ",$[" & lHoraExec
		lQry = lQry & "],$[" & mlocNomeWS
		' Module number is written unquoted as a numeric marker.
		lQry = lQry & "],%" & CStr(mlocNroModulo)
		lQry = lQry & ",$[" & pOperacao & "])"
		With oSql
			If .CR_Traduz(lQry, False) Then
				mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				lRetorno = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "", 0)
				Exit Sub
			End If
		End With
Final: 
		Exit Sub
		
TrataErro: 
		' lQtdVez starts at 1, so at most 1000 retries follow the first attempt.
		If lQtdVez <= 1000 Then
			lQtdVez = lQtdVez + 1
			lHH = Mid(lHoraExec, 1, 2)
			lMM = Mid(lHoraExec, 4, 2)
			lSS = Mid(lHoraExec, 7, 2)
			lTmpHh = CShort(Val(lHH))
			lTmpMm = CShort(Val(lMM))
			lTmpSs = CShort(Val(lSS))
			' Carry rule: "10:15:59" becomes "10:16:00", and "10:59:59" becomes "11:00:00".
			lTmpSs = lTmpSs + 1
			If lTmpSs > 59 Then
				lTmpSs = 0
				lTmpMm = lTmpMm + 1
			End If
			If lTmpMm > 59 Then
				lTmpMm = 0
				lTmpHh = lTmpHh + 1
			End If
			' Rebuilds hh:mm:ss with two digits per part, so the retried value keeps the same text
			' format.
			lHoraExec = VB6Methods.Format6(lTmpHh, "0#", 0, 0) & ":" & VB6Methods.Format6(lTmpMm, "0#", 0, 0) & ":" & VB6Methods.Format6(lTmpSs, "0#", 0, 0)
			Resume RepetirInsert
		End If
		
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "", 0)
		Resume Final
	End Sub
	''' <summary>
	''' Login that also accepts the system administrator. When the form marks the session as
	''' sysadmin, the SIS_ADMIN password is checked or created. Otherwise it follows the same user
	''' checks as Login, without the trail writes. A failure that exhausts attempts disables only a
	''' regular user.
	''' </summary>
	Friend Sub LoginSysAdm()
		On Error GoTo TrataErro
		Dim lRetornoLoc As Short
		Dim lCodRetorno As Short
		Dim lLoopCount As Short
		Dim lSenhaEnc As String = ""
		Dim lQtdMaxTentativa As Short = 3
		Dim lGravaSenha As Short
		Dim lValor As String = ""
		
		' Quantidade de tentativas permitidas
		If LGN_fGetOpcaoModulo(9, 4, lValor) Then
			If VB6Methods.IsNumeric6(lValor) Then
				If Val(lValor) > 0 Then
					lQtdMaxTentativa = CShort(Val(lValor))
				End If
			End If
		End If
		
		If LGN_fGetOpcaoModulo(9, 9, lValor) Then
			If lValor = "1" Then
				lGravaSenha = 1
			Else
				lGravaSenha = 0
			End If
		End If
		
		mlocLoginOK = False
		' Only the value 1 of LoginGerInternoOper keeps the sysadmin option off for this session.
		If mlocLoginGerInternoOper = 1 Then
			mlocHabSysAdmin = False
		Else
			mlocHabSysAdmin = True
		End If
		Do 
			fLogin.Show(1, Nothing)
			VB6Methods.DoEvents6()
			If mlocLoginOK = False Then
				lCodRetorno = 2
				GoTo Final
			End If
			
			' mlocSysAdmin is read after the modal form closes; nothing in this routine sets it.
			If mlocSysAdmin = True Then
				lRetornoLoc = LGN_fBuscaSysAdmin()
				' No admin row exists yet, so the password just entered in fIncSenha becomes the
				' admin password and no comparison is done.
				If lRetornoLoc = 1 Then
					' An empty entry at creation ends as code 3, not as a cancel.
					If fSenhaNova() = "" Then
						lCodRetorno = 3
						GoTo Final
					Else
						' Encryption returns "" when a character is outside the allowed set, and
						' that is reported as a save failure (code 4).
						lSenhaEnc = LGN_fEncriptaSenha25(mlocUsrSenha)
						If lSenhaEnc = "" Then
							lCodRetorno = 4
							GoTo Final
						Else
							If LGN_fGravaSenhaSysAdmin(lSenhaEnc) = False Then
								lCodRetorno = 4
								GoTo Final
							Else
								' The new admin password is saved and the session is accepted
								' directly.
								lCodRetorno = 0
								GoTo Final ' o usuário normal, somente interessava a senha digitada
							End If
						End If
					End If
				Else
					If lRetornoLoc = -1 Then
						lCodRetorno = lRetornoLoc
						GoTo Final
					Else
						' An admin row exists; its stored password is in mlocUsrSenhaEnc and goes
						' straight to the comparison.
						GoTo OperDigitadoOuComparar
					End If
				End If
			Else
				lRetornoLoc = LGN_fBuscaUsuario(mlocUsrID) ' retorna 0 se ok
				If lRetornoLoc = 1 Or lRetornoLoc = 2 Then
					lRetornoLoc = oErr.CR_ExibeErros(1031, "", 16, "Login: Valida Usuário", 1)
					lLoopCount = lLoopCount + 1
					' Same > rule as Login: with a limit of 3 the fourth unknown code ends the
					' session.
					If lLoopCount > lQtdMaxTentativa Then
						lCodRetorno = 3
						GoTo Final
					Else
						Continue Do
					End If
				ElseIf (lRetornoLoc = 3 Or lRetornoLoc = 4) AndAlso mlocUsrSenhaEnc <> "" AndAlso Not LGN_fComparaSenhas(mlocUsrSenhaEnc, LGN_fEncriptaSenha25(mlocUsrSenha), 1) Then 
					' senha atual incorreta: a comparação abaixo a recusa e conta a tentativa
				ElseIf lRetornoLoc = 3 Then 
					' Sua Senha Esta Vencida. Deseja alteralá agora ?
					If oErr.CR_ExibeErros(1044, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
						'  É verificado o prazo mínimo antes do acesso inicial
						If fSenhaNova() = "" Then 'Não digitou nada
							lCodRetorno = 2
							GoTo Final
							'// Grava a senha
						ElseIf LGN_fTrocaSenha(mlocUsrID, mlocUsrSenhaEnc) = False Then 
							' erro na gravação da senha
							lCodRetorno = 4
							GoTo Final
						Else ' Novo Login
							lCodRetorno = 0
							GoTo Final ' senha digitada corretamente
						End If
					Else
						lCodRetorno = 2
						GoTo Final
					End If
				ElseIf lRetornoLoc = 4 Then 
					' Sua Senha Esta Vencida. Deseja alteralá agora ?
					If oErr.CR_ExibeErros(1043, "", 36, "Login: Valida Usuário", 1) = MsgBoxResult.Yes Then
						
						If fSenhaNova() = "" Then ' Não digitou nada
							lCodRetorno = 2
							GoTo Final
						ElseIf LGN_fTrocaSenha(mlocUsrID, mlocUsrSenhaEnc) = False Then 
							' erro na gravação da senha
							lCodRetorno = 4
							GoTo Final
						Else ' Nova Login
							lCodRetorno = 0
							GoTo Final ' senha digitada corretamente
						End If
					Else
						lCodRetorno = 2
						GoTo Final
					End If
				ElseIf lRetornoLoc = 5 Then 
					lCodRetorno = 5
					GoTo Final
				ElseIf lRetornoLoc = 6 Then 
					lCodRetorno = 6
					GoTo Final
				ElseIf lRetornoLoc = -1 Then 
					' Erro foi tratado na função interna
					lCodRetorno = -1
					GoTo Final
				End If
			End If
			
' Shared comparison point for the sysadmin and regular-user paths.
OperDigitadoOuComparar: 
			
			lSenhaEnc = LGN_fEncriptaSenha25(mlocUsrSenha)
			
			' mlocUsrSenhaEnc - senha do usuário no banco
			If LGN_fComparaSenhas(mlocUsrSenhaEnc, lSenhaEnc) = True Then
				GoTo PrivilegiosOK
			Else 'Tentar de novo
				' Wrong passwords end the loop at >= the limit, as in Login.
				lLoopCount = lLoopCount + 1
				If lGravaSenha = 1 Then
					' The failed-attempt counter goes to the table matching the account type.
					If mlocSysAdmin Then
						LGN_fGravaTentativasInvalidasSysAdmin(mlocUsrID)
					Else
						LGN_fGravaTentativasInvalidas(mlocUsrID)
					End If
				End If
				If lLoopCount >= lQtdMaxTentativa Then
					lCodRetorno = 3
					GoTo Final
				End If
			End If
		Loop 
		
		lCodRetorno = 3
		GoTo Final
		
PrivilegiosOK: 
		
		' Records the access in SIS_ADMIN or SIS_USUARIO depending on which account signed in.
		If mlocSysAdmin = True Then
			LGN_fGravaAcessoAtualSysAdmin(mlocUsrID)
		Else
			LGN_fGravaAcessoAtual(mlocUsrID)
		End If
		
		lCodRetorno = 0 ' retorno ok - senha valida
		
Final: 
		Select Case lCodRetorno
			Case 0
			Case 2 ' retornou censel
				lRetornoLoc = oErr.CR_ExibeErros(1001, "", 16, "Login: LoginSysAdmin", 1) ' Verificacao cancelada
			Case 3
				lRetornoLoc = oErr.CR_ExibeErros(1013, "", 16, "Login: LoginSysAdmin", 1) ' Esgotadas todas as tentativas de acesso // Aviso para encerrar
				' The sysadmin account is never disabled after too many attempts.
				If mlocSysAdmin = False Then
					lRetornoLoc = LGN_fDesabilitaAcesso(mlocUsrID)
				End If
			Case 4
				lRetornoLoc = oErr.CR_ExibeErros(1046, "", 16, "Login: LoginSysAdmin", 1) ' Erro na tentativa de salvar
			Case 5
				lRetornoLoc = oErr.CR_ExibeErros(849, "", 16, "Login: LoginSysAdmin", 1)
				lRetornoLoc = LGN_fDesabilitaAcesso(mlocUsrID)
			Case 6
				lRetornoLoc = oErr.CR_ExibeErros(850, "", 16, "Login: LoginSysAdmin", 1)
		End Select
		mlocRetorno = lCodRetorno
		
		Exit Sub
TrataErro: 
		lRetornoLoc = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: LoginSysAdmin", 0)
		lCodRetorno = -1
		Resume Final
	End Sub
	
	''' <summary>
	''' Substitution cipher over 62 letters and digits. Each character is replaced by the character
	''' at the same position in lDcodigo. Any character outside the set makes the whole result "",
	''' and an empty input also returns "". The output has the same length as the input, with no
	''' filler.
	''' </summary>
	Friend Function LGN_fEncriptaSenha(ByVal pSenha As String) As String
		On Error Resume Next
		
		Dim lCaractValidos As String = ""
		Dim lDcodigo As String = ""
		Dim lPosicao As Short
		Dim lAtualCaract As String = ""
		Dim lAcertou As Short
		Dim lSenhaEnc As String = ""
		Dim lInd As Short
		
		If pSenha = "" Then
			LGN_fEncriptaSenha = ""
			Exit Function
		End If
		lCaractValidos = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
		lDcodigo = "wZAn0jYaB9oXxCb1WkpD8cVyEq2UldF7rTzGe3SmsH6fRIt4QgJ5uPKhOLvNMi"
		
		lSenhaEnc = ""
		
		For lPosicao = 1 To VB6Methods.Len6(pSenha)
			lAtualCaract = Mid(pSenha, lPosicao, 1)
			lAcertou = 0
			For lInd = 1 To VB6Methods.Len6(lCaractValidos)
				If Mid(lCaractValidos, lInd, 1) = lAtualCaract Then
					lSenhaEnc = lSenhaEnc & Mid(lDcodigo, lInd, 1)
					lAcertou = 1
					' Pushing the index past the end works as an early exit from the inner loop
					' after a match.
					lInd = VB6Methods.Len6(lCaractValidos) + 1
				End If
			Next lInd
			If lAcertou = 0 Then
				lSenhaEnc = ""
				Exit For
			End If
		Next lPosicao
		
		LGN_fEncriptaSenha = lSenhaEnc
	End Function
	
	''' <summary>
	''' Encrypts into a 25-character layout. Position 1 encodes the length, the substituted
	''' characters sit at positions 3, 5, 7 and so on, and the other positions are random letters
	''' A-Z. Option 9/8 = "1" widens the allowed set with punctuation. Invalid characters or an
	''' empty password give "".
	''' </summary>
	Friend Function LGN_fEncriptaSenha25(ByVal pSenha As String) As String
		Dim lCaractValidos As String = ""
		Dim lDcodigo As String = ""
		Dim lPosicao As Short
		Dim lAtualCaract As String = ""
		Dim lAcertou As Short
		Dim lSenhaEnc As String = ""
		Dim lInd As Short
		Dim lCarac As Short
		Dim lRestante(25) As String
		Dim lInseriuOk As Boolean
		Dim lNroPosi As Short
		Dim lTpSenha As String = ""
		Dim lSenhaForte As Short
		
		On Error Resume Next
		' Must use the same option as LGN_fChecaSenha, or a password accepted there could encrypt
		' to "".
		If LGN_fGetOpcaoModulo(9, 8, lTpSenha) Then
			If lTpSenha = "1" Then
				lSenhaForte = 1
			Else
				lSenhaForte = 0
			End If
		End If
		
		If pSenha = "" Then
			LGN_fEncriptaSenha25 = ""
			Exit Function
		End If
		
		' The length is stored in the first character as Chr(71 - length). A 5-character password
		' starts with Chr(66), which is "B", and LGN_fComparaSenhas reverses this.
		lPosicao = VB6Methods.Len6(pSenha) ' tamanho da senha a ser encriptada
		lRestante(1) = VB6VariantMethods.Chr6(71 - lPosicao) ' calcula qual caractere depois do Z
		
		' Both tables have equal length, so position lInd in lCaractValidos always has a
		' counterpart in lDcodigo.
		If lSenhaForte = 1 Then
			lCaractValidos = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!@#$%&*\/:;.=+-^~|"
			lDcodigo = "wZAn0jYaB9oXxCb1WkpD8cVyEq2UldF7rTzGe3SmsH6fRIt4QgJ5uPKhOLvNMiOpTre8cxW0yPqAzDkG"
		Else
			lCaractValidos = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
			lDcodigo = "wZAn0jYaB9oXxCb1WkpD8cVyEq2UldF7rTzGe3SmsH6fRIt4QgJ5uPKhOLvNMi"
		End If
		
		lSenhaEnc = ""
		
		For lPosicao = 1 To VB6Methods.Len6(pSenha)
			lAtualCaract = Mid(pSenha, lPosicao, 1)
			lAcertou = 0
			For lInd = 1 To VB6Methods.Len6(lCaractValidos)
				If Mid(lCaractValidos, lInd, 1) = lAtualCaract Then
					lSenhaEnc = lSenhaEnc & Mid(lDcodigo, lInd, 1)
					lAcertou = 1
					lInd = VB6Methods.Len6(lCaractValidos) + 1
				End If
				VB6Methods.DoEvents6()
			Next lInd
			If lAcertou = 0 Then
				lSenhaEnc = ""
				Exit For
			End If
			VB6Methods.DoEvents6()
		Next lPosicao
		
		' Filler is added only when encryption succeeded, so "" is passed through unchanged.
		lNroPosi = 3
		If lSenhaEnc <> "" Then
			Randomize()
			For lPosicao = 2 To 24
				lInseriuOk = False
				
				While Not lInseriuOk
					' Rnd yields 0 up to but not including 1, so codes range from 64 to 164.
					' Values outside 65-90 are drawn again until a letter A-Z comes out.
					lCarac = CShort(64 + (Rnd() * 100))
					If VB6VariantMethods.Chr6(lCarac) >= "A" And VB6VariantMethods.Chr6(lCarac) <= "Z" Then
						lRestante(lPosicao) = VB6VariantMethods.Chr6(lCarac)
						lInseriuOk = True
					End If
				End While 
				VB6Methods.DoEvents6()
			Next lPosicao
			
			' adiciona a senha random
			lNroPosi = 3
			' The odd positions from 3 on are overwritten. For "ab1" the encoded characters land
			' at positions 3, 5 and 7, and positions 2, 4, 6 and 8 through 24 keep random letters.
			For lPosicao = 1 To VB6Methods.Len6(lSenhaEnc)
				lRestante(lNroPosi) = Mid(lSenhaEnc, lPosicao, 1)
				lNroPosi = lNroPosi + 2
			Next lPosicao
			lSenhaEnc = ""
			
			' Concatenates positions 1 to 25. An element never assigned, such as 25 for short
			' passwords, adds nothing to the string.
			For lPosicao = 1 To 25
				lSenhaEnc = lSenhaEnc & lRestante(lPosicao)
			Next lPosicao
			
		End If
		
		LGN_fEncriptaSenha25 = lSenhaEnc
	End Function
	
	'Retorna falso se a comparação foi negativa - msg +> errMod=1032
	Friend Function LGN_fComparaSenhas(ByVal pSenha1 As String, ByVal pSenha2 As String, Optional ByVal pQuiet As Short = 0) As Boolean
		' Extracts the embedded characters from two 25-layout strings and compares them, ignoring
		' the random filler. Returns True on a match. On a mismatch it shows message 1032 unless
		' pQuiet is nonzero. Any error, such as an empty argument, returns False silently.
		On Error GoTo TrataErro
		Dim lPrimCaract As String
		Dim lPosicao As Short
		Dim lQtdCaract As Short
		Dim lSenha1 As String = ""
		Dim lSenha2 As String = ""
		Dim lRetorno As Short
		
		' Compara somente a senha
		lPrimCaract = Left(pSenha1, 1)
		LGN_fComparaSenhas = False
		' The last position follows from the first character. "B" (code 66) gives (71-66)*2+1 =
		' 11, so positions 3, 5, 7, 9 and 11 are read, which are five characters.
		lQtdCaract = (71 - Asc(lPrimCaract)) * 2 + 1
		For lPosicao = 3 To lQtdCaract Step 2
			lSenha1 = lSenha1 & Mid(pSenha1, lPosicao, 1)
		Next lPosicao
		VB6Methods.DoEvents6()
		lPrimCaract = Left(pSenha2, 1)
		lQtdCaract = (71 - Asc(lPrimCaract)) * 2 + 1
		lSenha2 = ""
		For lPosicao = 3 To lQtdCaract Step 2
			lSenha2 = lSenha2 & Mid(pSenha2, lPosicao, 1)
		Next lPosicao
		VB6Methods.DoEvents6()
		
		' Two strings of different lengths yield different extracted texts, so the length is
		' compared as well.
		If lSenha1 <> lSenha2 Then
			If pQuiet Then
				Exit Function
			End If
			lRetorno = oErr.CR_ExibeErros(1032, "", 16, "Login: ComparaSenhas", 1)
			Exit Function
		End If
		
		LGN_fComparaSenhas = True
		Exit Function
		
TrataErro: 
		LGN_fComparaSenhas = False
	End Function
	
	''' <summary>
	''' Validates a new password against the allowed character set chosen by option 9/8. In strong
	''' mode the password also needs at least one digit, one lower-case letter, one upper-case
	''' letter and one symbol. Messages are shown here and the result is True or False.
	''' </summary>
	Friend Function LGN_fChecaSenha(ByVal pSenha As String) As Boolean
		On Error Resume Next
		
		Dim lPosicao As Short
		Dim lQtdCaract As Short
		Dim lInd As Short
		Dim lAtualCaract As String = ""
		Dim lCaractValidos As String = ""
		Dim lAcertou As Boolean
		Dim lTpSenha As String = ""
		Dim lSenhaForte As Short
		Dim lDigitos As String = ""
		Dim lMinusculas As String = ""
		Dim lMaiusculas As String = ""
		Dim lEspeciais As String = ""
		Dim lTemDigito As Boolean
		Dim lTemMinuscula As Boolean
		Dim lTemMaiuscula As Boolean
		Dim lTemEspecial As Boolean
		Dim lPos As Short
		Dim lMsgError As String = ""
		Dim lRetorno As Short
		
		If LGN_fGetOpcaoModulo(9, 8, lTpSenha) Then
			If lTpSenha = "1" Then
				lSenhaForte = 1
			Else
				lSenhaForte = 0
			End If
		End If
		
		lTemDigito = False
		lTemMinuscula = False
		lTemMaiuscula = False
		lTemEspecial = False
		' In normal mode only letters and digits are valid, and no category is required.
		If lSenhaForte = 1 Then
			lCaractValidos = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ!@#$%&*\/:;.=+-^~|"
			lDigitos = "0123456789"
			lMinusculas = "abcdefghijklmnopqrstuvwxyz"
			lMaiusculas = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
			lEspeciais = "!@#$%&*\/:;.=+-^~|"
		Else
			lCaractValidos = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
		End If
		
		lQtdCaract = VB6Methods.Len6(pSenha)
		For lPosicao = 1 To lQtdCaract
			lAtualCaract = Mid(pSenha, lPosicao, 1)
			lAcertou = False
			For lInd = 1 To VB6Methods.Len6(lCaractValidos)
				If Mid(lCaractValidos, lInd, 1) = lAtualCaract Then
					lAcertou = True
					' Each category check stops once its flag is set, since one character per
					' category is enough.
					If lSenhaForte = 1 Then
						If lTemDigito = False Then
							lPos = InStr(lDigitos, lAtualCaract)
							If lPos Then
								lTemDigito = True
							End If
						End If
						If lTemMinuscula = False Then
							lPos = InStr(lMinusculas, lAtualCaract)
							If lPos Then
								lTemMinuscula = True
							End If
						End If
						If lTemMaiuscula = False Then
							lPos = InStr(lMaiusculas, lAtualCaract)
							If lPos Then
								lTemMaiuscula = True
							End If
						End If
						If lTemEspecial = False Then
							lPos = InStr(lEspeciais, lAtualCaract)
							If lPos Then
								lTemEspecial = True
							End If
						End If
					End If
				End If
			Next lInd
			' Strong mode shows a fixed-text MsgBox, while normal mode uses error 1021 through
			' oErr.
			If lAcertou = False Then
				If lSenhaForte = 1 Then
					lMsgError = "Caracter inválido na senha! Use somente os caracteres autorizados."
					VB6Methods.MsgBox6(lMsgError, MsgBoxStyle.Critical, "Crítica")
				Else
					lRetorno = oErr.CR_ExibeErros(1021, "", 16, "Login: Verifica Senha", 1)
				End If
				LGN_fChecaSenha = False
				Exit Function
			End If
			VB6Methods.DoEvents6()
		Next lPosicao
		
		' An empty password passes in normal mode but fails here in strong mode, because no
		' category was found.
		If lSenhaForte = 1 Then
			If (lTemDigito = False) Or (lTemMaiuscula = False) Or (lTemMinuscula = False) Or (lTemEspecial = False) Then
				lMsgError = "A senha não está composta pelos caracteres obrigatórios!"
				VB6Methods.MsgBox6(lMsgError, MsgBoxStyle.Critical, "Crítica")
				LGN_fChecaSenha = False
				Exit Function
			End If
		End If
		
		LGN_fChecaSenha = True
	End Function
	
	''' <summary>
	''' Returns True when pSenha matches any stored history entry of the user, after showing message
	''' 1051. It also returns True on any error, which blocks the change. When option 9/2 is 0 or
	''' blank the history is off and the result is False.
	''' </summary>
	Friend Function LGN_fSenhaJaFoiUsada(ByVal pUserID As String, ByVal pSenha As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String = ""
		Dim lRc As ADODB.Recordset
		Dim lValorParam As String = ""
		Dim lOk As Boolean = True
		Dim lQtdSenhas As Short = 0
		
		' Option 9/2 is the number of past passwords kept; 0 or blank turns the reuse check off.
		If LGN_fGetOpcaoModulo(9, 2, lValorParam) Then
			If Trim(lValorParam) <> "" Then
				lQtdSenhas = CShort(Val(lValorParam))
			End If
		End If
		
		If lQtdSenhas = 0 Then ' esta desligado o parametro
			lOk = False
			GoTo Final
		End If
		
		' The code is used as given, while LGN_SalvaHistSenha stores upper-cased codes, so callers
		' should pass the upper-case id.
		lQry = "SELECT SenhaAnterior "
		lQry = lQry & " FROM  SIS_USUARIO_HIST_SENHA"
		lQry = lQry & " WHERE Codigo=$[" & pUserID
		lQry = lQry & "]"
		
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: SenhaJaFoiUsada", 0)
				GoTo Final
			End If
		End With
		
		' If the query could not be translated, lOk stays True from its declaration and the reuse
		' is reported.
		lOk = False
		
		Do While Not lRc.EOF
			' A quiet comparison, so non-matching entries show no message; only a match reports
			' error 1051.
			If LGN_fComparaSenhas(lRc.Fields("SenhaAnterior").Value, pSenha, 1) Then
				oErr.CR_ExibeErros(1051, "", 16, "Login: SenhaJaFoiUsada", 1)
				lOk = True
				Exit Do
			End If
			lRc.MoveNext()
			VB6Methods.DoEvents6()
		Loop 
		
Final: 
		lRc = Nothing
		LGN_fSenhaJaFoiUsada = lOk
		Exit Function
		
TrataErro: 
		oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: SenhaJaFoiUsada", 0)
		lOk = True
		Resume Final
	End Function
	
	Friend Sub LGN_SalvamentoSenha(ByVal pUserID As String, ByVal pSenha As String)
		LGN_SalvaHistSenha(UCase(pUserID), pSenha)
	End Sub
	
	''' <summary>
	''' Reads one configuration value for a module and option number from SIS_OPCAO_MODULO into
	''' rParam as text, chosen by cfgTipo. Returns True even when no row exists (rParam is then "").
	''' It returns False only when translation fails or an error occurs.
	''' </summary>
	Friend Function LGN_fGetOpcaoModulo(ByVal pModulo As Short, ByVal pNroParam As Short, ByRef rParam As String) As Boolean
		On Error GoTo TrataErro
		Dim lQry As String
		Dim lRc As ADODB.Recordset
		
		lQry = "SELECT * FROM SIS_OPCAO_MODULO"
		LGN_fGetOpcaoModulo = False
		' rParam is cleared first, so a caller never sees a value left from an earlier call on the
		' failure paths.
		rParam = ""
		lQry = lQry & " WHERE cfgNroModulo=%" & CStr(pModulo)
		lQry = lQry & " AND cfgNroOpcao=%" & CStr(pNroParam)
		
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: GetOpcaoModulo", 0)
				GoTo Final
			End If
		End With
		If Not lRc.EOF Then
			' Type 0 is text, 1 integer, 2 decimal and 3 date. A Null integer or decimal reads as
			' "0", and a Null text or date reads as "". Any other cfgTipo leaves "".
			Select Case lRc.Fields("cfgTipo").Value
				Case 0 ' Entrada String
					rParam = Trim("" & lRc.Fields("cfgValorString").Value)
				Case 1 'Inteira
					If VB6VariantMethods.IsNull6(lRc.Fields("cfgValorInt").Value) Then
						rParam = "0"
					Else
						rParam = lRc.Fields("cfgValorInt").Value
					End If
				Case 2 ' Decimal
					If VB6VariantMethods.IsNull6(lRc.Fields("cfgValorDec").Value) Then
						rParam = "0"
					Else
						rParam = lRc.Fields("cfgValorDec").Value
					End If
				Case 3 ' Data
					rParam = "" & lRc.Fields("cfgValorData").Value
			End Select
		End If
		LGN_fGetOpcaoModulo = True
Final: 
		lRc = Nothing
		Exit Function
TrataErro: 
		oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: GetOpcaoModulo", 0)
		Resume Final
	End Function
	
	''' <summary>
	''' Keeps the password history for a user. It stores at most one row per day, replacing that
	''' day's entry, and then trims old rows so that only the newest N dates remain, where N comes
	''' from option 9/2. N of 0 stores nothing, and 99 keeps everything.
	''' </summary>
	Private Sub LGN_SalvaHistSenha(ByVal pUserID As String, ByVal pSenha As String)
		On Error GoTo TrataErro
		Dim lQry As String = ""
		Dim lRc As ADODB.Recordset
		Dim lValorParam As String = ""
		Dim lQtdSenhas As Short = 0
		Dim lContador As Short
		Dim lAchouNroAcimaDoParam As Boolean
		Dim lDataPosicaoExcesso As String = ""
		
		If LGN_fGetOpcaoModulo(9, 2, lValorParam) Then
			If Trim(lValorParam) <> "" Then
				lQtdSenhas = CShort(Val(lValorParam))
			End If
		End If
		
		If lQtdSenhas = 0 Then ' esta desligado o parametro e nunca poderá haver repetição
			GoTo Final
		End If
		
		' verifica se existe o registro e se já foi trocado no dia
		lQry = "SELECT * FROM SIS_USUARIO_HIST_SENHA "
		' Looks for a row already dated today, so several changes on one day leave only the last
		' password.
		lQry = lQry & " WHERE Codigo=$[" & UCase(pUserID)
		lQry = lQry & "] AND DataAlteracao=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		With oSql
			If .CR_Traduz(lQry, False) Then
				lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
			Else
				oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: SalvaHistSenha", 0)
				GoTo Final
			End If
		End With
		
		' já foi trocado no dia ou não existe o registro referente
		' ao dia atual
		
		If lRc.EOF Then ' não existe no dia
			lQry = "INSERT INTO SIS_USUARIO_HIST_SENHA VALUES("
			lQry = lQry & "$[" & UCase(pUserID)
			lQry = lQry & "],@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
			lQry = lQry & ",$[" & pSenha & "])"
		Else ' atualiza a senha do dia atuallll...mais recente...
			lQry = "UPDATE SIS_USUARIO_HIST_SENHA "
			lQry = lQry & " SET SenhaAnterior=$[" & pSenha
			lQry = lQry & "] WHERE Codigo=$[" & UCase(pUserID)
			lQry = lQry & "] AND DataAlteracao=@" & VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		End If
		With oSql
			If .CR_Traduz(lQry, False) Then
				mlocBDADO.Execute(.CR_SQLGerado)
			Else
				oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: SalvaHistSenha", 0)
				GoTo Final
			End If
		End With
		
		' 99 keeps the whole history and skips the trimming.
		If lQtdSenhas <> 99 Then ' 99 ultra crazy...
			' verifica se existe senhas em quantidade superior ao registro
			
			lQry = "SELECT * FROM SIS_USUARIO_HIST_SENHA "
			lQry = lQry & " WHERE Codigo=$[" & UCase(pUserID) & "]"
			lQry = lQry & " ORDER BY DataAlteracao DESC"
			With oSql
				If .CR_Traduz(lQry, False) Then
					lRc = mlocBDADO.Execute(.CR_SQLGerado, , 0)
				Else
					oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: SalvaHistSenha", 0)
					GoTo Final
				End If
			End With
			' conta quantos usuários possui senhas
			lContador = 0
			' vefirica se há algo a apagar
			lAchouNroAcimaDoParam = False
			lDataPosicaoExcesso = ""
			' Walks the rows newest first and stops at the first row beyond N. With N = 3 and
			' dates d1 > d2 > d3 > d4 > d5, the walk stops at d4.
			While Not lRc.EOF
				lContador = lContador + 1
				If lContador > lQtdSenhas Then
					lAchouNroAcimaDoParam = True
					lDataPosicaoExcesso = lRc.Fields("DataAlteracao").Value
					Exit While
				End If
				lRc.MoveNext()
				VB6Methods.DoEvents6()
			End While
			' Deletes every row dated on or before the first excess date. In the example that
			' removes d4 and d5 and leaves d1 to d3.
			If lAchouNroAcimaDoParam = True Then
				lQry = "DELETE FROM  SIS_USUARIO_HIST_SENHA"
				lQry = lQry & " WHERE Codigo=$[" & pUserID
				lQry = lQry & "] AND DataAlteracao <= @" & lDataPosicaoExcesso
				With oSql
					If .CR_Traduz(lQry, False) Then
						mlocBDADO.Execute(.CR_SQLGerado)
					Else
						oErr.CR_ExibeErros(1019, .CR_MsgErro & vbNewLine & .CR_SQLGerado, 16, "Login: SalvaHistSenha", 0)
						GoTo Final
					End If
				End With
			End If
		End If
		
Final: 
		lRc = Nothing
		Exit Sub
		
TrataErro: 
		oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: SalvaHistSenha", 0)
		Resume Final
	End Sub
	
	''' <summary>
	''' Returns a numeric id for the station. When option 9/11 is "1" the id is computed from
	''' mlocUsrID. Otherwise it is looked up by name in SIS_ETACAO_TRABALHO, or registered there
	''' with the next free number. A blank name shows error 306 and returns -1.
	''' </summary>
	Public Function LGN_fGetIDEstacao(ByVal pEstacao As String) As Short
		On Error GoTo TrataErro
		Dim lQry As String = ""
		Dim lRc As ADODB.Recordset
		Dim lIdEstacao As Short = -1
		Dim lUsaCodUsuario As String = ""
		
		' The hash path ignores pEstacao entirely.
		If LGN_fGetOpcaoModulo(9, 11, lUsaCodUsuario) Then
			If lUsaCodUsuario = "1" Then ' usar Calculo de hash com UserID
				lIdEstacao = LGN_fCalculaHashUsuario(mlocUsrID)
				GoTo Final
			End If
		End If
		
		If Trim(pEstacao) = "" Then
			oErr.CR_ExibeErros(306, "", 16, "Login: GetIDEstacao", 0)
			GoTo Final
		End If
		
		lQry = "SELECT NomeEstacao, NroEstacao"
		lQry = lQry & " FROM SIS_ESTACAO_TRABALHO "
		' Plain SQL with quotes doubled, not the translation layer.
		lQry = lQry & " WHERE NomeEstacao='" & Replace(pEstacao, "'", "''") & "'"
		lRc = mlocBDADO.Execute(lQry, , 0)
		If Not lRc.EOF Then
			lIdEstacao = lRc.Fields("NroEstacao").Value
		Else
			' A new station gets MAX(NroEstacao) + 1. An empty table yields Null, so the first
			' station gets 1.
			lRc.Close()
			lQry = "SELECT MAX(NroEstacao) as MWS"
			lQry = lQry & " FROM SIS_ESTACAO_TRABALHO "
			lRc = mlocBDADO.Execute(lQry, , 0)
			If Not VB6VariantMethods.IsNull6(lRc.Fields("MWS").Value) Then
				lIdEstacao = lRc.Fields("MWS").Value + 1
			Else
				lIdEstacao = 1
			End If
			lQry = "INSERT INTO SIS_ESTACAO_TRABALHO"
			' The INSERT relies on the column order NomeEstacao, NroEstacao, since no columns are
			' named.
			lQry = lQry & " VALUES ('" & Replace(pEstacao, "'", "''") & "'," & CStr(lIdEstacao) & ")"
			mlocBDADO.Execute(lQry)
		End If
Final: 
		lRc = Nothing
		LGN_fGetIDEstacao = lIdEstacao
		Exit Function
TrataErro: 
		oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: GetIDEstacao", 0)
		Resume Final
	End Function
	
	''' <summary>
	''' Derives a number from a user code: pads or cuts it to 15 characters, then sums (character
	''' code − 33) × position. An empty code gives -1.
	''' </summary>
	Private Function LGN_fCalculaHashUsuario(ByVal pUsrID As String) As Short
		On Error GoTo TrataErro
		Dim lAuxUsrID As String = ""
		Dim lPosicao As Short
		Dim lRetorno As Short
		
		If pUsrID = "" Then
			LGN_fCalculaHashUsuario = -1
			Exit Function
		End If
		
		'// Monta o código com 15 caracteres, truncando ou completando com "z"
		If VB6Methods.Len6(pUsrID) > 15 Then
			lAuxUsrID = Left(pUsrID, 15)
		Else
			lAuxUsrID = pUsrID & VB6Methods.String6(15 - VB6Methods.Len6(pUsrID), "z")
		End If
		
		LGN_fCalculaHashUsuario = 0
		
		' For "AB": A gives 32×1 and B gives 33×2, and thirteen "z" fillers give 89×(3+…+15) =
		' 89×117. The total is 32 + 66 + 10413 = 10511.
		For lPosicao = 1 To 15
			LGN_fCalculaHashUsuario = LGN_fCalculaHashUsuario + (Asc(Mid(lAuxUsrID, lPosicao, 1)) - 33) * lPosicao
			VB6Methods.DoEvents6()
		Next lPosicao
Final: 
		Exit Function
TrataErro: 
		lRetorno = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: Calcula Hash do Usuario", 0)
		Resume Final
	End Function
	
	''' <summary>
	''' Shows fIncSenha modally and returns whatever mlocUsrSenha holds afterwards. The callers
	''' treat "" as no entry.
	''' </summary>
	Private Function fSenhaNova() As String
		fIncSenha.Show(1, Nothing)
		VB6Methods.DoEvents6()
		fSenhaNova = mlocUsrSenha
	End Function
	
	
	''' <summary>
	''' Reads a parameter text from the global (pTipo 0), company (1) or branch (2) parameter table
	''' by sequence number, trimmed, into rParam. Returns True even when no row is found or pTipo is
	''' unknown. Errors show a MsgBox instead of going through oErr.
	''' </summary>
	Private Function CR_fGetParametrosSistema(ByVal pTipo As Short, ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pNroParam As Short, ByRef rParam As String) As Boolean
		Dim lRc As ADODB.Recordset = Nothing
		On Error GoTo TrataErro
		Dim lProcName As String = ""
		Dim lQry As String = ""
		
		CR_fGetParametrosSistema = False
		rParam = ""
		If pTipo = 0 Then
			lQry = "SELECT * FROM PARAMETRO_GLOBAL WHERE parGloNroSequencial=" & CStr(pNroParam)
			lRc = mlocBDADO.Execute(lQry, , 0)
			If Not lRc.EOF Then
				rParam = Trim("" & lRc.Fields("parGloConteudoParam").Value)
			End If
		ElseIf pTipo = 1 Then 'Empresa
			lQry = "SELECT * FROM PARAMETRO_EMPRESA WHERE parEmpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
			lQry = lQry & " AND parEmpNroSequencial=" & CStr(pNroParam)
			lRc = mlocBDADO.Execute(lQry, , 0)
			If Not lRc.EOF Then
				rParam = Trim("" & lRc.Fields("parEmpConteudoParam").Value)
			End If
		ElseIf pTipo = 2 Then 'Filial
			lQry = "SELECT * FROM PARAMETRO_FILIAL WHERE parFilCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
			lQry = lQry & " AND parFilNroFilial = " & CStr(pNroFilial)
			lQry = lQry & " AND parFilNroSequencial=" & CStr(pNroParam)
			lRc = mlocBDADO.Execute(lQry, , 0)
			If Not lRc.EOF Then
				rParam = Trim("" & lRc.Fields("parFilConteudoParam").Value)
			End If
		End If
		' Reaching this line means the query ran; a missing row still leaves rParam "" and True.
		CR_fGetParametrosSistema = True
Final: 
		' Closes only an open recordset, so the cleanup also works when the error happened before
		' Execute returned.
		If ((Not lRc Is Nothing) AndAlso (lRc.State = 1)) Then
			lRc.Close()
		End If
		lRc = Nothing
		Exit Function
TrataErro: 
		lProcName = "CR_fGetParametrosSistema"
		VB6Methods.MsgBox6(CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.Critical, lProcName)
		Resume Final
	End Function
End Class
