''' <summary>
''' Holder of the rights and services framework (GSafe); every holder hands out the same GGSafe.
''' </summary>
Public Class GSGlobal
    Private Shared mGSA As New GGSafe

    Public ReadOnly Property GSA() As GGSafe
        Get
            Return mGSA
        End Get
    End Property
End Class
