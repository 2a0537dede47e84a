' A SOAP client for a contractor web service. Each remote operation has three members. A blocking
' function serializes its arguments through SoapHttpClientProtocol.Invoke and casts the first
' result to the declared type. A pair of Async subs starts the same call through InvokeAsync. A
' private callback turns the finished call into a typed event. The Async members share
' per-operation SendOrPostCallback fields that are filled on first use. Every operation sends
' AuthenticationHeaderValue as a SOAP header, so set that property before any call. The URL comes
' from application settings, and a flag keeps default credentials tied to localhost addresses
' unless the caller sets them.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' WebServiceBinding names the binding these operations belong to. XmlInclude registers
''' ErrorInformation with the XmlSerializer, so a payload can carry that type where its base type is
''' declared. DebuggerStepThrough makes the debugger step over these members.
''' DesignerCategory("code") makes the designer open the class as code.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ContractorSystemService", [Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractorservice"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ErrorInformation))>  _
Public Class ContractorService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Backs AuthenticationHeaderValue. At call time the SOAP header attributes read this member by
    ''' the property's name, so whatever object is stored here is serialized as the request header.
    ''' </summary>
    Private authenticationHeaderValueField As AuthenticationHeader
    
    ''' <summary>
    ''' Each of these fields caches the delegate for one operation's completion handler. The
    ''' matching Async sub creates it on its first call and reuses it afterwards, so repeated async
    ''' calls do not allocate new delegates.
    ''' </summary>
    Private GetProductCatalogOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetContractorDataOperationCompleted As System.Threading.SendOrPostCallback
    
    Private BookOrdersOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CancelItemsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CancelTicketItemsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private BlockIdentificationsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private UnblockIdentificationsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CheckOrderConsumptionStatusOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CheckOnlineStatusOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetPermissionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetPermissionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private BlockPermissionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private UnblockPermissionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private UpdatePermissionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetVersionOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' True once the caller has chosen UseDefaultCredentials, or when the constructor finds a
    ''' non-local URL. False only when the constructor turned default credentials on because the URL
    ''' pointed at localhost. The Url setter reads this flag to decide whether it may switch
    ''' credentials back off.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    ''' <summary>
    ''' Assigns the settings URL through the shadowed Url property, so the setter logic runs. Here
    ''' MyBase.Url has no local address yet, so the setter does not change credentials.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Url = My.MySettings.Default.LorvaNor_ContractorService_ContractorService
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            ' The shadowed setter on the previous line set the flag to true. Resetting it here
            ' marks the credentials as automatic, so a later move to a remote URL can drop them.
            ' Swapping these two lines would leave the flag true.
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' The address is not local, so the flag is set to true. Later Url changes will then
            ' never alter UseDefaultCredentials.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    ''' <summary>
    ''' The SoapHeader attributes on each web method refer to this property by its exact name.
    ''' Renaming it without updating those attribute strings would break header serialization.
    ''' </summary>
    Public Property AuthenticationHeaderValue() As AuthenticationHeader
        Get
            Return Me.authenticationHeaderValueField
        End Get
        Set
            Me.authenticationHeaderValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadows the base Url so that changing endpoints can also withdraw credentials that were
    ''' enabled only because of a localhost address.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' Writes the base property directly rather than the shadowed one. The shadowed
                ' setter would mark the choice as explicit, and the flag must stay false here.
                MyBase.UseDefaultCredentials = false
            End If
            ' The base URL is replaced even when the credentials were left alone.
            MyBase.Url = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadows the base property so that any caller assignment is recorded as an explicit choice.
    ''' </summary>
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            ' Any assignment counts as explicit, even one that repeats the current value. After
            ' it, the Url setter no longer touches credentials.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    ''' <summary>
    ''' One event exists per operation. Each is raised by the private completion callback only when
    ''' at least one handler is attached. InvokeAsync routes completion through an AsyncOperation,
    ''' so handlers run in the synchronization context of the thread that started the call, such as
    ''' a UI thread.
    ''' </summary>
    Public Event GetProductCatalogCompleted As GetProductCatalogCompletedEventHandler
    
    Public Event GetContractorDataCompleted As GetContractorDataCompletedEventHandler
    
    Public Event BookOrdersCompleted As BookOrdersCompletedEventHandler
    
    Public Event CancelItemsCompleted As CancelItemsCompletedEventHandler
    
    Public Event CancelTicketItemsCompleted As CancelTicketItemsCompletedEventHandler
    
    Public Event BlockIdentificationsCompleted As BlockIdentificationsCompletedEventHandler
    
    Public Event UnblockIdentificationsCompleted As UnblockIdentificationsCompletedEventHandler
    
    Public Event CheckOrderConsumptionStatusCompleted As CheckOrderConsumptionStatusCompletedEventHandler
    
    Public Event CheckOnlineStatusCompleted As CheckOnlineStatusCompletedEventHandler
    
    Public Event GetPermissionCompleted As GetPermissionCompletedEventHandler
    
    Public Event GetPermissionsCompleted As GetPermissionsCompletedEventHandler
    
    Public Event BlockPermissionsCompleted As BlockPermissionsCompletedEventHandler
    
    Public Event UnblockPermissionsCompleted As UnblockPermissionsCompletedEventHandler
    
    Public Event UpdatePermissionsCompleted As UpdatePermissionsCompletedEventHandler
    
    Public Event GetVersionCompleted As GetVersionCompletedEventHandler
    
    ''' <summary>
    ''' Document/literal, wrapped. The request body is a single GetProductCatalogRequest element in
    ''' the messages namespace, and the response wrapper uses the same namespace. The SOAP action is
    ''' one string split across two source lines by the &amp; _ concatenation. The return value is
    ''' read from a Catalog element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/GetProductCatalo"& _ 
        "g", RequestElementName:="GetProductCatalogRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetProductCatalog() As <System.Xml.Serialization.XmlElementAttribute("Catalog")> Catalog
        ' Invoke finds this method's serialization metadata by the name passed here, so the string
        ' must match the method name. The empty Object(-1) array means the request has no
        ' parameters. A SOAP fault or transport failure is thrown here as an exception.
        Dim results() As Object = Me.Invoke("GetProductCatalog", New Object(-1) {})
        ' results(0) holds the deserialized return value. The CType cast assumes the serializer
        ' produced a Catalog, as the return attribute declares.
        Return CType(results(0),Catalog)
    End Function
    
    ''' <summary>
    ''' Convenience overload that passes Nothing as userState. CancelAsync matches calls by
    ''' userState, so a call started this way can only be targeted by CancelAsync(Nothing).
    ''' </summary>
    Public Overloads Sub GetProductCatalogAsync()
        Me.GetProductCatalogAsync(Nothing)
    End Sub
    
    ''' <summary>
    ''' Returns immediately. The result arrives later through GetProductCatalogCompleted, together
    ''' with the userState passed here.
    ''' </summary>
    Public Overloads Sub GetProductCatalogAsync(ByVal userState As Object)
        ' Creates the completion delegate only once per instance, on first use.
        If (Me.GetProductCatalogOperationCompleted Is Nothing) Then
            Me.GetProductCatalogOperationCompleted = AddressOf Me.OnGetProductCatalogOperationCompleted
        End If
        ' InvokeAsync takes the same method name and argument array as the blocking call. It hands
        ' its InvokeCompletedEventArgs to the cached callback when the call finishes, fails or is
        ' cancelled.
        Me.InvokeAsync("GetProductCatalog", New Object(-1) {}, Me.GetProductCatalogOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' The callback receives an Object because SendOrPostCallback is untyped. It must be given the
    ''' InvokeCompletedEventArgs that InvokeAsync supplies.
    ''' </summary>
    Private Sub OnGetProductCatalogOperationCompleted(ByVal arg As Object)
        ' GetProductCatalogCompletedEvent is the hidden backing field VB creates for the event.
        ' When no handler is attached, the completed result is dropped without being read.
        If (Not (Me.GetProductCatalogCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Copies the raw result array, the error, the cancellation flag and the caller's
            ' userState into the operation's own event-args type. No result is cast here, even
            ' when Error is set.
            RaiseEvent GetProductCatalogCompleted(Me, New GetProductCatalogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same wrapped document/literal form as the catalog call. The response value is read from a
    ''' Contractor element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/GetContractorData",  _
        RequestElementName:="GetContractorDataRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetContractorData() As <System.Xml.Serialization.XmlElementAttribute("Contractor")> Contractor
        ' No parameters are sent. The contractor record is presumably identified by the
        ' authentication header rather than by an argument.
        Dim results() As Object = Me.Invoke("GetContractorData", New Object(-1) {})
        Return CType(results(0),Contractor)
    End Function
    
    Public Overloads Sub GetContractorDataAsync()
        Me.GetContractorDataAsync(Nothing)
    End Sub
    
    ''' <summary>
    ''' Follows the same lazy-delegate and InvokeAsync pattern, keyed to the GetContractorData name.
    ''' </summary>
    Public Overloads Sub GetContractorDataAsync(ByVal userState As Object)
        If (Me.GetContractorDataOperationCompleted Is Nothing) Then
            Me.GetContractorDataOperationCompleted = AddressOf Me.OnGetContractorDataOperationCompleted
        End If
        Me.InvokeAsync("GetContractorData", New Object(-1) {}, Me.GetContractorDataOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises GetContractorDataCompleted only when a handler is attached.
    ''' </summary>
    Private Sub OnGetContractorDataOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetContractorDataCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetContractorDataCompleted(Me, New GetContractorDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The attribute order is reversed compared with the first two methods, but that has no effect.
    ''' The input array is serialized as OrderInformationItem elements in the sales namespace, and
    ''' the reply is an OrderConfirmations array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/BookOrders", RequestElementName:="BookOrdersRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function BookOrders(<System.Xml.Serialization.XmlArrayItemAttribute("OrderInformationItem", [Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales", IsNullable:=false)> ByVal OrderInformations() As OrderInformation) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("OrderConfirmations")> OrderConfirmation()
        ' The array is wrapped as the single element of a new Object array. Passing the
        ' OrderInformation array directly would let array covariance treat each order as a
        ' separate parameter. Invoke would then see the wrong parameter count.
        Dim results() As Object = Me.Invoke("BookOrders", New Object() {OrderInformations})
        ' The whole OrderConfirmations array arrives as results(0) and is cast back to a typed
        ' array.
        Return CType(results(0),OrderConfirmation())
    End Function
    
    ''' <summary>
    ''' Passes Nothing as userState.
    ''' </summary>
    Public Overloads Sub BookOrdersAsync(ByVal OrderInformations() As OrderInformation)
        Me.BookOrdersAsync(OrderInformations, Nothing)
    End Sub
    
    ''' <summary>
    ''' The OrderInformation array is wrapped as one argument here too, so the async request body
    ''' matches the blocking one.
    ''' </summary>
    Public Overloads Sub BookOrdersAsync(ByVal OrderInformations() As OrderInformation, ByVal userState As Object)
        If (Me.BookOrdersOperationCompleted Is Nothing) Then
            Me.BookOrdersOperationCompleted = AddressOf Me.OnBookOrdersOperationCompleted
        End If
        Me.InvokeAsync("BookOrders", New Object() {OrderInformations}, Me.BookOrdersOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Wraps the finished call in BookOrdersCompletedEventArgs for subscribers.
    ''' </summary>
    Private Sub OnBookOrdersOperationCompleted(ByVal arg As Object)
        If (Not (Me.BookOrdersCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent BookOrdersCompleted(Me, New BookOrdersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Item identifiers go out as array items, and failures come back as a CancelationErrorList in
    ''' the common namespace. The returned array therefore lists errors, not the items that were
    ''' cancelled.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/CancelItems", RequestElementName:="CancelItemsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function CancelItems(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByVal ItemIdentifiers() As ItemIdentifier) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("CancelationErrorList")> CancelationError()
        ' The identifier array is wrapped as one argument so that it stays a single parameter.
        Dim results() As Object = Me.Invoke("CancelItems", New Object() {ItemIdentifiers})
        Return CType(results(0),CancelationError())
    End Function
    
    Public Overloads Sub CancelItemsAsync(ByVal ItemIdentifiers() As ItemIdentifier)
        Me.CancelItemsAsync(ItemIdentifiers, Nothing)
    End Sub
    
    ''' <summary>
    ''' Uses the shared pattern. The cached delegate is created only the first time this operation
    ''' runs asynchronously.
    ''' </summary>
    Public Overloads Sub CancelItemsAsync(ByVal ItemIdentifiers() As ItemIdentifier, ByVal userState As Object)
        If (Me.CancelItemsOperationCompleted Is Nothing) Then
            Me.CancelItemsOperationCompleted = AddressOf Me.OnCancelItemsOperationCompleted
        End If
        Me.InvokeAsync("CancelItems", New Object() {ItemIdentifiers}, Me.CancelItemsOperationCompleted, userState)
    End Sub
    
    Private Sub OnCancelItemsOperationCompleted(ByVal arg As Object)
        If (Not (Me.CancelItemsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CancelItemsCompleted(Me, New CancelItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Mirrors CancelItems but takes ticket item identifiers under its own request element. Its
    ''' reply uses the same CancelationErrorList shape.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/CancelTicketItem"& _ 
        "s", RequestElementName:="CancelTicketItemsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function CancelTicketItems(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByVal TicketItemIdentifiers() As TicketItemIdentifier) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("CancelationErrorList")> CancelationError()
        ' The ticket identifier array travels as a single parameter.
        Dim results() As Object = Me.Invoke("CancelTicketItems", New Object() {TicketItemIdentifiers})
        Return CType(results(0),CancelationError())
    End Function
    
    Public Overloads Sub CancelTicketItemsAsync(ByVal TicketItemIdentifiers() As TicketItemIdentifier)
        Me.CancelTicketItemsAsync(TicketItemIdentifiers, Nothing)
    End Sub
    
    ''' <summary>
    ''' The same async pattern, keyed to the CancelTicketItems name.
    ''' </summary>
    Public Overloads Sub CancelTicketItemsAsync(ByVal TicketItemIdentifiers() As TicketItemIdentifier, ByVal userState As Object)
        If (Me.CancelTicketItemsOperationCompleted Is Nothing) Then
            Me.CancelTicketItemsOperationCompleted = AddressOf Me.OnCancelTicketItemsOperationCompleted
        End If
        Me.InvokeAsync("CancelTicketItems", New Object() {TicketItemIdentifiers}, Me.CancelTicketItemsOperationCompleted, userState)
    End Sub
    
    Private Sub OnCancelTicketItemsOperationCompleted(ByVal arg As Object)
        If (Not (Me.CancelTicketItemsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CancelTicketItemsCompleted(Me, New CancelTicketItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Each call item is serialized as an array item, and failures come back as an
    ''' IdentificationErrorList in the common namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/BlockIdentificati"& _ 
        "ons", RequestElementName:="BlockIdentificationsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function BlockIdentifications(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("IdentificationErrorList")> IdentificationError()
        ' The call-item array is passed as one wrapped argument, and the error list is cast from
        ' results(0).
        Dim results() As Object = Me.Invoke("BlockIdentifications", New Object() {BlockIdentificationCallItems})
        Return CType(results(0),IdentificationError())
    End Function
    
    Public Overloads Sub BlockIdentificationsAsync(ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem)
        Me.BlockIdentificationsAsync(BlockIdentificationCallItems, Nothing)
    End Sub
    
    Public Overloads Sub BlockIdentificationsAsync(ByVal BlockIdentificationCallItems() As BlockIdentificationCallItem, ByVal userState As Object)
        If (Me.BlockIdentificationsOperationCompleted Is Nothing) Then
            Me.BlockIdentificationsOperationCompleted = AddressOf Me.OnBlockIdentificationsOperationCompleted
        End If
        Me.InvokeAsync("BlockIdentifications", New Object() {BlockIdentificationCallItems}, Me.BlockIdentificationsOperationCompleted, userState)
    End Sub
    
    Private Sub OnBlockIdentificationsOperationCompleted(ByVal arg As Object)
        If (Not (Me.BlockIdentificationsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent BlockIdentificationsCompleted(Me, New BlockIdentificationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes plain Identification items from the common namespace rather than call items, and
    ''' reports failures in the same IdentificationErrorList shape as BlockIdentifications.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/UnblockIdentific"& _ 
        "ations", RequestElementName:="UnblockIdentificationsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function UnblockIdentifications(<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)> ByVal Identifications() As Identification) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("IdentificationErrorList")> IdentificationError()
        ' The identifications are wrapped as one argument, matching the single parameter in the
        ' signature.
        Dim results() As Object = Me.Invoke("UnblockIdentifications", New Object() {Identifications})
        Return CType(results(0),IdentificationError())
    End Function
    
    Public Overloads Sub UnblockIdentificationsAsync(ByVal Identifications() As Identification)
        Me.UnblockIdentificationsAsync(Identifications, Nothing)
    End Sub
    
    Public Overloads Sub UnblockIdentificationsAsync(ByVal Identifications() As Identification, ByVal userState As Object)
        If (Me.UnblockIdentificationsOperationCompleted Is Nothing) Then
            Me.UnblockIdentificationsOperationCompleted = AddressOf Me.OnUnblockIdentificationsOperationCompleted
        End If
        Me.InvokeAsync("UnblockIdentifications", New Object() {Identifications}, Me.UnblockIdentificationsOperationCompleted, userState)
    End Sub
    
    Private Sub OnUnblockIdentificationsOperationCompleted(ByVal arg As Object)
        If (Not (Me.UnblockIdentificationsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent UnblockIdentificationsCompleted(Me, New UnblockIdentificationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Consumption identifiers and the returned ConsumptionList both use the sales namespace. Each
    ''' returned ConsumptionItem describes one consumption status.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/CheckOrderConsump"& _ 
        "tionStatus", RequestElementName:="CheckOrderConsumptionStatusRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function CheckOrderConsumptionStatus(<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales", IsNullable:=false)> ByVal ConsumptionIdentifierList() As ConsumptionIdentifier) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("ConsumptionList")> ConsumptionItem()
        ' The identifier list is sent as one wrapped argument.
        Dim results() As Object = Me.Invoke("CheckOrderConsumptionStatus", New Object() {ConsumptionIdentifierList})
        Return CType(results(0),ConsumptionItem())
    End Function
    
    Public Overloads Sub CheckOrderConsumptionStatusAsync(ByVal ConsumptionIdentifierList() As ConsumptionIdentifier)
        Me.CheckOrderConsumptionStatusAsync(ConsumptionIdentifierList, Nothing)
    End Sub
    
    Public Overloads Sub CheckOrderConsumptionStatusAsync(ByVal ConsumptionIdentifierList() As ConsumptionIdentifier, ByVal userState As Object)
        If (Me.CheckOrderConsumptionStatusOperationCompleted Is Nothing) Then
            Me.CheckOrderConsumptionStatusOperationCompleted = AddressOf Me.OnCheckOrderConsumptionStatusOperationCompleted
        End If
        Me.InvokeAsync("CheckOrderConsumptionStatus", New Object() {ConsumptionIdentifierList}, Me.CheckOrderConsumptionStatusOperationCompleted, userState)
    End Sub
    
    Private Sub OnCheckOrderConsumptionStatusOperationCompleted(ByVal arg As Object)
        If (Not (Me.CheckOrderConsumptionStatusCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CheckOrderConsumptionStatusCompleted(Me, New CheckOrderConsumptionStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Parameterless. The reply is a SystemAvailabilities array of AccessLocationItem elements from
    ''' the contractor namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/CheckOnlineStatus", RequestElementName:="CheckOnlineStatusRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function CheckOnlineStatus() As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("SystemAvailabilities")> AccessLocationItem()
        ' The empty argument array matches the parameterless signature.
        Dim results() As Object = Me.Invoke("CheckOnlineStatus", New Object(-1) {})
        Return CType(results(0),AccessLocationItem())
    End Function
    
    Public Overloads Sub CheckOnlineStatusAsync()
        Me.CheckOnlineStatusAsync(Nothing)
    End Sub
    
    Public Overloads Sub CheckOnlineStatusAsync(ByVal userState As Object)
        If (Me.CheckOnlineStatusOperationCompleted Is Nothing) Then
            Me.CheckOnlineStatusOperationCompleted = AddressOf Me.OnCheckOnlineStatusOperationCompleted
        End If
        Me.InvokeAsync("CheckOnlineStatus", New Object(-1) {}, Me.CheckOnlineStatusOperationCompleted, userState)
    End Sub
    
    Private Sub OnCheckOnlineStatusOperationCompleted(ByVal arg As Object)
        If (Not (Me.CheckOnlineStatusCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CheckOnlineStatusCompleted(Me, New CheckOnlineStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The single string parameter is serialized as a PermissionSerialNumber element inside the
    ''' wrapper, and the reply is one Permission element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/GetPermission", RequestElementName:="GetPermissionRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetPermission(ByVal PermissionSerialNumber As String) As <System.Xml.Serialization.XmlElementAttribute("Permission")> Permission
        ' A lone string can go into the Object array directly, because no array covariance is
        ' involved.
        Dim results() As Object = Me.Invoke("GetPermission", New Object() {PermissionSerialNumber})
        Return CType(results(0),Permission)
    End Function
    
    Public Overloads Sub GetPermissionAsync(ByVal PermissionSerialNumber As String)
        Me.GetPermissionAsync(PermissionSerialNumber, Nothing)
    End Sub
    
    Public Overloads Sub GetPermissionAsync(ByVal PermissionSerialNumber As String, ByVal userState As Object)
        If (Me.GetPermissionOperationCompleted Is Nothing) Then
            Me.GetPermissionOperationCompleted = AddressOf Me.OnGetPermissionOperationCompleted
        End If
        Me.InvokeAsync("GetPermission", New Object() {PermissionSerialNumber}, Me.GetPermissionOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetPermissionOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetPermissionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetPermissionCompleted(Me, New GetPermissionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' StartDateSpecified and EndDateSpecified carry XmlIgnore and follow the XmlSerializer
    ''' Specified convention. Each flag decides whether its date is written at all. Example:
    ''' StartDate = any date with StartDateSpecified = False sends no start date. EndDate with
    ''' EndDateSpecified = True sends that end date. OnlyValidOnes is always sent.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/GetPermissions", RequestElementName:="GetPermissionsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function GetPermissions(ByVal Identification As Identification, ByVal StartDate As Date, <System.Xml.Serialization.XmlIgnoreAttribute()> ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, <System.Xml.Serialization.XmlIgnoreAttribute()> ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("Permissions")> Permission()
        ' The order of this array must match the parameter order in the signature. Invoke maps
        ' arguments by position, so the flags must follow their dates.
        Dim results() As Object = Me.Invoke("GetPermissions", New Object() {Identification, StartDate, StartDateSpecified, EndDate, EndDateSpecified, OnlyValidOnes})
        Return CType(results(0),Permission())
    End Function
    
    Public Overloads Sub GetPermissionsAsync(ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean)
        Me.GetPermissionsAsync(Identification, StartDate, StartDateSpecified, EndDate, EndDateSpecified, OnlyValidOnes, Nothing)
    End Sub
    
    ''' <summary>
    ''' The async form takes the same six values in the same order, plus userState, and builds an
    ''' identical argument array.
    ''' </summary>
    Public Overloads Sub GetPermissionsAsync(ByVal Identification As Identification, ByVal StartDate As Date, ByVal StartDateSpecified As Boolean, ByVal EndDate As Date, ByVal EndDateSpecified As Boolean, ByVal OnlyValidOnes As Boolean, ByVal userState As Object)
        If (Me.GetPermissionsOperationCompleted Is Nothing) Then
            Me.GetPermissionsOperationCompleted = AddressOf Me.OnGetPermissionsOperationCompleted
        End If
        Me.InvokeAsync("GetPermissions", New Object() {Identification, StartDate, StartDateSpecified, EndDate, EndDateSpecified, OnlyValidOnes}, Me.GetPermissionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetPermissionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetPermissionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetPermissionsCompleted(Me, New GetPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Call items are serialized in the permission namespace. Failures come back as a
    ''' PermissionErrorList in the common namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/BlockPermissions", RequestElementName:="BlockPermissionsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function BlockPermissions(<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission", IsNullable:=false)> ByVal BlockPermissionCallItems() As BlockPermissionCallItem) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("PermissionErrorList")> PermissionError()
        ' The call-item array is wrapped as one argument.
        Dim results() As Object = Me.Invoke("BlockPermissions", New Object() {BlockPermissionCallItems})
        Return CType(results(0),PermissionError())
    End Function
    
    Public Overloads Sub BlockPermissionsAsync(ByVal BlockPermissionCallItems() As BlockPermissionCallItem)
        Me.BlockPermissionsAsync(BlockPermissionCallItems, Nothing)
    End Sub
    
    Public Overloads Sub BlockPermissionsAsync(ByVal BlockPermissionCallItems() As BlockPermissionCallItem, ByVal userState As Object)
        If (Me.BlockPermissionsOperationCompleted Is Nothing) Then
            Me.BlockPermissionsOperationCompleted = AddressOf Me.OnBlockPermissionsOperationCompleted
        End If
        Me.InvokeAsync("BlockPermissions", New Object() {BlockPermissionCallItems}, Me.BlockPermissionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnBlockPermissionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.BlockPermissionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent BlockPermissionsCompleted(Me, New BlockPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The string array is written as repeated PermissionSerialNumber elements in the permission
    ''' namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/UnblockPermissions", RequestElementName:="UnblockPermissionsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function UnblockPermissions(<System.Xml.Serialization.XmlArrayItemAttribute("PermissionSerialNumber", [Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission", IsNullable:=false)> ByVal PermissionSerialNumbers() As String) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("PermissionErrorList")> PermissionError()
        ' Wrapping matters most here, because a String array would otherwise convert to an Object
        ' array and spread into separate parameters.
        Dim results() As Object = Me.Invoke("UnblockPermissions", New Object() {PermissionSerialNumbers})
        Return CType(results(0),PermissionError())
    End Function
    
    Public Overloads Sub UnblockPermissionsAsync(ByVal PermissionSerialNumbers() As String)
        Me.UnblockPermissionsAsync(PermissionSerialNumbers, Nothing)
    End Sub
    
    Public Overloads Sub UnblockPermissionsAsync(ByVal PermissionSerialNumbers() As String, ByVal userState As Object)
        If (Me.UnblockPermissionsOperationCompleted Is Nothing) Then
            Me.UnblockPermissionsOperationCompleted = AddressOf Me.OnUnblockPermissionsOperationCompleted
        End If
        Me.InvokeAsync("UnblockPermissions", New Object() {PermissionSerialNumbers}, Me.UnblockPermissionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnUnblockPermissionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.UnblockPermissionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent UnblockPermissionsCompleted(Me, New UnblockPermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Update items use the permission namespace and share the PermissionErrorList reply shape with
    ''' the block and unblock operations.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/UpdatePermissions", RequestElementName:="UpdatePermissionsRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue")>  _
    Public Function UpdatePermissions(<System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission", IsNullable:=false)> ByVal UpdatePermissionCallItems() As UpdatePermissionCallItem) As <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false),  _
        System.Xml.Serialization.XmlArrayAttribute("PermissionErrorList")> PermissionError()
        ' The update items are passed as one wrapped argument.
        Dim results() As Object = Me.Invoke("UpdatePermissions", New Object() {UpdatePermissionCallItems})
        Return CType(results(0),PermissionError())
    End Function
    
    Public Overloads Sub UpdatePermissionsAsync(ByVal UpdatePermissionCallItems() As UpdatePermissionCallItem)
        Me.UpdatePermissionsAsync(UpdatePermissionCallItems, Nothing)
    End Sub
    
    Public Overloads Sub UpdatePermissionsAsync(ByVal UpdatePermissionCallItems() As UpdatePermissionCallItem, ByVal userState As Object)
        If (Me.UpdatePermissionsOperationCompleted Is Nothing) Then
            Me.UpdatePermissionsOperationCompleted = AddressOf Me.OnUpdatePermissionsOperationCompleted
        End If
        Me.InvokeAsync("UpdatePermissions", New Object() {UpdatePermissionCallItems}, Me.UpdatePermissionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnUpdatePermissionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.UpdatePermissionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent UpdatePermissionsCompleted(Me, New UpdatePermissionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Parameterless. The reply is read from a Version element and cast to the Version type that
    ''' this file's namespace resolves to.
    ''' </summary>
    <System.Web.Services.Protocols.SoapHeaderAttribute("AuthenticationHeaderValue"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.torvozo.com/contractor/dtaservice/v9/contractorservice/GetVersion", RequestElementName:="GetVersionRequest", RequestNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", ResponseNamespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetVersion() As <System.Xml.Serialization.XmlElementAttribute("Version")> Version
        ' An empty argument list is sent, and the single result is cast.
        Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
        Return CType(results(0),Version)
    End Function
    
    Public Overloads Sub GetVersionAsync()
        Me.GetVersionAsync(Nothing)
    End Sub
    
    ''' <summary>
    ''' The same async pattern. Completion raises GetVersionCompleted.
    ''' </summary>
    Public Overloads Sub GetVersionAsync(ByVal userState As Object)
        If (Me.GetVersionOperationCompleted Is Nothing) Then
            Me.GetVersionOperationCompleted = AddressOf Me.OnGetVersionOperationCompleted
        End If
        Me.InvokeAsync("GetVersion", New Object(-1) {}, Me.GetVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetVersionOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetVersionCompleted(Me, New GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Forwards to the base implementation, which cancels the pending call started with the same
    ''' userState. That call's completion then reports Cancelled to its event.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' Decides whether an address is a localhost endpoint on a non-privileged port. Both the
    ''' constructor and the Url setter call it to drive the automatic credential behaviour.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        ' A missing URL counts as not local, so the System.Uri constructor below is never given
        ' Nothing.
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A relative or malformed URL makes this constructor throw instead of returning false.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class
