''' <summary>
''' A configured customer display: Param names its port, e.g. "COM3".
''' </summary>
Public Class GDisplay

    Private ReadOnly m_Param As String

    Public Sub New(ByVal Param As String)
        m_Param = If(Param, "")
    End Sub

    Public ReadOnly Property Param() As String
        Get
            Return m_Param
        End Get
    End Property

End Class
