' Stand-in for CRSql80, the suite's SQL macro translator, which can't be had here. It turns the
' macros of TelviVik's SQL into the SQL of the one database served here (PostgreSQL):
' $[text] a string literal (quotes doubled), @dd/mm/yyyy a date literal (@ with no date is NULL),
' %n a number.

Imports System.Text
Imports System.Text.RegularExpressions

Namespace CRSql80

    Public Class CRSql
        Private Shared ReadOnly DateMacro As New Regex("\G@(\d{1,2})/(\d{1,2})/(\d{4})")
        Private Shared ReadOnly NumberMacro As New Regex("\G%(-?[0-9]+(\.[0-9]+)?)")

        Public Property CR_DBClasse As Short
        Public ReadOnly Property CR_SQLGerado As String = ""
        Public ReadOnly Property CR_MsgErro As String = ""

        ''' <summary>Translates pSQL into CR_SQLGerado; False, with CR_MsgErro, when a macro is malformed.</summary>
        Public Function CR_Traduz(ByVal pSQL As String, ByVal pFlag As Boolean) As Boolean
            Dim sql As New StringBuilder
            Dim i As Integer = 0
            _CR_MsgErro = ""
            _CR_SQLGerado = pSQL
            While i < pSQL.Length
                Dim c As Char = pSQL(i)
                If c = "$"c AndAlso i + 1 < pSQL.Length AndAlso pSQL(i + 1) = "["c Then
                    Dim fim As Integer = pSQL.IndexOf("]"c, i + 2)
                    If fim < 0 Then Return Falha("Literal $[ sem ]: " & pSQL.Substring(i))
                    sql.Append("'").Append(pSQL.Substring(i + 2, fim - i - 2).Replace("'", "''")).Append("'")
                    i = fim + 1
                ElseIf c = "@"c Then
                    Dim m As Match = DateMacro.Match(pSQL, i)
                    If m.Success Then
                        Dim d As Date
                        If Not Date.TryParseExact(m.Value.Substring(1), "d/M/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return Falha("Data inválida: " & m.Value)
                        sql.Append(d.ToString("\'yyyy-MM-dd\'"))
                        i += m.Length
                    ElseIf i + 1 = pSQL.Length OrElse Not Char.IsDigit(pSQL(i + 1)) Then
                        sql.Append("NULL")
                        i += 1
                    Else
                        Return Falha("Data inválida: " & pSQL.Substring(i))
                    End If
                ElseIf c = "%"c Then
                    Dim m As Match = NumberMacro.Match(pSQL, i)
                    If Not m.Success Then Return Falha("Número inválido: " & pSQL.Substring(i))
                    sql.Append(m.Groups(1).Value)
                    i += m.Length
                Else
                    sql.Append(c)
                    i += 1
                End If
            End While
            _CR_SQLGerado = sql.ToString()
            Return True
        End Function

        Private Function Falha(ByVal msg As String) As Boolean
            _CR_MsgErro = msg
            Return False
        End Function
    End Class

End Namespace
