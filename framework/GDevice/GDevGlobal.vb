''' <summary>
''' Holder of the device manager; every holder hands out the same process-wide GGDevice.
''' </summary>
Public Class GDevGlobal

    Private Shared ReadOnly m_GDev As New GGDevice

    Public ReadOnly Property GDev() As GGDevice
        Get
            Return m_GDev
        End Get
    End Property

End Class
