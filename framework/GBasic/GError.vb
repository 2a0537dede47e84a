''' <summary>
''' The framework's last error (GGBasic.Error): what happened, where, and the system's own text.
''' </summary>
Public Class GError

    ''' <summary>
    ''' The text part of an error.
    ''' </summary>
    Public Class GErrorText
        Public Message As String = ""
    End Class

    Private ReadOnly m_Message As New GErrorText
    Public Level As GDeclaration.EErrorLevel
    Public Info As String = ""
    Public System As String = ""
    Public ErrNumber As Integer
    Public [Class] As String = ""
    Public Method As String = ""

    Public ReadOnly Property Message() As GErrorText
        Get
            Return m_Message
        End Get
    End Property

    Public Sub InitWithString(ByVal Text As String, ByVal Level As GDeclaration.EErrorLevel, ByVal ClassName As String, ByVal MethodName As String, ByVal Info As String, ByVal SystemText As String, ByVal ErrNumber As Integer, Optional ByVal Extra As String = "")
        m_Message.Message = Text & Extra
        Me.Level = Level
        Me.Class = ClassName
        Me.Method = MethodName
        Me.Info = If(Info, "")
        Me.System = If(SystemText, "")
        Me.ErrNumber = ErrNumber
    End Sub

    ''' <summary>
    ''' An error whose text is message Number of Domain in the catalogue Messages.
    ''' </summary>
    Public Sub Init(ByVal Messages As GMMessage, ByVal Domain As Integer, ByVal Number As Integer, ByVal Level As GDeclaration.EErrorLevel, ByVal ClassName As String, ByVal MethodName As String, Optional ByVal Info As String = "")
        InitWithString(Messages.FindMessage(Domain, Number), Level, ClassName, MethodName, Info, "", 0)
    End Sub

    Public Overrides Function ToString() As String
        Return m_Message.Message & " <" & Info & "> " & System & " (" & ErrNumber & ") <" & [Class] & "." & Method & ">"
    End Function

End Class
