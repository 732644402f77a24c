''' <summary>
''' Answers the library's modal dialogs in the planned order, from a timer on the test's thread, as a
''' person would: typing into the boxes and pressing the buttons. A dialog out of plan is recorded
''' and closed.
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Private ReadOnly mPassos As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Private mUltimo As Form
    Public ReadOnly Inesperados As New List(Of String)
    Public ReadOnly Mensagens As New List(Of String)

    Public Sub New()
        mTimer.Start()
    End Sub

    Public ReadOnly Property Pendentes As String()
        Get
            Return mPassos.Select(Function(p) p.Key).ToArray()
        End Get
    End Property

    Public Function Passo(ByVal form As String, ByVal acao As Action(Of Form)) As Dialogos
        mPassos.Enqueue(New KeyValuePair(Of String, Action(Of Form))(form, acao))
        Return Me
    End Function

    ''' <summary>fLogin: the user (unless Nothing) and the password, then Continua.</summary>
    Public Function Login(ByVal usuario As String, ByVal senha As String, Optional ByVal confere As Action(Of Form) = Nothing) As Dialogos
        Return Passo("fLogin", Sub(f)
                                   If confere IsNot Nothing Then confere(f)
                                   If usuario IsNot Nothing Then Caixa(f, "UserIdTextBox").Text = usuario
                                   Caixa(f, "PasswordTextBox").Text = senha
                                   Botao(f, "cmdOK").PerformClick()
                               End Sub)
    End Function

    ''' <summary>fIncSenha or fIncSenhaDic: the new password and its confirmation, then Continua.</summary>
    Public Function NovaSenha(ByVal senha As String, Optional ByVal confirmacao As String = Nothing, Optional ByVal form As String = "fIncSenha") As Dialogos
        Return Passo(form, Sub(f)
                               Caixa(f, "txtSenha").Text = senha
                               Caixa(f, "txSenhaConf").Text = If(confirmacao, senha)
                               Botao(f, "cmdContinua").PerformClick()
                           End Sub)
    End Function

    Public Function Cancela(ByVal form As String) As Dialogos
        Return Passo(form, Sub(f) Botao(f, "cmdCancela").PerformClick())
    End Function

    ''' <summary>A message box, answered with the given button.</summary>
    Public Function Mensagem(Optional ByVal resposta As DialogResult = DialogResult.OK) As Dialogos
        Return Passo("MessageBoxForm", Sub(f) f.DialogResult = resposta)
    End Function

    Public Shared Function Caixa(ByVal f As Form, ByVal nome As String) As TextBox
        Return CType(f.Controls.Find(nome, True).Single(), TextBox)
    End Function

    Public Shared Function Botao(ByVal f As Form, ByVal nome As String) As Button
        Return CType(f.Controls.Find(nome, True).Single(), Button)
    End Function

    Private Sub Tick() Handles mTimer.Tick
        Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible)
        If f Is Nothing OrElse f Is mUltimo Then Return
        mUltimo = f
        Dim tipo As String = f.GetType().Name
        If tipo = "MessageBoxForm" Then Mensagens.Add(TextoDaMensagem(f))
        ' The answer is posted, not run here, so that a dialog it opens gets its own answer.
        If mPassos.Count > 0 AndAlso mPassos.Peek().Key = tipo Then
            Dim acao As Action(Of Form) = mPassos.Dequeue().Value
            f.BeginInvoke(Sub() acao(f))
        Else
            Inesperados.Add(tipo & " " & f.Text)
            f.BeginInvoke(Sub() f.DialogResult = DialogResult.Cancel)
        End If
    End Sub

    Private Shared Function TextoDaMensagem(ByVal f As Form) As String
        Dim campo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(campo Is Nothing, f.Text, CStr(campo.GetValue(f)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
