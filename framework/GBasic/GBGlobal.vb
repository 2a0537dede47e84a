''' <summary>
''' Holder of the framework object. Every part keeps one holder in its UpgradeSupport module; all
''' holders hand out the same process-wide GGBasic, so a driver sees what its host initialised.
''' </summary>
Public Class GBGlobal

    Private Shared ReadOnly m_GB As New GGBasic

    Public ReadOnly Property GB() As GGBasic
        Get
            Return m_GB
        End Get
    End Property

End Class
