' Stand-in for CRLogSvr80, the suite's login server, which can't be had here: a plain in-process
' holder of the one active session.

Namespace CRLogSvr80

    Public Class CRLogin
        Public Property UsrID As String = ""
        Public Property UsrNivel As Short
        Public Property NroEstacao As Short
        Public Property CodEmpresa As String = ""
    End Class

    Public Class CRLoginServer
        Private Shared ReadOnly Ativo As New CRLogin

        Public Function GetLoginAtivo() As CRLogin
            Return Ativo
        End Function

        Public Sub Logout()
            Ativo.UsrID = ""
            Ativo.UsrNivel = 0
            Ativo.NroEstacao = 0
            Ativo.CodEmpresa = ""
        End Sub
    End Class

End Namespace
