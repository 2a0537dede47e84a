''' <summary>
''' A hidden host form: it hides itself on load and, when closed, tells TSK to exit if TSK was
''' created.
''' </summary>
Public Class frmGTSKPhoto

    Private Sub frmGTSKPhoto_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If TSK IsNot Nothing Then TSK.ExitTsk()
    End Sub

    Private Sub frmGTSKPrinting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Hide()
    End Sub
End Class
