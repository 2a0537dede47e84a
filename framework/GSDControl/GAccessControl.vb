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
End Class

Public Interface IAccessControl
    Function CreateBarcodePermissions(ByVal Request As GDevice.GRequest) As CreateBarcodePermissionsView
End Interface

' The outcome of CreateBarcodePermissions
Public Enum CreateBarcodePermissionsStatusEnum
    NotEnoughTicketsToPrint
    NoPermissionBarCode
    BarCodePrintDataAvailable
End Enum

Public Class CreateBarcodePermissionsView
    Public Property Status As CreateBarcodePermissionsStatusEnum
    Public Property BarcodePrintData As GDevice.GRField
    Public Property HumanReadableInformation As String
End Class
