Public Module GDeclaration

    ''' <summary>
    ''' Numbers of the global texts in G7Path\Message\GUI.mdb (domain 0).
    ''' </summary>
    Public Enum EGGUIDglobalMessages
        EcmdClose = 0
        eglobalMessageDlgClose = EcmdClose
        eglobalMessageClear = 1
        eglobalMessageDlgPrint = 2
        EGGClear = eglobalMessageClear
        EGGOK = 3
        EGGCancel = 4
    End Enum

End Module

''' <summary>
''' Holder of the user-interface object; every holder hands out the same process-wide GGUI.
''' </summary>
Public Class GUIGlobal

    Private Shared ReadOnly m_GU As New GGUI

    Public ReadOnly Property GU() As GGUI
        Get
            Return m_GU
        End Get
    End Property

End Class

Public Class GGUI

    Private ReadOnly m_Translator As New GTranslator

    ''' <summary>
    ''' Loads the global texts; later calls change nothing.
    ''' </summary>
    Public Function Init() As Boolean
        Return m_Translator.Init()
    End Function

    Public ReadOnly Property Translator() As GTranslator
        Get
            Return m_Translator
        End Get
    End Property

    ''' <summary>
    ''' The icon embedded in Asm whose resource name is Name or ends with "." and Name.
    ''' </summary>
    Public Shared Function LoadIconFromAssembly(ByVal Name As String, ByVal Asm As System.Reflection.Assembly) As System.Drawing.Icon
        For Each Resource As String In Asm.GetManifestResourceNames()
            If Resource = Name OrElse Resource.EndsWith("." & Name) Then
                Using s As System.IO.Stream = Asm.GetManifestResourceStream(Resource)
                    Return New System.Drawing.Icon(s)
                End Using
            End If
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' The global texts of the user interface, read from G7Path\Message\GUI.mdb at first use.
''' </summary>
Public Class GTranslator

    Private m_Messages As GBasic.GMMessage

    Friend Function Init() As Boolean
        If m_Messages IsNot Nothing Then Return True
        Dim GB As GBasic.GGBasic = (New GBasic.GBGlobal).GB
        Dim Messages As New GBasic.GMMessage
        If Not Messages.Init(GB.ConcatDirectoryFile(GB.G7Path, "Message\GUI.mdb")) Then Return False
        m_Messages = Messages
        Return True
    End Function

    Public Function GetGlobalMessage(ByVal Id As GDeclaration.EGGUIDglobalMessages) As String
        If Not Init() Then Return ""
        Return m_Messages.FindMessage(0, Id)
    End Function

End Class

Public Class GMessageBox

    Public Shared Function RetryCancel(ByVal Text As String, ByVal Title As String) As MsgBoxResult
        Return MsgBox(Text, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation, Title)
    End Function

End Class

Public Class GErrorMessage

    ''' <summary>
    ''' Shows the framework error, with Extra after it.
    ''' </summary>
    Public Shared Sub Display(ByVal Err As GBasic.GError, ByVal bFlag As Boolean, ByVal Extra As String)
        MsgBox(Err.ToString() & If(Extra = "", "", vbNewLine & Extra), MsgBoxStyle.Exclamation)
    End Sub

End Class
