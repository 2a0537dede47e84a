''' <summary>
''' A customer display driver: the host creates it with the display's record, calls Init, then
''' Display and Clear, and Dispose at the end.
''' </summary>
Public MustInherit Class GDisplayDriver

    Protected m_Display As GDisplay

    Protected Sub New(ByVal Display As GDisplay)
        m_Display = Display
    End Sub

    Public MustOverride Function Init() As Boolean

    ''' <summary>
    ''' Shows two lines.
    ''' </summary>
    Public MustOverride Function Display(ByVal Line1 As String, ByVal Line2 As String) As Boolean

    Public MustOverride Function Clear() As Boolean

    Public MustOverride Sub Dispose()

End Class
