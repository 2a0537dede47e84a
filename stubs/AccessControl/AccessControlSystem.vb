'----------------------------------------------------------------------------------------------
' Stand-in for the site's access-control system, whose gates check the permissions of the
' tickets. GSDControl.GAccessControl creates it as the module that GSharedPath\AccessControl.INI
' names. Each permission it creates is a line "number;request;ticket code;valid to;state" of
' GSharedPath\AccessPermissions.txt (state valid or withdrawn); the barcode it hands to the
' drivers carries the number of the ticket's first permission, placed as [Barcode] of
' AccessControl.INI says (XPos, YPos, YDim in mm, WritingDirection, Format an EBarCodeFormat).
'----------------------------------------------------------------------------------------------
Public Class AccessControlSystem
    Implements IAccessControl

    Private ReadOnly GB As GGBasic = (New GBGlobal).GB

    Private ReadOnly Property PermissionsFile() As String
        Get
            Return GB.ConcatDirectoryFile(GB.GSharedPath, "AccessPermissions.txt")
        End Get
    End Property

    Private Function ReadPermissions() As List(Of String)
        Return New List(Of String)(If(File.Exists(PermissionsFile), File.ReadAllLines(PermissionsFile), New String() {}))
    End Function

    ' One permission a ticket code of the request, numbered after those already created; each
    ' ticket keeps the number of its permission
    Public Function CreateBarcodePermissions(ByVal Request As GRequest) As CreateBarcodePermissionsView Implements IAccessControl.CreateBarcodePermissions
        Dim View As New CreateBarcodePermissionsView With {.Status = CreateBarcodePermissionsStatusEnum.NoPermissionBarCode}
        If Request.RTicketsCodes.Count = 0 Then Return View
        Dim Number As Integer = ReadPermissions().Count
        Dim Lines As New List(Of String), Codes As New List(Of String)
        For Each Ticket As GRTicketCode In Request.RTicketsCodes
            Number += 1
            Ticket.PermissionSerialNumber = CStr(Number)
            Lines.Add(Number & ";" & Request.CashDeskCode.Value & "_" & Request.Code.Value & ";" & Ticket.TicketCode & ";" & Ticket.ValidTo & ";valid")
            Codes.Add(Ticket.TicketCode)
        Next
        File.AppendAllLines(PermissionsFile, Lines)

        Dim Config As New GConfig
        Dim Field As New GRField With {.FieldType = GDevice.GDeclaration.EFieldType.BarCode}
        Config.Init(GB.ConcatDirectoryFile(GB.GSharedPath, "AccessControl.INI"))
        Config.ReadInteger("Barcode", "XPos", 0, Field.XPos)
        Config.ReadInteger("Barcode", "YPos", 0, Field.YPos)
        Config.ReadInteger("Barcode", "YDim", 10, Field.YDim)
        Config.ReadInteger("Barcode", "WritingDirection", 0, Field.WritingDirection)
        Config.ReadInteger("Barcode", "Format", 0, Field.Format)
        Field.Info = Request.RTicketsCodes(1).PermissionSerialNumber.PadLeft(12, "0"c)
        View.BarcodePrintData = Field
        View.HumanReadableInformation = Field.Info & " " & String.Join("+", Codes)
        View.Status = CreateBarcodePermissionsStatusEnum.BarCodePrintDataAvailable
        Return View
    End Function

    ' Withdraws the permissions whose numbers the tickets of the request carry
    Public Function CancelAllPermissionsInRequest(ByVal Request As GRequest) As Boolean Implements IAccessControl.CancelAllPermissionsInRequest
        Dim Numbers As New List(Of String)
        For Each Ticket As GRTicketCode In Request.RTicketsCodes
            Numbers.Add(Ticket.PermissionSerialNumber)
        Next
        Dim Lines As List(Of String) = ReadPermissions()
        For i As Integer = 0 To Lines.Count - 1
            If Numbers.Contains(Lines(i).Split(";"c)(0)) Then Lines(i) = Lines(i).Substring(0, Lines(i).LastIndexOf(";"c)) & ";withdrawn"
        Next
        File.WriteAllLines(PermissionsFile, Lines)
        Return True
    End Function
End Class
