'----------------------------------------------------------------------------------------------
' GMask : masked edit box (MaskedTextBox, whose mask characters # A > / match the VB6 masks the
' forms use; no mask: free text). With PromptInclude, Text keeps the prompt characters of the
' positions left empty (as "__/__/____"). Change is raised on every change of the content, but
' not while the designer sets it up (between BeginInit and EndInit).
'----------------------------------------------------------------------------------------------
Public Class GMask
    Inherits MaskedTextBox
    Implements System.ComponentModel.ISupportInitialize

    Public UpperLower As Boolean
    Private m_Initializing As Boolean

    Public Event Change(ByVal sender As Object, ByVal e As EventArgs)

    Public Property PromptInclude() As Boolean
        Get
            Return TextMaskFormat = MaskFormat.IncludePromptAndLiterals
        End Get
        Set(ByVal Value As Boolean)
            TextMaskFormat = If(Value, MaskFormat.IncludePromptAndLiterals, MaskFormat.IncludeLiterals)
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

    Public Property FontBold() As Boolean
        Get
            Return Font.Bold
        End Get
        Set(ByVal Value As Boolean)
            Font = New System.Drawing.Font(Font, If(Value, System.Drawing.FontStyle.Bold, System.Drawing.FontStyle.Regular))
        End Set
    End Property

    Public Property FontSize() As Short
        Get
            Return CShort(Font.Size)
        End Get
        Set(ByVal Value As Short)
            Font = New System.Drawing.Font(Font.FontFamily, Value, Font.Style)
        End Set
    End Property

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
