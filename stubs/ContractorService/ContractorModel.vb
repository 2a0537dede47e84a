' Stand-in for the contractor DTA service's back end: a catalog of a few products, the orders
' booked through it and the permissions those orders created, all in memory. Each operation of
' LorvaNor.ContractorService has a function here of the same name and parameters.
Public Class ContractorModel
    Public Header As AuthenticationHeader

    ' Product id, name, days of validity (0: merchandise, no permission).
    Private ReadOnly products As Tuple(Of String, String, Integer)() = {Tuple.Create("DAY", "Day pass", 1), Tuple.Create("WEEK", "Week pass", 7), Tuple.Create("CARD", "Key card", 0)}
    Private ReadOnly booked As New List(Of Booking)
    Private lastId As Integer
    Private Shared ReadOnly idXml As New XmlSerializer(GetType(Identification))

    ' One booked item: a merchandise item, or a ticket item with the permission it created.
    Private Class Booking
        Public OrderItemId, TicketItemId, ReservationNumber As String
        Public Permission As Permission
        Public Identifications As New List(Of String)
        Public Cancelled, Blocked As Boolean
    End Class

    Public Function GetVersion() As Global.LorvaNor.Version
        Return New Global.LorvaNor.Version("1.0", "9")
    End Function

    Public Function GetProductCatalog() As Catalog
        Dim list As New List(Of Product)
        For Each p In products
            Dim item As Product = If(p.Item3 = 0, New MerchandizeProduct(), New TicketProduct())
            item.Id = p.Item1
            item.Name = {Text(p.Item2)}
            list.Add(item)
        Next
        Return New Catalog With {.CatalogId = "CAT-" & Header.ContractorId, .Products = list.ToArray()}
    End Function

    Public Function GetContractorData() As Contractor
        Return New Contractor With {.ContractorId = Header.ContractorId, .ContractorName = {Text("Contractor " & Header.ContractorId)}, .DefaultLanguage = LanguageCodeEnum.en}
    End Function

    Public Function CheckOnlineStatus() As AccessLocationItem()
        Return {New AccessLocationItem("GATE-1", True), New AccessLocationItem("GATE-2", True)}
    End Function

    Public Function BookOrders(ByVal OrderInformations As OrderInformation()) As OrderConfirmation()
        Return OrderInformations.Select(Function(i) New OrderConfirmation With {.OrderID = NextId("O"),
            .OrderItemConfirmations = If(i.Order.OrderItems, {}).Select(AddressOf BookItem).ToArray()}).ToArray()
    End Function

    Private Function BookItem(ByVal item As OrderItem) As AbstractOrderItemConfirmation
        Dim product = products.FirstOrDefault(Function(p) p.Item1 = item.ProductId)
        If product Is Nothing Then Return New OrderItemConfirmation With {.OrderItemID = item.Id, .OrderError = New OrderError(False, 1, "Unknown product " & item.ProductId)}
        Dim ticket = TryCast(item, TicketOrderItem)
        Dim days = product.Item3
        If ticket Is Nothing OrElse days = 0 Then
            Dim b As New Booking With {.OrderItemId = item.Id, .ReservationNumber = NextId("R")}
            booked.Add(b)
            Return New OrderItemConfirmation With {.OrderItemID = item.Id, .ReservationNumber = b.ReservationNumber, .OrderError = New OrderError(True)}
        End If
        Dim from = If(ticket.ValidFromSpecified, ticket.ValidFrom, Date.Today)
        Dim tickets = If(ticket.TicketItems, Enumerable.Range(1, CInt(Math.Max(1UL, item.Quantity))).Select(Function(n) New TicketItem()).ToArray())
        Dim confirmations As New List(Of TicketItemConfirmation)
        For Each t In tickets
            Dim b As New Booking With {.OrderItemId = item.Id, .TicketItemId = If(t.Id, NextId("T")), .ReservationNumber = NextId("R")}
            b.Permission = New Permission With {.SerialNumber = If(t.PermissionSerialNumber, NextId("P")), .ValidFrom = from, .ValidTo = from.AddDays(days),
                .ExpiryDate = from.AddDays(days), .ValidityCategoryId = item.ProductId, .HistoryList = {New SalesHistoryEntry(b.ReservationNumber, UsageEnum.Sale, Now)}}
            b.Identifications.AddRange(If(t.Identifications, {}).Select(AddressOf Key))
            booked.Add(b)
            confirmations.Add(New TicketItemConfirmation With {.TicketItemID = b.TicketItemId, .ReservationNumber = b.ReservationNumber, .OrderError = New OrderError(True)})
        Next
        Return New TicketOrderItemConfirmation With {.TicketOrderItemID = item.Id, .TicketItemConfirmations = confirmations.ToArray()}
    End Function

    Public Function CancelItems(ByVal ItemIdentifiers As ItemIdentifier()) As CancelationError()
        Return Apply(ItemIdentifiers, Function(x, b) b.OrderItemId = x.OrderItemID OrElse b.ReservationNumber = x.ReservationNumber,
                     Sub(x, b) Cancel(b), Function(x) New CancelationError(x.OrderItemID, x.ReservationNumber, 2, "Unknown item"))
    End Function

    Public Function CancelTicketItems(ByVal TicketItemIdentifiers As TicketItemIdentifier()) As CancelationError()
        Dim items = If(TicketItemIdentifiers, {}).SelectMany(Function(x) If(x.TicketItems, {}).Select(Function(t) Tuple.Create(x.TicketOrderItemID, t))).ToArray()
        Return Apply(items, Function(x, b) b.OrderItemId = x.Item1 AndAlso (b.TicketItemId = x.Item2.TicketItemID OrElse b.ReservationNumber = x.Item2.ReservationNumber),
                     Sub(x, b) Cancel(b), Function(x) New CancelationError(x.Item2.TicketItemID, x.Item2.ReservationNumber, 2, "Unknown ticket item"))
    End Function

    Public Function BlockIdentifications(ByVal BlockIdentificationCallItems As BlockIdentificationCallItem()) As IdentificationError()
        Return Apply(BlockIdentificationCallItems, Function(x, b) b.Identifications.Contains(Key(x.Identification)),
                     Sub(x, b) b.Blocked = True, Function(x) New IdentificationError(x.Identification, 3, "Unknown identification"))
    End Function

    Public Function UnblockIdentifications(ByVal Identifications As Identification()) As IdentificationError()
        Return Apply(Identifications, Function(x, b) b.Identifications.Contains(Key(x)),
                     Sub(x, b) b.Blocked = False, Function(x) New IdentificationError(x, 3, "Unknown identification"))
    End Function

    Public Function CheckOrderConsumptionStatus(ByVal ConsumptionIdentifierList As ConsumptionIdentifier()) As ConsumptionItem()
        Return booked.Where(Function(b) b.Permission IsNot Nothing AndAlso If(ConsumptionIdentifierList, {}).Any(Function(c) b.Permission.SerialNumber = c.PermissionSerialNumber OrElse
                   b.TicketItemId = c.TicketItemId OrElse b.ReservationNumber = c.ReservationId)).Select(Function(b) New ConsumptionItem(b.TicketItemId, b.ReservationNumber,
                   If(b.Blocked, PermissionStatusEnum.Blocked, If(b.Permission.ValidTo <= Now, PermissionStatusEnum.Expired, If(b.Permission.IsUsed, PermissionStatusEnum.Consumed, PermissionStatusEnum.Issued))))).ToArray()
    End Function

    Public Function GetPermission(ByVal PermissionSerialNumber As String) As Permission
        Dim b = booked.FirstOrDefault(Function(x) x.Permission IsNot Nothing AndAlso x.Permission.SerialNumber = PermissionSerialNumber)
        If b Is Nothing Then Throw New SoapException("Unknown permission " & PermissionSerialNumber, SoapException.ClientFaultCode)
        Return b.Permission
    End Function

    Public Function GetPermissions(ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As Permission()
        Dim k = Key(Identification)
        Return booked.Where(Function(b) b.Identifications.Contains(k) AndAlso (Not StartDateSpecified OrElse b.Permission.ValidTo >= StartDate) AndAlso
                   (Not EndDateSpecified OrElse b.Permission.ValidFrom <= EndDate) AndAlso (Not OnlyValidOnes OrElse Not b.Blocked AndAlso b.Permission.ValidTo > Now)).
                   Select(Function(b) b.Permission).ToArray()
    End Function

    Public Function BlockPermissions(ByVal BlockPermissionCallItems As BlockPermissionCallItem()) As PermissionError()
        Return Apply(BlockPermissionCallItems, Function(x, b) IsPermission(b, x.PermissionSerialNumber), Sub(x, b) b.Blocked = True, Function(x) Unknown(x.PermissionSerialNumber))
    End Function

    Public Function UnblockPermissions(ByVal PermissionSerialNumbers As String()) As PermissionError()
        Return Apply(PermissionSerialNumbers, Function(x, b) IsPermission(b, x), Sub(x, b) b.Blocked = False, AddressOf Unknown)
    End Function

    Public Function UpdatePermissions(ByVal UpdatePermissionCallItems As UpdatePermissionCallItem()) As PermissionError()
        Return Apply(UpdatePermissionCallItems, Function(x, b) IsPermission(b, x.PermissionSerialNumber),
                     Sub(x, b) If x.NewValidityEndDateSpecified Then b.Permission.ValidTo = x.NewValidityEndDate, Function(x) Unknown(x.PermissionSerialNumber))
    End Function

    ' Applies act to every booking each request item matches; an item that matches none gives its error.
    Private Function Apply(Of T, E)(ByVal items As T(), ByVal match As Func(Of T, Booking, Boolean), ByVal act As Action(Of T, Booking), ByVal fail As Func(Of T, E)) As E()
        Dim errors As New List(Of E)
        For Each x In If(items, {})
            Dim found = booked.Where(Function(b) match(x, b)).ToList()
            If found.Count = 0 Then errors.Add(fail(x))
            found.ForEach(Sub(b) act(x, b))
        Next
        Return errors.ToArray()
    End Function

    Private Sub Cancel(ByVal b As Booking)
        b.Cancelled = True
        If b.Permission Is Nothing Then Return
        b.Permission.ValidTo = Now
        b.Permission.HistoryList = b.Permission.HistoryList.Concat({New SalesHistoryEntry(b.ReservationNumber, UsageEnum.Cancel, Now)}).ToArray()
    End Sub

    Private Function IsPermission(ByVal b As Booking, ByVal serial As String) As Boolean
        Return b.Permission IsNot Nothing AndAlso b.Permission.SerialNumber = serial
    End Function

    Private Function Unknown(ByVal serial As String) As PermissionError
        Return New PermissionError(serial, 4, "Unknown permission")
    End Function

    Private Function NextId(ByVal prefix As String) As String
        lastId += 1
        Return prefix & lastId
    End Function

    Private Shared Function Text(ByVal s As String) As LocalizedText
        Return New LocalizedText With {.LanguageCode = LanguageCodeEnum.en, .Text = s}
    End Function

    ' Identifications are compared by their XML, so any kind of identification matches itself.
    Private Shared Function Key(ByVal id As Identification) As String
        Dim w As New IO.StringWriter()
        idXml.Serialize(w, id)
        Return w.ToString()
    End Function
End Class
