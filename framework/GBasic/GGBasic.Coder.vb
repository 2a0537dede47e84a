Partial Public Class GGBasic

    ''' <summary>
    ''' Code of the active season ([Season] Active of Workstation.INI); "" when none is set.
    ''' </summary>
    Public ReadOnly Property ActiveSeasonCode() As String
        Get
            Dim s As String = ""
            Settings.ReadString("Season", "Active", "", s, False)
            Return s
        End Get
    End Property

    ''' <summary>
    ''' The working folder of the program, offered by its save dialogs.
    ''' </summary>
    Public ReadOnly Property GCurrentPath() As String
        Get
            Return Directory.GetCurrentDirectory()
        End Get
    End Property

    ''' <summary>
    ''' Records a start-up error as the framework's last error; it is also shown unless the
    ''' framework was started in batch mode.
    ''' </summary>
    Public Sub ErrorInitMessage(ByVal Message As String, ByVal ClassName As String, ByVal MethodName As String)
        m_Error.InitWithString(Message, GDeclaration.EErrorLevel.Error, ClassName, MethodName, "", "", 0)
        Console.Error.WriteLine(m_Error.ToString())
        If Not m_Batch Then MsgBox(m_Error.ToString(), MsgBoxStyle.Exclamation)
    End Sub

End Class
