' Tests of 002_LorvaNor's ContractorService against the stand-in service (stubs/ContractorService),
' started in-process on a free loopback port.
Public Class ContractorServiceTests
    ''' <summary>
    ''' Initialised once for the whole class, so every test talks to the same host; each test books
    ''' under its own chip id, which keeps one test's bookings, blocks and cancellations away from
    ''' another's card.
    ''' </summary>
    Private Shared ReadOnly Url As String = StartStandIn()

    Private Shared Function StartStandIn() As String
        ' Port 0 makes the OS pick a free loopback port; the listener is stopped right after
        ' reading it so that SoapHost can bind the same port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        ' These credentials must match the UserName and default Password that Client puts into the
        ' authentication header.
        Dim host As New ContractorStandIn.SoapHost(port, "demo", "secret")
        host.Start()
        Return "http://127.0.0.1:" & port & "/"
    End Function

    ''' <summary>
    ''' The default password matches the host; any other value makes the header check fail, as
    ''' FaultsRaiseSoapExceptions expects.
    ''' </summary>
    Private Shared Function Client(Optional ByVal password As String = "secret") As ContractorService
        Return New ContractorService With {.Url = Url, .AuthenticationHeaderValue = New AuthenticationHeader With {.ContractorId = "C7", .UserName = "demo", .Password = password}}
    End Function

    ' Books one week pass per card on the given chip; returns the card.
    Private Shared Function Book(ByVal service As ContractorService, ByVal chip As String) As DataCarrierDescriptor
        Dim card As New DataCarrierDescriptor(chip, "1", 0)
        ' The order item id is the chip and the ticket id is chip & "-T"; CancelItems and
        ' CancelTicketItems later address the booking by exactly these ids.
        Dim item As New TicketOrderItem With {.Id = chip, .ProductId = "WEEK", .TicketItems = {New TicketItem With {.Id = chip & "-T", .Identifications = {card}}}}
        Dim c = service.BookOrders({New OrderInformation With {.Order = New Order With {.OrderItems = {item}}}})
        ' A ticket order yields a TicketOrderItemConfirmation, so the first item confirmation is
        ' cast to it and its first ticket item's success flag is checked.
        Assert.True(CType(c(0).OrderItemConfirmations(0), TicketOrderItemConfirmation).TicketItemConfirmations(0).OrderError.SuccessfulFlag)
        Return card
    End Function

    Private Shared Function Status(ByVal service As ContractorService, ByVal serial As String) As PermissionStatusEnum
        ' One identifier is sent, so only the first status entry is read.
        Return service.CheckOrderConsumptionStatus({New ConsumptionIdentifier With {.PermissionSerialNumber = serial}})(0).Permission
    End Function

    <Fact> Public Sub ReadsVersionCatalogContractorAndOnlineStatus()
        Dim s = Client()
        Assert.Equal("9", s.GetVersion().DTAContractorInterfaceVersion)
        Dim catalog = s.GetProductCatalog()
        Assert.Equal("CAT-C7", catalog.CatalogId)
        Assert.IsType(Of MerchandizeProduct)(catalog.Products.Single(Function(p) p.Id = "CARD"))
        Assert.Equal("C7", s.GetContractorData().ContractorId)
        ' All returns True on an empty sequence, so this also passes if no system status is
        ' reported.
        Assert.True(s.CheckOnlineStatus().All(Function(a) a.SystemOnlineFlag))
    End Sub

    <Fact> Public Sub BookedOrderReadsBackAsPermission()
        Dim s = Client()
        Dim card = Book(s, "BOOK")
        Dim p = s.GetPermissions(card, Nothing, False, Nothing, False, True).Single()
        Assert.Equal("WEEK", p.ValidityCategoryId)
        ' A WEEK booking is valid until seven days from today.
        Assert.Equal(Date.Today.AddDays(7), s.GetPermission(p.SerialNumber).ValidTo)
        ' An unknown product is reported as an unsuccessful item confirmation, not as a SOAP
        ' fault.
        Dim bad = s.BookOrders({New OrderInformation With {.Order = New Order With {.OrderItems = {New OrderItem With {.Id = "X", .ProductId = "NONE"}}}}})
        Assert.False(CType(bad(0).OrderItemConfirmations(0), OrderItemConfirmation).OrderError.SuccessfulFlag)
    End Sub

    <Fact> Public Sub CancelledItemsLeaveNoValidPermission()
        Dim s = Client()
        Dim card = Book(s, "CANCEL")
        ' An empty result means every item was cancelled; an unknown id comes back as an entry
        ' carrying that id.
        Assert.Empty(s.CancelItems({New ItemIdentifier With {.OrderItemID = "CANCEL"}}))
        Assert.Empty(s.GetPermissions(card, Nothing, False, Nothing, False, True))
        Book(s, "CANCEL2")
        Assert.Empty(s.CancelTicketItems({New TicketItemIdentifier("CANCEL2", Nothing, {New TicketIdentifier("CANCEL2-T", Nothing)})}))
        Assert.Equal("NONE", s.CancelItems({New ItemIdentifier With {.OrderItemID = "NONE"}}).Single().ItemId)
    End Sub

    <Fact> Public Sub BlockedIdentificationBlocksItsPermissions()
        Dim s = Client()
        Dim card = Book(s, "IDENT")
        Dim serial = s.GetPermissions(card, Nothing, False, Nothing, False, False).Single().SerialNumber
        Assert.Empty(s.BlockIdentifications({New BlockIdentificationCallItem With {.Identification = card}}))
        Assert.Equal(PermissionStatusEnum.Blocked, Status(s, serial))
        Assert.Empty(s.UnblockIdentifications({card}))
        Assert.Equal(PermissionStatusEnum.Issued, Status(s, serial))
        ' An unknown card yields one failure entry that carries the identification it was given.
        Assert.IsType(Of DataCarrierDescriptor)(s.UnblockIdentifications({New DataCarrierDescriptor("NONE", "1", 0)}).Single().Identification)
    End Sub

    <Fact> Public Sub BlocksUnblocksAndUpdatesPermissions()
        Dim s = Client()
        Dim serial = s.GetPermissions(Book(s, "PERM"), Nothing, False, Nothing, False, False).Single().SerialNumber
        Assert.Empty(s.BlockPermissions({New BlockPermissionCallItem With {.PermissionSerialNumber = serial}}))
        Assert.Equal(PermissionStatusEnum.Blocked, Status(s, serial))
        Assert.Empty(s.UnblockPermissions({serial}))
        Assert.Equal(PermissionStatusEnum.Issued, Status(s, serial))
        Dim newEnd = Date.Today.AddDays(30)
        ' NewValidityEndDateSpecified must be True or the new end date is not sent, as
        ' UnspecifiedDatesAreLeftOutOfTheRequest shows for an unset flag.
        Assert.Empty(s.UpdatePermissions({New UpdatePermissionCallItem With {.PermissionSerialNumber = serial, .NewValidityEndDate = newEnd, .NewValidityEndDateSpecified = True}}))
        Assert.Equal(newEnd, s.GetPermission(serial).ValidTo)
        Assert.Equal("NONE", s.UnblockPermissions({"NONE"}).Single().PermissionSerialNumber)
    End Sub

    <Fact> Public Sub AsyncCallReportsThroughCompleted()
        Dim s = Client()
        Dim card = Book(s, "ASYNC")
        Dim args As GetPermissionsCompletedEventArgs = Nothing
        Dim done As New Threading.ManualResetEvent(False)
        ' The handler is attached before the call starts, so a quick completion is not missed.
        AddHandler s.GetPermissionsCompleted, Sub(sender, e)
                                                 args = e
                                                 done.Set()
                                             End Sub
        s.GetPermissionsAsync(card, Nothing, False, Nothing, False, True, "state")
        ' Waits at most ten seconds; if the event never fires, args stays Nothing and the later
        ' checks fail.
        Assert.True(done.WaitOne(10000))
        ' The last argument to GetPermissionsAsync comes back unchanged as UserState.
        Assert.Equal("state", args.UserState)
        Assert.Single(args.Result)
    End Sub

    <Fact> Public Sub FaultsRaiseSoapExceptions()
        Assert.Throws(Of SoapHeaderException)(Sub() Client("wrong").GetVersion())
        ' xUnit's Assert.Throws matches the exact type, so an unknown serial must raise a plain
        ' SoapException and not a SoapHeaderException.
        Assert.Throws(Of SoapException)(Sub() Client().GetPermission("NONE"))
    End Sub

    <Fact> Public Sub UnspecifiedDatesAreLeftOutOfTheRequest()
        Dim s = Client()
        Dim card = Book(s, "DATES")
        Dim later = Date.Today.AddYears(1)
        ' With its flag False the date is not sent, so the permission is still found; with the
        ' flag True a date a year ahead filters it out.
        Assert.Single(s.GetPermissions(card, later, False, Nothing, False, False))
        Assert.Empty(s.GetPermissions(card, later, True, Nothing, False, False))
    End Sub
End Class
