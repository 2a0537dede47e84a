''' <summary>
''' Holder of the keycard module; every holder hands out the same process-wide GGSDKeyD.
''' </summary>
Public Class GSDKDGlobal

    Private Shared ReadOnly m_GSDKD As New GGSDKeyD

    Public ReadOnly Property GSDKD() As GGSDKeyD
        Get
            Return m_GSDKD
        End Get
    End Property

End Class

''' <summary>
''' The keycard module: encoding rests on the print parameters of the general database.
''' </summary>
Public Class GGSDKeyD

    ''' <summary>
    ''' Opens the general database (GData) the print parameters are read from; later calls change
    ''' nothing.
    ''' </summary>
    Public Function Init() As Boolean
        Return (New GData.GDGlobal).GD.Init()
    End Function

End Class
