' The calling program of the suite, in short: it creates the login manager as COM callers do,
' points it at the database, logs the operator in, prints the profile and logs out.
Module Program

    Sub Main()
        ' The connection string comes from the environment; by default the local database.
        Dim conexao As String = Environment.GetEnvironmentVariable("TELVIVIK_CONEXAO")
        If String.IsNullOrEmpty(conexao) Then
            conexao = "Driver={PostgreSQL Unicode};Server=localhost;Port=5432;Database=telvivik;Uid=telvivik;Pwd=telvivik;"
        End If

        Dim gerenciador As Object = CreateObject("TelviVik.CRGerenciadorLogin")
        gerenciador.CR_BDCnxStr = conexao
        gerenciador.CR_BDClasse = 0
        gerenciador.CR_NroModulo = 1
        gerenciador.CR_NomeEstacao = Environment.MachineName

        Dim perfil As Object = gerenciador.CR_LoginOperador()
        If perfil Is Nothing OrElse perfil.CR_UserID = "" Then
            Console.WriteLine("Login cancelado.")
        Else
            Console.WriteLine("Usuário: " & perfil.CR_UserID)
            Console.WriteLine("Perfil: " & perfil.CR_UserNomeNivel & " (nível " & perfil.CR_UserNivel & ")")
            Console.WriteLine("Privilégios: " & perfil.CR_UserPrivilegioNivel)
            Console.WriteLine("Estação: " & gerenciador.CR_NroEstacao)
            gerenciador.CR_EfetuaLogout()
            Console.WriteLine("Logout efetuado.")
        End If
    End Sub

End Module
