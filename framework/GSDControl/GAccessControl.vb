'----------------------------------------------------------------------------------------------
' GAccessControl : the access-control module of the installation, which creates the permissions
' of a printed ticket and the barcode that carries them. No such module is installed here, so
' tickets print without a permission barcode.
'----------------------------------------------------------------------------------------------
Public Class GAccessControl

    Public Shared ReadOnly Property CurrentAccessControl() As IAccessControl
        Get
            Return Nothing
        End Get
    End Property

    ' The permissions of a request are those the module created: without one there are none to
    ' cancel
    Public Shared Function CancelAllPermissionsInRequest(ByVal Request As GDevice.GRequest) As Boolean
        Return CurrentAccessControl Is Nothing
    End Function

    ' Keycards are read with their entries, the levels the permissions are written in
    Public Shared Function GetBllReadFlags() As GKDLibCS.ReadDirectoryFlags
        Return GKDLibCS.ReadDirectoryFlags.Entries
    End Function
End Class

Public Interface IAccessControl
    Function CreateBarcodePermissions(ByVal Request As GDevice.GRequest) As CreateBarcodePermissionsView
End Interface

' The outcome of CreateBarcodePermissions
Public Enum CreateBarcodePermissionsStatusEnum
    NotEnoughTicketsToPrint
    krError = NotEnoughTicketsToPrint
    NoPermissionBarCode
    krNoBarcode = NoPermissionBarCode
    BarCodePrintDataAvailable
    [Error] = NotEnoughTicketsToPrint
    NotUsed = NoPermissionBarCode
End Enum

Public Class CreateBarcodePermissionsView
    Public Property Status As CreateBarcodePermissionsStatusEnum
    Public Property BarcodePrintData As GDevice.GRField
    Public Property HumanReadableInformation As String
End Class
