''' <summary>
''' The state of the print head: its temperature against its set point and its resistance.
''' </summary>
Friend Class frmThermalHeadStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled with the error name or the two readings each time ShowStatus runs.
    ''' </summary>
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private WithEvents cmdClose As New Button With {.Dock = DockStyle.Bottom, .Text = "OK"}
    ''' <summary>
    ''' Triggers ShowStatus once a second (1000 ms) while the form is open.
    ''' </summary>
    Private WithEvents tmrRefresh As New Timer With {.Interval = 1000}

    Public Sub New()
        Text = "GSD360"
        ClientSize = New Size(260, 90)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(lblStatus)
        Controls.Add(cmdClose)
        AcceptButton = cmdClose
        ' Shows a first reading at once instead of waiting for the first tick.
        ShowStatus()
        tmrRefresh.Start()
    End Sub

    ''' <summary>
    ''' When the read fails, the label shows the name of the returned error code. When it succeeds,
    ''' it shows the current temperature, the set point and the "KA 3" parameter read from the same
    ''' device.
    ''' </summary>
    Private Sub ShowStatus()
        Dim Current As Integer, SetPoint As Integer
        Dim rc As GKDLibCS.CO_ERROR = GGlobal.GetCo370().CO_ReadHeadTemperature(Current, SetPoint)
        If rc <> GKDLibCS.CO_ERROR.CO_ERROR_None Then
            lblStatus.Text = rc.ToString()
        Else
            lblStatus.Text = "Temperature: " & Current & " °C / " & SetPoint & " °C" & vbCrLf & "Resistance: " & GGlobal.GetCo370().GetParameter("KA 3")
        End If
    End Sub

    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrRefresh.Tick
        ShowStatus()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        ' Stops the timer so no further tick calls ShowStatus on the closing form.
        tmrRefresh.Stop()
        Close()
    End Sub

End Class
