'----------------------------------------------------------------------------------------------
' GAccessControl : the access-control module of the installation, which creates the permissions
' of a printed ticket and the barcode that carries them. GSharedPath\AccessControl.INI names it:
' [AccessControl] Assembly and Class (found as GPrinterFactory finds a driver); without that
' entry tickets print without a permission barcode.
'----------------------------------------------------------------------------------------------
Public Class GAccessControl

    Private Shared mAccessControl As IAccessControl
    Private Shared mLoaded As Boolean

    ' The module, created once
    Public Shared ReadOnly Property CurrentAccessControl() As IAccessControl
        Get
            If Not mLoaded Then
                Dim GB As GGBasic = (New GBGlobal).GB
                Dim Config As New GConfig
                Dim AssemblyName As String = "", ClassName As String = ""
                Config.Init(GB.ConcatDirectoryFile(GB.GSharedPath, "AccessControl.INI"))
                Config.ReadString("AccessControl", "Assembly", "", AssemblyName, False)
                Config.ReadString("AccessControl", "Class", "", ClassName, False)
                mAccessControl = CType(GPrinterFactory.GGPrinterFactory.CreateInstance(AssemblyName, ClassName), IAccessControl)
                mLoaded = True
            End If
            Return mAccessControl
        End Get
    End Property

    ' The permissions of a request are those the module created: without one there are none to
    ' cancel
    Public Shared Function CancelAllPermissionsInRequest(ByVal Request As GDevice.GRequest) As Boolean
        Return CurrentAccessControl Is Nothing OrElse CurrentAccessControl.CancelAllPermissionsInRequest(Request)
    End Function

    ' Keycards are read with their entries, the levels the permissions are written in
    Public Shared Function GetBllReadFlags() As GKDLibCS.ReadDirectoryFlags
        Return GKDLibCS.ReadDirectoryFlags.Entries
    End Function
End Class

Public Interface IAccessControl
    Function CreateBarcodePermissions(ByVal Request As GDevice.GRequest) As CreateBarcodePermissionsView
    Function CancelAllPermissionsInRequest(ByVal Request As GDevice.GRequest) As Boolean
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
