''' <summary>
''' A masked edit box. Mask takes the masked-edit syntax (# digit, A alphanumeric, &gt; upper
''' case, ...; Nothing: free text up to MaxLength). Text holds what was typed, with the prompt and
''' literal characters when PromptInclude. Without UpperLower the letters typed are upper case.
''' Change is raised on every change of the content, but not while the designer sets it up
''' (between BeginInit and EndInit).
''' </summary>
Public Class GMask
    Inherits MaskedTextBox
    Implements System.ComponentModel.ISupportInitialize

    Private m_MaxLength As Short
    Private m_UpperLower As Boolean = True
    Private m_Initializing As Boolean

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)

    Public Shadows Property Mask() As String
        Get
            Return MyBase.Mask
        End Get
        Set(ByVal Value As String)
            MyBase.Mask = If(Value, "")
        End Set
    End Property

    Public Property PromptInclude() As Boolean
        Get
            Return TextMaskFormat = MaskFormat.IncludePromptAndLiterals
        End Get
        Set(ByVal Value As Boolean)
            TextMaskFormat = If(Value, MaskFormat.IncludePromptAndLiterals, MaskFormat.ExcludePromptAndLiterals)
        End Set
    End Property

    ' Longest free text; 0 is no limit
    Public Shadows Property MaxLength() As Short
        Get
            Return m_MaxLength
        End Get
        Set(ByVal Value As Short)
            m_MaxLength = Value
        End Set
    End Property

    Public Shadows Property PasswordChar() As String
        Get
            Return If(MyBase.PasswordChar = vbNullChar, "", CStr(MyBase.PasswordChar))
        End Get
        Set(ByVal Value As String)
            MyBase.PasswordChar = If(String.IsNullOrEmpty(Value), vbNullChar, Value(0))
        End Set
    End Property

    Public Property UpperLower() As Boolean
        Get
            Return m_UpperLower
        End Get
        Set(ByVal Value As Boolean)
            m_UpperLower = Value
        End Set
    End Property

    Public Property GEnabled() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set
    End Property

    ' 0: none, 1: single line
    Public Shadows Property BorderStyle() As Short
        Get
            Return If(MyBase.BorderStyle = System.Windows.Forms.BorderStyle.None, 0S, 1S)
        End Get
        Set(ByVal Value As Short)
            MyBase.BorderStyle = If(Value = 0, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.Fixed3D)
        End Set
    End Property

    Public Property FontBold() As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal Value As Boolean)
            Font = New Font(Font, If(Value, Font.Style Or FontStyle.Bold, Font.Style And Not FontStyle.Bold))
        End Set
    End Property

    Public Property FontSize() As Short
        Get
            Return CShort(Font.SizeInPoints)
        End Get
        Set(ByVal Value As Short)
            Font = New Font(Font.FontFamily, Value, Font.Style)
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not m_UpperLower Then e.KeyChar = Char.ToUpper(e.KeyChar)
        If MyBase.Mask = "" AndAlso m_MaxLength > 0 AndAlso Not Char.IsControl(e.KeyChar) AndAlso TextLength - SelectionLength >= m_MaxLength Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        If Not m_Initializing Then RaiseEvent Change(Me, e)
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        m_Initializing = True
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        m_Initializing = False
    End Sub

End Class
