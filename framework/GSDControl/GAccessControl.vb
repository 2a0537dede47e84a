'----------------------------------------------------------------------------------------------
' GAccessControl : the access-control module that makes the permissions of the tickets, and the
' keycard reading it needs.
'----------------------------------------------------------------------------------------------
Public Class GAccessControl

    Private Shared mCurrentAccessControl As IAccessControl

    ' The active access-control module; Nothing when the installation has none
    Public Shared ReadOnly Property CurrentAccessControl() As IAccessControl
        Get
            Return mCurrentAccessControl
        End Get
    End Property

    ' Cancels the permissions the module made for the request; without a module there are none
    Public Shared Function CancelAllPermissionsInRequest(ByVal Request As GDevice.GRequest) As Boolean
        If mCurrentAccessControl Is Nothing Then Return True
        Return mCurrentAccessControl.CancelPermissions(Request)
    End Function

    ' Keycards are read with their entries, the levels the permissions are written in
    Public Shared Function GetBllReadFlags() As GKDLibCS.ReadDirectoryFlags
        Return GKDLibCS.ReadDirectoryFlags.Entries
    End Function
End Class

Public Interface IAccessControl
    Function CreateBarcodePermissions(ByVal Request As GDevice.GRequest) As CreateBarcodePermissionsView
    Function CancelPermissions(ByVal Request As GDevice.GRequest) As Boolean
End Interface

Public Enum CreateBarcodePermissionsStatusEnum
    krError = 1
    krNoBarcode = 2
    BarCodePrintDataAvailable = 3
End Enum

' The permission barcode to print for a request
Public Class CreateBarcodePermissionsView
    Public Status As CreateBarcodePermissionsStatusEnum
    Public BarcodePrintData As GDevice.GRField
    Public HumanReadableInformation As String = ""
End Class
