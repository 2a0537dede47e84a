'----------------------------------------------------------------------------------------------
' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which cannot
' be had here: the helpers of its VB6 module that the parts call, with VB6's meaning.
'----------------------------------------------------------------------------------------------
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' Twips (1/1440 inch) to pixels at the screen's horizontal resolution
        Public Function TwipsToPixelsX(ByVal X As Double) As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return CSng(X * g.DpiX / 1440)
            End Using
        End Function

    End Module

End Namespace
