' Example host of 002_LorvaNor's ContractorService: LorvaNorExample.exe [url [user [password]]].
Module Program
    Sub Main(ByVal args As String())
        Dim service As New ContractorService()
        ' Without arguments, the local address on port 8088 is used, with the user and password
        ' both "demo".
        service.Url = If(args.Length > 0, args(0), "http://127.0.0.1:8088/")
        service.AuthenticationHeaderValue = New AuthenticationHeader With {.ContractorId = "C42", .ClientId = "example",
            .UserName = If(args.Length > 1, args(1), "demo"), .Password = If(args.Length > 2, args(2), "demo")}

        ' The calls run in sequence: version, catalog, booking, permissions, then the asynchronous
        ' consumption check.
        Dim v = service.GetVersion()
        Console.WriteLine("Version: system " & v.ContractorSystemVersion & ", interface " & v.DTAContractorInterfaceVersion)
        Dim catalog = service.GetProductCatalog()
        Console.WriteLine("Catalog " & catalog.CatalogId & ":")
        For Each p In catalog.Products
            Console.WriteLine("  " & p.Id & " " & p.Name(0).Text & " (" & p.GetType().Name & ")")
        Next

        ' The same card identifies the booked ticket here and is queried for its permissions
        ' below.
        Dim card As New DataCarrierDescriptor("04A1B2C3", "1234567", 5)
        ' Products(1) is the second catalog entry, so the catalog must hold at least two products.
        Dim ticket As New TicketOrderItem With {.Id = "I1", .ProductId = catalog.Products(1).Id, .Quantity = 1,
            .ValidFrom = Date.Today, .ValidFromSpecified = True, .TicketItems = {New TicketItem With {.Id = "T1", .Identifications = {card}}}}
        Dim order As New Order With {.Id = "ORD1", .Date = Now, .OrderItems = {ticket}}
        For Each c In service.BookOrders({New OrderInformation With {.Order = order}})
            ' Each item is converted to TicketOrderItemConfirmation by the loop, and an item of
            ' another type throws InvalidCastException.
            For Each item As TicketOrderItemConfirmation In c.OrderItemConfirmations
                For Each t In item.TicketItemConfirmations
                    Console.WriteLine("Booked order " & c.OrderID & ", item " & item.TicketOrderItemID & ", ticket " & t.TicketItemID & ": reservation " & t.ReservationNumber & ", successful " & t.OrderError.SuccessfulFlag)
                Next
            Next
        Next

        Dim permissions = service.GetPermissions(card, Nothing, False, Nothing, False, True)
        For Each p In permissions
            Console.WriteLine("Permission " & p.SerialNumber & " (" & p.ValidityCategoryId & ") valid " & p.ValidFrom.ToString("yyyy-MM-dd") & " to " & p.ValidTo.ToString("yyyy-MM-dd"))
        Next

        ' The completion handler can run on another thread, and this event lets Main wait for it
        ' before returning.
        Dim done As New Threading.ManualResetEvent(False)
        AddHandler service.CheckOrderConsumptionStatusCompleted,
            Sub(sender, e)
                If e.Error IsNot Nothing Then
                    Console.WriteLine("Async call failed: " & e.Error.Message)
                Else
                    For Each i In e.Result
                        Console.WriteLine("Async consumption status of " & i.TicketItemId & "/" & i.ReservationId & ": " & i.Permission.ToString())
                    Next
                End If
                ' Set on both error and success, so the wait ends either way.
                done.Set()
            End Sub
        ' Uses the first permission found, so the card needs at least one.
        service.CheckOrderConsumptionStatusAsync({New ConsumptionIdentifier With {.PermissionSerialNumber = permissions(0).SerialNumber}})
        ' Waits at most 10 seconds (10000 ms), after which Main returns even if no result has
        ' come.
        done.WaitOne(10000)
    End Sub
End Module
