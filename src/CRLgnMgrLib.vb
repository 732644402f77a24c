' Module-wide shared objects; the password form reads LGN for password rules and reports
' validation failures through oErr.
Imports CRLogSvr80
Imports VBLibrary.VB6Helpers


Friend Module CRLgnMgrLib
    Public oLgnAtivo As CRLogSvr80.CRLogin
    Public oSql As New CRSql80.CRSql
    Public oLGN As o77Login
    Public oLgnSvr As New CRLogSvr80.CRLoginServer
    Public LGN As o77Login
    Public oErr As New CRErro80.CRGerenciadorDeErros
End Module
