''' <summary>
''' Shown while the print head warms up to the temperature the parameters ask for.
''' </summary>
Friend Class frmWait
    Inherits System.Windows.Forms.Form

    ' Au-delà, l'impression est tentée quand même et la tête refusera si elle est trop froide
    Private Const MaxWait As Integer = 30000

    Private ReadOnly lblTemperature As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Private Sub New()
        Text = "GSD360"
        ClientSize = New Size(260, 60)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ControlBox = False
        Controls.Add(lblTemperature)
    End Sub

    ''' <summary>
    ''' Waits until the head reaches the minimum temperature of the parameters (its set point less
    ''' 3), at most 30 seconds, showing the temperature meanwhile.
    ''' </summary>
    Public Shared Sub CheckTemperature()
        Dim Minimum As New GParam
        Minimum.LoadDefaultValues()
        Dim Current As Integer, SetPoint As Integer
        Dim Start As Integer = GGlobal.GetTickCount()
        Using f As New frmWait
            f.Show()
            Do
                If GGlobal.GetCo370().CO_ReadHeadTemperature(Current, SetPoint) <> GKDLibCS.CO_ERROR.CO_ERROR_None Then Exit Do
                If Current >= Minimum.MinTemperature Then Exit Do
                f.lblTemperature.Text = Current & " / " & Minimum.MinTemperature & " °C"
                Application.DoEvents()
                Threading.Thread.Sleep(250)
            Loop While GGlobal.GetTickCount() - Start < MaxWait
        End Using
    End Sub

End Class
