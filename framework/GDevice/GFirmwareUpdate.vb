''' <summary>
''' A device that can install firmware files.
''' </summary>
Public Interface IFirmwareUpdatable
    ''' <summary>The updates on offer; Nothing when there is none.</summary>
    Function QueryFirmwareUpdates() As GFirmwareUpdate()
    Function ApplyFirmwareUpdate(ByVal Update As GFirmwareUpdate) As Boolean
    Function GetFirmwareUpdateProgress() As FirmwareUpdateProgress
End Interface

Public Enum FirmwareDownloadStateEnum
    Indeterminated
    Downloading
    ApplyingFirmware
End Enum

''' <summary>
''' One firmware file on offer; Name is what the user sees (the file name when none is given).
''' </summary>
Public Class GFirmwareUpdate

    Public ReadOnly Filename As String
    Public ReadOnly Name As String

    Public Sub New(ByVal Filename As String)
        Me.New(Filename, System.IO.Path.GetFileName(Filename))
    End Sub

    Public Sub New(ByVal Filename As String, ByVal Name As String)
        Me.Filename = Filename
        Me.Name = Name
    End Sub

End Class

Public Class FirmwareUpdateProgress

    Public ReadOnly Percent As Integer
    Public ReadOnly State As FirmwareDownloadStateEnum

    Public Sub New(ByVal Percent As Integer, ByVal State As FirmwareDownloadStateEnum)
        Me.Percent = Percent
        Me.State = State
    End Sub

End Class

''' <summary>
''' An update together with the driver of the device it is for.
''' </summary>
Public Class FirmwareUpdateWithDevice

    Public ReadOnly Driver As GPrinterDriver
    Public ReadOnly Update As GFirmwareUpdate

    Public Sub New(ByVal Driver As GPrinterDriver, ByVal Update As GFirmwareUpdate)
        Me.Driver = Driver
        Me.Update = Update
    End Sub

    Public Overrides Function ToString() As String
        Return Driver.Printer.PrinterName & " - " & Update.Name
    End Function

End Class

''' <summary>
''' The firmware dialog: lists the updates on offer (all checked) and installs the checked ones
''' one after the other, showing the device's progress while each runs.
''' </summary>
Public Class frmFirmwareUpdate
    Inherits Form

    Private ReadOnly lstUpdates As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly prgUpdate As New ProgressBar With {.Dock = DockStyle.Bottom}
    Private WithEvents cmdUpdate As New Button With {.Dock = DockStyle.Bottom, .Text = "Update"}

    Private Sub New(ByVal Updates() As FirmwareUpdateWithDevice)
        Text = "Firmware"
        Controls.Add(lstUpdates)
        Controls.Add(prgUpdate)
        Controls.Add(cmdUpdate)
        For Each u As FirmwareUpdateWithDevice In Updates
            lstUpdates.Items.Add(u, True)
        Next
    End Sub

    ''' <summary>
    ''' Offers the updates; in AutoRun all are installed without asking.
    ''' </summary>
    Public Shared Sub UpdateFirmwares(ByVal Updates() As FirmwareUpdateWithDevice, ByVal bAutoRun As Boolean)
        Using f As New frmFirmwareUpdate(Updates)
            If bAutoRun Then
                f.Show()
                f.ApplyChecked()
            Else
                f.ShowDialog()
            End If
        End Using
    End Sub

    Public Shared Function UpdateSingleFirmware(ByVal Driver As GPrinterDriver, ByVal Update As GFirmwareUpdate) As Boolean
        Using f As New frmFirmwareUpdate(New FirmwareUpdateWithDevice() {New FirmwareUpdateWithDevice(Driver, Update)})
            f.Show()
            Return f.ApplyChecked()
        End Using
    End Function

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        ApplyChecked()
        Close()
    End Sub

    ''' <summary>
    ''' True when every checked update was installed.
    ''' </summary>
    Private Function ApplyChecked() As Boolean
        Dim bAllOk As Boolean = True
        cmdUpdate.Enabled = False
        For Each u As FirmwareUpdateWithDevice In lstUpdates.CheckedItems
            Dim Device As IFirmwareUpdatable = CType(u.Driver, IFirmwareUpdatable)
            Dim bOk As Boolean
            Dim Worker As New System.Threading.Thread(Sub() bOk = Device.ApplyFirmwareUpdate(u.Update))
            Worker.Start()
            While Worker.IsAlive
                Dim Progress As FirmwareUpdateProgress = Device.GetFirmwareUpdateProgress()
                If Progress IsNot Nothing Then prgUpdate.Value = Math.Max(0, Math.Min(100, Progress.Percent))
                Application.DoEvents()
                Worker.Join(100)
            End While
            bAllOk = bAllOk And bOk
        Next
        Return bAllOk
    End Function

End Class
