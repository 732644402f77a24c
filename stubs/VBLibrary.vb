' Stand-in for VBLibrary, the VB6 support library of the migration (it can't be had): the forms,
' controls, constants and VB6 functions that TelviVik calls, on Windows Forms with VB6 semantics.
' It hands on to Microsoft.VisualBasic where that does the work.

Namespace VBLibrary

    Namespace VBRUN
        Public Enum CheckBoxConstants As Short
            vbUnchecked = 0
            vbChecked = 1
        End Enum

        ' The forms spell the VB6 fixed single border two ways.
        Public Enum FormBorderStyleConstants As Short
            FixedSingle = 1
            Fixed_Single = 1
        End Enum
    End Namespace

    Public Enum VB6BackStyleConstants As Short
        Transparent = 0
        VB6Transparent = 0
    End Enum

    Public Enum VB6AppearanceConstants As Short
        vbFlat = 0
        VB6Flat = 0
        Flat = 0
    End Enum

    Public Enum VB6BorderStyleConstants As Short
        Fixed = 1
        VB6FixedSingle = 1
    End Enum

    ''' <summary>Names the VB6 class (ProgId) that a migrated class stood for.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class VB6ObjectAttribute
        Inherits Attribute
        Public ReadOnly ProgId As String
        Public Sub New(ByVal progId As String)
            Me.ProgId = progId
        End Sub
    End Class

    ''' <summary>A VB6 form: modal Show, Unload with QueryUnload and Unload, VB6 key events.</summary>
    Public Class VB6Form
        Inherits Form

        Private mUnloadMode As Short = 0 ' vbFormControlMenu unless Unload6 closes it

        Public Property ObjectIsInitializing As Boolean
        Public Property HelpContextID As Integer
        Public Property FillColor As Color
        Public Event QueryUnload(ByRef Cancel As Short, ByRef UnloadMode As Short)
        Public Event Unload(ByRef Cancel As Short)
        Public Shadows Event KeyPress(ByRef KeyAscii As Short)
        Public Shadows Event KeyUp(ByRef KeyCode As Short, ByRef Shift As Short)

        Protected Overridable Sub InitializeComponents()
        End Sub

        Public Shadows Property BorderStyle As VBRUN.FormBorderStyleConstants
            Get
                Return If(FormBorderStyle = FormBorderStyle.None, 0, VBRUN.FormBorderStyleConstants.FixedSingle)
            End Get
            Set(ByVal value As VBRUN.FormBorderStyleConstants)
                ' Any nonzero value gives FixedSingle, and the getter reports 1 for any border,
                ' whereas VB6 also has Sizable (2), Fixed Dialog (3) and tool-window styles.
                FormBorderStyle = If(value = 0, FormBorderStyle.None, FormBorderStyle.FixedSingle)
            End Set
        End Property

        Public Property MaxButton As Boolean
            Get
                Return MaximizeBox
            End Get
            Set(ByVal value As Boolean)
                MaximizeBox = value
            End Set
        End Property

        Public Property MinButton As Boolean
            Get
                Return MinimizeBox
            End Get
            Set(ByVal value As Boolean)
                MinimizeBox = value
            End Set
        End Property

        ''' <summary>VB6 Show: modal (1) waits until the form is unloaded; the unloaded form is disposed.</summary>
        Public Overloads Sub Show(ByVal Modal As Object, ByVal OwnerForm As Object)
            If CInt(Modal) = 1 Then
                ShowDialog(CType(OwnerForm, IWin32Window))
                If Not IsDisposed Then Dispose()
            Else
                Show(CType(OwnerForm, IWin32Window))
            End If
        End Sub

        Friend Sub UnloadFromCode()
            mUnloadMode = 1 ' vbFormCode
            If Visible Then Close() Else Dispose()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            Dim cancel As Short = 0
            ' UnloadMode is 0 for every close not started by Unload6, such as a Windows shutdown,
            ' where VB6 reports other modes like vbAppWindows (2).
            RaiseEvent QueryUnload(cancel, mUnloadMode)
            e.Cancel = cancel <> 0
            If Not e.Cancel Then RaiseEvent Unload(cancel)
            e.Cancel = cancel <> 0
            mUnloadMode = 0
            MyBase.OnFormClosing(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            Dim keyAscii As Short = AscW(e.KeyChar)
            RaiseEvent KeyPress(keyAscii)
            If keyAscii = 0 Then e.Handled = True Else e.KeyChar = ChrW(keyAscii)
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            Dim keyCode As Short = CShort(e.KeyCode)
            Dim shift As Short = CShort((If(e.Shift, 1, 0)) Or (If(e.Control, 2, 0)) Or (If(e.Alt, 4, 0)))
            RaiseEvent KeyUp(keyCode, shift)
            MyBase.OnKeyUp(e)
        End Sub
    End Class

    Public Class VB6TextBox
        Inherits TextBox

        Public Property HelpContextID As Integer
        Public Event Change()

        Public Sub SetFocus()
            Focus()
        End Sub

        Public Property SelStart As Integer
            Get
                Return SelectionStart
            End Get
            Set(ByVal value As Integer)
                SelectionStart = value
            End Set
        End Property

        Public Property SelLength As Integer
            Get
                Return SelectionLength
            End Get
            Set(ByVal value As Integer)
                SelectionLength = value
            End Set
        End Property

        Public Property PasswordChar_ As Char
            Get
                Return PasswordChar
            End Get
            Set(ByVal value As Char)
                PasswordChar = value
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent Change()
        End Sub
    End Class

    ''' <summary>A VB6 check box: setting Value to another value raises Click, as in VB6.</summary>
    Public Class VB6CheckBox
        Inherits CheckBox

        Public Property MaskColor As Color

        Public Property Value As VBRUN.CheckBoxConstants
            Get
                Return If(Checked, VBRUN.CheckBoxConstants.vbChecked, VBRUN.CheckBoxConstants.vbUnchecked)
            End Get
            Set(ByVal value As VBRUN.CheckBoxConstants)
                If value = Me.Value Then Exit Property
                Checked = (value = VBRUN.CheckBoxConstants.vbChecked)
                AutoCheck = False ' raise Click without the user-click toggle
                OnClick(EventArgs.Empty)
                AutoCheck = True
            End Set
        End Property
    End Class

    Public Class VB6CommandButton
        Inherits Button
    End Class

    Public Class VB6Label
        Inherits Label

        Private mBackStyle As VB6BackStyleConstants = 1
        Public Property Appearance As VB6AppearanceConstants

        ''' <summary>Transparent (0) lets the form's background show through the label.</summary>
        Public Property BackStyle As VB6BackStyleConstants
            Get
                Return mBackStyle
            End Get
            Set(ByVal value As VB6BackStyleConstants)
                mBackStyle = value
                ' Setting BackStyle back to 1 leaves BackColor transparent here, whereas VB6 keeps
                ' BackColor and paints it again.
                If value = VB6BackStyleConstants.Transparent Then BackColor = Color.Transparent
            End Set
        End Property

        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ' VB6 right-to-left reading order; it changes nothing on a system without bidirectional text.
        Public Shadows Property RightToLeft As Boolean
    End Class

    Public Class VB6PictureBox
        Inherits PictureBox

        Public Shadows Property BorderStyle As VB6BorderStyleConstants
            Get
                Return If(MyBase.BorderStyle = System.Windows.Forms.BorderStyle.None, 0, VB6BorderStyleConstants.Fixed)
            End Get
            Set(ByVal value As VB6BorderStyleConstants)
                MyBase.BorderStyle = If(value = 0, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property
    End Class

    Public Module VB6Methods
        Public Const vbFormControlMenu As Short = 0

        Public Function MsgBox6(ByVal Prompt As Object, ByVal Buttons As MsgBoxStyle, ByVal Title As Object) As MsgBoxResult
            Return MsgBox(Prompt, Buttons, Title)
        End Function

        ''' <summary>VB6 Unload: the form closes and is disposed, so its default instance loads anew.</summary>
        Public Sub Unload6(ByVal Form As VB6Form)
            Form.UnloadFromCode()
        End Sub

        Public Function Len6(ByVal Expression As Object) As Integer
            ' VB6 Len of Null gives Null; here a DBNull fails in CStr, and Nothing gives 0.
            Return Len(CStr(If(Expression, "")))
        End Function

        Public Sub DoEvents6()
            Application.DoEvents()
        End Sub

        Public Function IsNumeric6(ByVal Expression As Object) As Boolean
            Return IsNumeric(Expression)
        End Function

        ''' <summary>VB6 Format: in a date format "mm" is the month unless it follows an hour, and "hh" counts 24 hours.</summary>
        Public Function Format6(ByVal Expression As Object, ByVal Style As String, ByVal DayOfWeek As Integer, ByVal WeekOfYear As Integer) As String
            If TypeOf Expression Is Date Then
                ' With any h in the style, every m stays minutes, so the month in "dd/mm/yyyy
                ' hh:mm" comes out as minutes, unlike VB6; DayOfWeek and WeekOfYear are ignored.
                Style = If(Style.Contains("h"), Style.Replace("h", "H"), Style.Replace("m", "M"))
            End If
            Return Strings.Format(Expression, Style)
        End Function

        Public Function String6(ByVal Number As Integer, ByVal Character As Object) As String
            ' A number is taken as text, so String6(3, 42) gives "444", whereas VB6 String reads
            ' it as a character code and gives "***".
            Return StrDup(Number, CStr(Character))
        End Function
    End Module

    Public Module VB6VariantMethods
        Public Function IsNull6(ByVal Expression As Object) As Boolean
            Return IsDBNull(Expression)
        End Function

        Public Function DateDiff6(ByVal Interval As String, ByVal Date1 As Object, ByVal Date2 As Object, ByVal DayOfWeek As FirstDayOfWeek, ByVal WeekOfYear As FirstWeekOfYear) As Long
            Return DateDiff(Interval, Date1, Date2, DayOfWeek, WeekOfYear)
        End Function

        Public Function Chr6(ByVal CharCode As Integer) As String
            Return Chr(CharCode)
        End Function
    End Module

    Public Module VB6Support
        Public Function Weekday6(ByVal DateValue As Date, ByVal DayOfWeek As FirstDayOfWeek) As Integer
            Return Weekday(DateValue, DayOfWeek)
        End Function
    End Module

End Namespace
