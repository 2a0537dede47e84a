''' <summary>
''' Keycard encoding through a coder's read/write unit. A keycard keeps the access permissions in
''' its layers 1 to 9 (application 1, data "ticket code;last valid day yyyy-MM-dd"), the customer's
''' personalisation in layer 10, rental data in layer 11 and the electronic purse in layer 12.
''' The card is the one in the coder, or with isExternal the one presented on its reader. On a
''' failure the request's status and text say why and the result is False.
''' </summary>
Public Class GKDEncode

    Private Const AppAccess As Integer = 1
    Private Const AppPerso As Integer = 2
    Private Const AppRental As Integer = 3
    Private Const AppMonetic As Integer = 4
    Private Const LastAccessLayer As Integer = 9

    Private Shared Function UnitOf(ByVal isExternal As Boolean) As ReadingUnit
        Return If(isExternal, ReadingUnit.krReadSecureMedia, ReadingUnit.Connected)
    End Function

    Private Shared Function Fail(ByVal Request As GRequest, ByVal ex As Exception) As Boolean
        Dim d As New DevStatusAndInfo(ex)
        Request.Status = d.Code
        Request.StatusText = d.Info
        Return False
    End Function

    Private Shared Function CompanyNumber(ByVal Request As GRequest) As Integer
        Return CInt(Val(Request.CompanyCode.Value))
    End Function

    Private Shared Function Entry(ByVal Dir As GKDLibCS.Directory, ByVal Application As Integer) As DirectoryEntry
        For Each e As DirectoryEntry In Dir.Entries
            If e.ApplicationNumber = Application Then Return e
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one permission for each ticket code of the request (one for its main ticket code
    ''' when it has none) in the free access layers, and gives each its UPID (card serial number
    ''' and layer) and printed number. The card's earlier permissions go first with autoRecycle, or
    ''' only the expired ones with deleteExpiredLevels. A card that carried permissions, or was
    ''' recycled, answers EraseTRWNeeded: its printed face must be erased.
    ''' </summary>
    Public Shared Function ACEncodeKeycard(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal autoRecycle As Boolean, ByVal deleteExpiredLevels As Boolean, ByVal isExternal As Boolean, ByVal batch As Boolean) As EncodeKeycardResponseView
        Dim Response As New EncodeKeycardResponseView
        Dim Unit As ReadingUnit = UnitOf(isExternal)
        Try
            Dim Dir As GKDLibCS.Directory = bll.ReadDirectory(Unit, ReadDirectoryFlags.Entries)
            Dim Used As New List(Of Integer)
            For Each e As DirectoryEntry In Dir.Entries
                If e.ApplicationNumber <> AppAccess Then Continue For
                Response.EraseTRWNeeded = True
                Dim ValidTo As String = Mid(e.Data, InStr(e.Data, ";") + 1)
                If autoRecycle OrElse (deleteExpiredLevels AndAlso ValidTo <> "" AndAlso ValidTo < Today.ToString("yyyy-MM-dd")) Then
                    bll.DeleteEntry(Unit, e.LayerNumber)
                Else
                    Used.Add(e.LayerNumber)
                End If
            Next
            If Dir.Descriptor.Recycled Then
                Response.EraseTRWNeeded = True
                bll.SetRecycled(Unit, False)
            End If
            Request.SerialNumber.Value = Dir.Descriptor.SerialNumber
            If Request.RTicketsCodes Is Nothing Then Request.RTicketsCodes = New GCollectionGRTicketCode
            If Request.RTicketsCodes.Count = 0 Then Request.RTicketsCodes.Add(New GRTicketCode With {.TicketCode = Request.MainTicketCode.Value})
            For Each Ticket As GRTicketCode In Request.RTicketsCodes
                Dim Layer As Integer = 1
                While Used.Contains(Layer)
                    Layer += 1
                End While
                If Layer > LastAccessLayer Then
                    Request.Status = ERequestStatus.krReadingMediaError
                    Request.StatusText = "No free level on card " & Dir.Descriptor.ToStringWithLuhnNumber
                    Return Response
                End If
                bll.WriteEntry(Unit, New DirectoryEntry(Layer, AppAccess, CompanyNumber(Request), Ticket.TicketCode & ";" & Ticket.ValidTo))
                Used.Add(Layer)
                Ticket.PermissionUPID = Dir.Descriptor.SerialNumber & "." & Layer
                Ticket.PermissionSerialNumber = GGBasic.FormatSerialNumberWithLuhnKey(Dir.Descriptor.SerialNumber, True) & "." & Layer
            Next
            Response.Result = True
        Catch ex As Exception
            Fail(Request, ex)
        End Try
        Return Response
    End Function

    ''' <summary>
    ''' Removes the access permissions of the card, which then opens nothing.
    ''' </summary>
    Public Shared Function ACCancelKeycard(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Try
            For Each e As DirectoryEntry In bll.ReadDirectory(UnitOf(isExternal), ReadDirectoryFlags.Entries).Entries
                If e.ApplicationNumber = AppAccess Then bll.DeleteEntry(UnitOf(isExternal), e.LayerNumber)
            Next
            Return True
        Catch ex As Exception
            Return Fail(Request, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the card: its serial number and its permissions, one "layer;ticket code;last valid
    ''' day" a permission, separated by |, into PermissionsRawData.
    ''' </summary>
    Public Shared Function ReadPermission(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Try
            Dim Dir As GKDLibCS.Directory = bll.ReadDirectory(UnitOf(isExternal), ReadDirectoryFlags.Entries)
            Dim Permissions As New List(Of String)
            For Each e As DirectoryEntry In Dir.Entries
                If e.ApplicationNumber = AppAccess Then Permissions.Add(e.LayerNumber & ";" & e.Data)
            Next
            Request.SerialNumber.Value = Dir.Descriptor.SerialNumber
            Request.PermissionsRawData = String.Join("|", Permissions.ToArray())
            Return True
        Catch ex As Exception
            Return Fail(Request, ex)
        End Try
    End Function

    Private Shared Function WriteLayer(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean, ByVal Layer As Integer, ByVal Application As Integer, ByVal Data As String) As Boolean
        Try
            bll.WriteEntry(UnitOf(isExternal), New DirectoryEntry(Layer, Application, CompanyNumber(Request), Data))
            Return True
        Catch ex As Exception
            Return Fail(Request, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the entry of Application into Data ("" when the card has none) and the card's serial
    ''' number into the request.
    ''' </summary>
    Private Shared Function ReadLayer(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean, ByVal Application As Integer, ByRef Data As String) As Boolean
        Try
            Dim Dir As GKDLibCS.Directory = bll.ReadDirectory(UnitOf(isExternal), ReadDirectoryFlags.Entries)
            Dim e As DirectoryEntry = Entry(Dir, Application)
            Data = If(e Is Nothing, "", e.Data)
            Request.SerialNumber.Value = Dir.Descriptor.SerialNumber
            Return True
        Catch ex As Exception
            Return Fail(Request, ex)
        End Try
    End Function

    Public Shared Function WritePersoClient(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Return WriteLayer(bll, Request, isExternal, 10, AppPerso, CStr(Request.PersoClient))
    End Function

    ''' <summary>
    ''' Reads the card's serial number into SerialNumber and its personalisation into PersoClient.
    ''' </summary>
    Public Shared Function ReadPersoClient(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Dim Data As String = ""
        If Not ReadLayer(bll, Request, isExternal, AppPerso, Data) Then Return False
        Request.PersoClient = Data
        Return True
    End Function

    ''' <summary>
    ''' Wipes a returned card for reuse: all its entries go and it is marked recycled. With
    ''' SerialNumberToCheck, a card of another serial number is refused.
    ''' </summary>
    Public Shared Function Recycle(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Try
            Dim Dir As GKDLibCS.Directory = bll.ReadDirectory(UnitOf(isExternal), ReadDirectoryFlags.Entries)
            If Request.SerialNumberToCheck.Value <> "" AndAlso Request.SerialNumberToCheck.Value <> Dir.Descriptor.SerialNumber Then
                Request.Status = ERequestStatus.krReadingMediaError
                Request.StatusText = Dir.Descriptor.ToStringWithLuhnNumber & " is not " & Request.SerialNumberToCheck.Value
                Return False
            End If
            For Each e As DirectoryEntry In Dir.Entries
                bll.DeleteEntry(UnitOf(isExternal), e.LayerNumber)
            Next
            bll.SetRecycled(UnitOf(isExternal), True)
            Request.NumberOfRecycledKeycard += 1
            Return True
        Catch ex As Exception
            Return Fail(Request, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the rental data into PermissionRental; the request ends as success.
    ''' </summary>
    Public Shared Function ReadRental(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Dim Data As String = ""
        If Not ReadLayer(bll, Request, isExternal, AppRental, Data) Then Return False
        Request.PermissionRental = Data
        Request.Status = ERequestStatus.krSuccess
        Return True
    End Function

    Public Shared Function RentalCode(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Return WriteLayer(bll, Request, isExternal, 11, AppRental, CStr(Request.PermissionRental))
    End Function

    Public Shared Function ReadMonetic(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Return ReadLayer(bll, Request, isExternal, AppMonetic, Request.MoneticData)
    End Function

    Public Shared Function WriteMonetic(ByVal bll As BLLDevice, ByVal Request As GRequest, ByVal isExternal As Boolean) As Boolean
        Return WriteLayer(bll, Request, isExternal, 12, AppMonetic, Request.MoneticData)
    End Function

    ''' <summary>
    ''' Name and value lines describing a card.
    ''' </summary>
    Public Shared Function GetSerialNumberInfo(ByVal Dir As GKDLibCS.Directory) As DisplayProperty()
        Dim Count As Integer = 0
        For Each e As DirectoryEntry In Dir.Entries
            Count += 1
        Next
        Return New DisplayProperty() {
            New DisplayProperty("Serial number", GGBasic.FormatSerialNumberWithLuhnKey(Dir.Descriptor.SerialNumber, True)),
            New DisplayProperty("Card type", CStr(Dir.Descriptor.CardType)),
            New DisplayProperty("Card number", CStr(Dir.Descriptor.CardNumber)),
            New DisplayProperty("Recycled", CStr(Dir.Descriptor.Recycled)),
            New DisplayProperty("Levels", CStr(Count))}
    End Function

End Class

Public Class EncodeKeycardResponseView
    Public Result As Boolean
    Public EraseTRWNeeded As Boolean
End Class

Public Class DisplayProperty

    Public ReadOnly Name As String
    Public ReadOnly Value As String

    Public Sub New(ByVal Name As String, ByVal Value As String)
        Me.Name = Name
        Me.Value = Value
    End Sub

End Class
