''' <summary>
''' Helper of a form of the programs.
''' </summary>
Public Class GForm

    Public Frm As System.Windows.Forms.Form

    Public Sub CenterScreen()
        Dim Area As System.Drawing.Rectangle = System.Windows.Forms.Screen.FromControl(Frm).WorkingArea
        Frm.Location = New System.Drawing.Point(Area.Left + (Area.Width - Frm.Width) \ 2, Area.Top + (Area.Height - Frm.Height) \ 2)
    End Sub

End Class
