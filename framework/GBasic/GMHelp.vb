''' <summary>
''' The help file of a part, and its topics.
''' </summary>
Public Class GMHelp

    Public FileName As String = ""

    Public Sub DisplayTopic(ByVal hWnd As Integer, ByVal Topic As String)
        System.Windows.Forms.Help.ShowHelp(Nothing, FileName, System.Windows.Forms.HelpNavigator.Topic, Topic)
    End Sub

End Class
