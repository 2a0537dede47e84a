
''' <summary>
''' Defines data classes exchanged as XML through XmlSerializer: sellers, ticket and cancellation
''' identifiers, consumption records, access locations, version strings, money and value amounts,
''' barcode and chip identifications, and an error hierarchy. Each class keeps private fields behind
''' plain get/set properties, and XmlType puts it in a schema namespace, so the XML depends on
''' property names and these attributes. Every class keeps a public parameterless constructor for
''' XmlSerializer; the others only fill properties. ErrorInformation registers its four subclasses
''' with XmlInclude.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class Seller
    
    Private ticketSellerIDField As String
    
    Private ticketSellerNameField As String
    
    Private pointOfSaleNameField As String
    
    ''' <summary>
    ''' An enum is a value type, so this holds a value even when never set; PosTypeSpecified decides
    ''' whether it is sent.
    ''' </summary>
    Private posTypeField As PosTypeEnum
    
    Private posTypeFieldSpecified As Boolean
    
    ''' <summary>
    ''' Fills the three strings only; PosTypeSpecified stays False, so a Seller built here is
    ''' written without a PosType element until the caller sets PosType and PosTypeSpecified to
    ''' True.
    ''' </summary>
    Public Sub New(ByVal TicketSellerID As String, ByVal TicketSellerName As String, ByVal PointOfSaleName As String)
        MyBase.New
        Me.TicketSellerID = TicketSellerID
        Me.TicketSellerName = TicketSellerName
        Me.PointOfSaleName = PointOfSaleName
    End Sub
    
    ''' <summary>
    ''' XmlSerializer needs this constructor to create the object before assigning each element it
    ''' reads; removing it breaks deserialization.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TicketSellerID() As String
        Get
            Return Me.ticketSellerIDField
        End Get
        Set
            Me.ticketSellerIDField = value
        End Set
    End Property
    
    Public Property TicketSellerName() As String
        Get
            Return Me.ticketSellerNameField
        End Get
        Set
            Me.ticketSellerNameField = value
        End Set
    End Property
    
    Public Property PointOfSaleName() As String
        Get
            Return Me.pointOfSaleNameField
        End Get
        Set
            Me.pointOfSaleNameField = value
        End Set
    End Property
    
    Public Property PosType() As PosTypeEnum
        Get
            Return Me.posTypeField
        End Get
        Set
            Me.posTypeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer's Specified convention: when False the PosType element is left out on write,
    ''' and on read the serializer sets it True when PosType is present.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property PosTypeSpecified() As Boolean
        Get
            Return Me.posTypeFieldSpecified
        End Get
        Set
            Me.posTypeFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Error for one cancelled item, naming the item id and reservation number next to the inherited
''' code and message; the XmlInclude on ErrorInformation lets it stand where the base type is
''' declared.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class CancelationError
    Inherits ErrorInformation
    
    Private itemIdField As String
    
    Private reservationNumberField As String
    
    ''' <summary>
    ''' Code and message go through the base two-argument constructor before the two identifiers are
    ''' set.
    ''' </summary>
    Public Sub New(ByVal ItemId As String, ByVal ReservationNumber As String, ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
        MyBase.New(ErrorCode, ErrorMessage)
        Me.ItemId = ItemId
        Me.ReservationNumber = ReservationNumber
    End Sub
    
    ''' <summary>
    ''' Copies ErrorCode and ErrorMessage out of an existing ErrorInformation, e.g. code 12 and
    ''' message "x" become this error's code 12 and message "x"; a Nothing ErrorInfo raises
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal ItemId As String, ByVal ReservationNumber As String, ByVal ErrorInfo As ErrorInformation)
        Me.New(ItemId, ReservationNumber, ErrorInfo.ErrorCode, ErrorInfo.ErrorMessage)
    End Sub
    
    ''' <summary>
    ''' Used by XmlSerializer when reading; until elements are assigned, ErrorCode is 0 and the
    ''' strings are Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ItemId() As String
        Get
            Return Me.itemIdField
        End Get
        Set
            Me.itemIdField = value
        End Set
    End Property
    
    Public Property ReservationNumber() As String
        Get
            Return Me.reservationNumberField
        End Get
        Set
            Me.reservationNumberField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class OrderError
    Inherits ErrorInformation
    
    ''' <summary>
    ''' Boolean is a value type, so SuccessfulFlag is always written and reads False unless set.
    ''' </summary>
    Private successfulFlagField As Boolean
    
    ''' <summary>
    ''' Only the flag is set; ErrorCode stays 0 and ErrorMessage stays Nothing, so no ErrorMessage
    ''' element is written.
    ''' </summary>
    Public Sub New(ByVal _successfulFlag As Boolean)
        MyBase.New
        Me.SuccessfulFlag = _successfulFlag
    End Sub
    
    ''' <summary>
    ''' Uses the parameterless base constructor and then the inherited setters, which gives the same
    ''' state as the base two-argument constructor.
    ''' </summary>
    Public Sub New(ByVal SuccessfulFlag As Boolean, ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
        MyBase.New
        Me.ErrorCode = ErrorCode
        Me.ErrorMessage = ErrorMessage
        Me.SuccessfulFlag = SuccessfulFlag
    End Sub
    
    ''' <summary>
    ''' Delegates with ErrorInfo's code and message; a Nothing ErrorInfo raises
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal SuccessfulFlag As Boolean, ByVal ErrorInfo As ErrorInformation)
        Me.New(SuccessfulFlag, ErrorInfo.ErrorCode, ErrorInfo.ErrorMessage)
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property SuccessfulFlag() As Boolean
        Get
            Return Me.successfulFlagField
        End Get
        Set
            Me.successfulFlagField = value
        End Set
    End Property
End Class

''' <summary>
''' Attaches an error code and message to the Identification it concerns; the property's declared
''' type is Identification, so an instance of a subclass such as BarcodeIdentification or
''' DataCarrierDescriptor can be stored in it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class IdentificationError
    Inherits ErrorInformation
    
    Private identificationField As Identification
    
    Public Sub New(ByVal identification As Identification, ByVal errorCode As Integer, ByVal errorMessage As String)
        MyBase.New
        Me.Identification = identification
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
    
    ''' <summary>
    ''' Copies code and message from ErrorInfo, which must not be Nothing or NullReferenceException
    ''' is raised.
    ''' </summary>
    Public Sub New(ByVal identification As Identification, ByVal ErrorInfo As ErrorInformation)
        Me.New(identification, ErrorInfo.ErrorCode, ErrorInfo.ErrorMessage)
    End Sub
    
    ''' <summary>
    ''' Passes code 0 and an empty message, so ErrorMessage becomes an empty string rather than
    ''' Nothing and is written as an empty element instead of being left out.
    ''' </summary>
    Public Sub New(ByVal identification As Identification)
        Me.New(identification, 0, "")
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property Identification() As Identification
        Get
            Return Me.identificationField
        End Get
        Set
            Me.identificationField = value
        End Set
    End Property
End Class

''' <summary>
''' Records one ticket item within a reservation together with a permission status.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class ConsumptionItem
    
    Private ticketItemIdField As String
    
    Private reservationIdField As String
    
    ''' <summary>
    ''' Enum value type, so Permission is always written, even on an instance built with the
    ''' parameterless constructor.
    ''' </summary>
    Private permissionField As PermissionStatusEnum
    
    ''' <summary>
    ''' Assignment order has no effect, since each setter only stores its value.
    ''' </summary>
    Public Sub New(ByVal ticketItemId As String, ByVal reservationId As String, ByVal permissionStatus As PermissionStatusEnum)
        MyBase.New
        Me.ReservationId = reservationId
        Me.TicketItemId = ticketItemId
        Me.Permission = permissionStatus
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TicketItemId() As String
        Get
            Return Me.ticketItemIdField
        End Get
        Set
            Me.ticketItemIdField = value
        End Set
    End Property
    
    Public Property ReservationId() As String
        Get
            Return Me.reservationIdField
        End Get
        Set
            Me.reservationIdField = value
        End Set
    End Property
    
    Public Property Permission() As PermissionStatusEnum
        Get
            Return Me.permissionField
        End Get
        Set
            Me.permissionField = value
        End Set
    End Property
End Class

''' <summary>
''' Attaches an error code and message to a permission serial number.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class PermissionError
    Inherits ErrorInformation
    
    Private permissionSerialNumberField As String
    
    Public Sub New(ByVal permissionSerialNumber As String, ByVal errorCode As Integer, ByVal errorMessage As String)
        MyBase.New
        Me.PermissionSerialNumber = permissionSerialNumber
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
    
    ''' <summary>
    ''' Same as the three-argument overload with code 0 and an empty message; the empty string,
    ''' unlike Nothing, is still written as an ErrorMessage element.
    ''' </summary>
    Public Sub New(ByVal permissionSerialNumber As String)
        Me.New(permissionSerialNumber, 0, "")
    End Sub
    
    ''' <summary>
    ''' Takes code and message from ErrorInfo; a Nothing ErrorInfo raises NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal permissionSerialNumber As String, ByVal ErrorInfo As ErrorInformation)
        Me.New(permissionSerialNumber, ErrorInfo.ErrorCode, ErrorInfo.ErrorMessage)
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property PermissionSerialNumber() As String
        Get
            Return Me.permissionSerialNumberField
        End Get
        Set
            Me.permissionSerialNumberField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs an access location id with an online flag; both become elements named after the
''' properties, so renaming either property changes the XML a peer must read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")>  _
Public Class AccessLocationItem
    
    Private accessLoccationIdField As String
    
    ''' <summary>
    ''' Value type, so the flag is always written and defaults to False.
    ''' </summary>
    Private systemOnlineFlagField As Boolean
    
    Public Sub New(ByVal accessLoccationId As String, ByVal systemOnlineFlag As Boolean)
        MyBase.New
        Me.AccessLoccationId = accessLoccationId
        Me.SystemOnlineFlag = systemOnlineFlag
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property AccessLoccationId() As String
        Get
            Return Me.accessLoccationIdField
        End Get
        Set
            Me.accessLoccationIdField = value
        End Set
    End Property
    
    Public Property SystemOnlineFlag() As Boolean
        Get
            Return Me.systemOnlineFlagField
        End Get
        Set
            Me.systemOnlineFlagField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries two version strings in the contractormessages namespace.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages")>  _
Public Class Version
    
    Private contractorSystemVersionField As String
    
    Private dTAContractorInterfaceVersionField As String
    
    ''' <summary>
    ''' The interfaceVersion argument fills DTAContractorInterfaceVersion; the two strings are
    ''' stored as given with no format check.
    ''' </summary>
    Public Sub New(ByVal contractorSystemVersion As String, ByVal interfaceVersion As String)
        MyBase.New
        Me.ContractorSystemVersion = contractorSystemVersion
        Me.DTAContractorInterfaceVersion = interfaceVersion
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ContractorSystemVersion() As String
        Get
            Return Me.contractorSystemVersionField
        End Get
        Set
            Me.contractorSystemVersionField = value
        End Set
    End Property
    
    Public Property DTAContractorInterfaceVersion() As String
        Get
            Return Me.dTAContractorInterfaceVersionField
        End Get
        Set
            Me.dTAContractorInterfaceVersionField = value
        End Set
    End Property
End Class

''' <summary>
''' Amount is a Decimal, so a value such as 12.35 keeps its exact decimal digits when read and
''' written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class Money
    
    Private amountField As Decimal
    
    Private currencyCodeField As CurrencyCodeEnum
    
    Public Sub New(ByVal amount As Decimal, ByVal currencyCode As CurrencyCodeEnum)
        MyBase.New
        Me.Amount = amount
        Me.CurrencyCode = currencyCode
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property Amount() As Decimal
        Get
            Return Me.amountField
        End Get
        Set
            Me.amountField = value
        End Set
    End Property
    
    Public Property CurrencyCode() As CurrencyCodeEnum
        Get
            Return Me.currencyCodeField
        End Get
        Set
            Me.currencyCodeField = value
        End Set
    End Property
End Class

''' <summary>
''' Base of the error types here; its XmlInclude list lets XmlSerializer write an instance of
''' CancelationError, IdentificationError, OrderError or PermissionError where ErrorInformation is
''' declared, marked with xsi:type and read back as that subclass. A new subclass needs its own
''' XmlInclude here, or serializing it in that position raises InvalidOperationException.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(CancelationError)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(IdentificationError)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(OrderError)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(PermissionError))>  _
Public Class ErrorInformation
    
    ''' <summary>
    ''' Integer value type: ErrorCode is always written and is 0 unless set.
    ''' </summary>
    Private errorCodeField As Integer
    
    Private errorMessageField As String
    
    ''' <summary>
    ''' Called by CancelationError's four-argument constructor; the other subclasses start from the
    ''' parameterless constructor and set both values afterwards.
    ''' </summary>
    Public Sub New(ByVal errorCode As Integer, ByVal errorMessage As String)
        MyBase.New
        Me.ErrorCode = errorCode
        Me.ErrorMessage = errorMessage
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ErrorCode() As Integer
        Get
            Return Me.errorCodeField
        End Get
        Set
            Me.errorCodeField = value
        End Set
    End Property
    
    Public Property ErrorMessage() As String
        Get
            Return Me.errorMessageField
        End Get
        Set
            Me.errorMessageField = value
        End Set
    End Property
End Class

''' <summary>
''' Identifies a data carrier by chip id, serial number and a Luhn number, as a subclass of
''' Identification.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class DataCarrierDescriptor
    Inherits Identification
    
    Private chipIdField As String
    
    Private serialNumberField As String
    
    ''' <summary>
    ''' Short limits the Luhn number to -32768 through 32767; as a value type it is always written,
    ''' 0 when unset.
    ''' </summary>
    Private luhnNumberField As Short
    
    Public Sub New(ByVal ChipId As String, ByVal SerialNumber As String, ByVal LuhnNumber As Short)
        MyBase.New
        Me.ChipId = ChipId
        Me.SerialNumber = SerialNumber
        Me.LuhnNumber = LuhnNumber
    End Sub
    
    ''' <summary>
    ''' Joins the three parts with hyphens: ChipId "A1", SerialNumber "500" and LuhnNumber 3 give
    ''' "A1-500-3". VB's string + treats Nothing as an empty string, so a missing ChipId yields
    ''' "-500-3" rather than an exception.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return (ChipId + ("-"  _
                    + (SerialNumber + ("-" + LuhnNumber.ToString))))
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property ChipId() As String
        Get
            Return Me.chipIdField
        End Get
        Set
            Me.chipIdField = value
        End Set
    End Property
    
    Public Property SerialNumber() As String
        Get
            Return Me.serialNumberField
        End Get
        Set
            Me.serialNumberField = value
        End Set
    End Property
    
    Public Property LuhnNumber() As Short
        Get
            Return Me.luhnNumberField
        End Get
        Set
            Me.luhnNumberField = value
        End Set
    End Property
End Class

''' <summary>
''' Identifies by a barcode value and the symbology it is encoded in, as a subclass of
''' Identification.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class BarcodeIdentification
    Inherits Identification
    
    Private identificatorField As String
    
    Private symbologyField As BarcodeSymbologyEnum
    
    Public Sub New(ByVal Identificator As String, ByVal Symbology As BarcodeSymbologyEnum)
        MyBase.New
        Me.Identificator = Identificator
        Me.Symbology = Symbology
    End Sub
    
    ''' <summary>
    ''' Returns only the barcode value, so two instances differing only in Symbology give the same
    ''' text; the result is Nothing when Identificator is unset.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Identificator
    End Function
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property Identificator() As String
        Get
            Return Me.identificatorField
        End Get
        Set
            Me.identificatorField = value
        End Set
    End Property
    
    Public Property Symbology() As BarcodeSymbologyEnum
        Get
            Return Me.symbologyField
        End Get
        Set
            Me.symbologyField = value
        End Set
    End Property
End Class

''' <summary>
''' Locates a consumption by ticket item, reservation and permission serial number; unlike
''' ConsumptionItem it carries the serial number instead of a permission status.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/sales")>  _
Public Class ConsumptionIdentifier
    
    Private ticketItemIdField As String
    
    Private reservationIdField As String
    
    Private permissionSerialNumberField As String
    
    ''' <summary>
    ''' Assignment order has no effect, since each setter only stores its value.
    ''' </summary>
    Public Sub New(ByVal TicketItemId As String, ByVal ReservationId As String, ByVal PermissionSerialNumber As String)
        MyBase.New
        Me.ReservationId = ReservationId
        Me.TicketItemId = TicketItemId
        Me.PermissionSerialNumber = PermissionSerialNumber
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TicketItemId() As String
        Get
            Return Me.ticketItemIdField
        End Get
        Set
            Me.ticketItemIdField = value
        End Set
    End Property
    
    Public Property ReservationId() As String
        Get
            Return Me.reservationIdField
        End Get
        Set
            Me.reservationIdField = value
        End Set
    End Property
    
    Public Property PermissionSerialNumber() As String
        Get
            Return Me.permissionSerialNumberField
        End Get
        Set
            Me.permissionSerialNumberField = value
        End Set
    End Property
End Class

''' <summary>
''' Identifies one ticket item inside a reservation, with a cancellation date.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages")>  _
Public Class TicketIdentifier
    
    Private ticketItemIDField As String
    
    Private reservationNumberField As String
    
    ''' <summary>
    ''' Date is a value type, so CancellationDate is always written; neither constructor sets it, so
    ''' it holds Date.MinValue unless assigned.
    ''' </summary>
    Private cancellationDateField As Date
    
    Public Sub New(ByVal TicketItemId As String, ByVal ReservationNumber As String)
        MyBase.New
        Me.ReservationNumber = ReservationNumber
        Me.TicketItemID = TicketItemId
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TicketItemID() As String
        Get
            Return Me.ticketItemIDField
        End Get
        Set
            Me.ticketItemIDField = value
        End Set
    End Property
    
    Public Property ReservationNumber() As String
        Get
            Return Me.reservationNumberField
        End Get
        Set
            Me.reservationNumberField = value
        End Set
    End Property
    
    Public Property CancellationDate() As Date
        Get
            Return Me.cancellationDateField
        End Get
        Set
            Me.cancellationDateField = value
        End Set
    End Property
End Class

''' <summary>
''' Groups TicketIdentifier entries under one order item with a cancellation price, an optional
''' seller and two cancel ids.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contractormessages")>  _
Public Class TicketItemIdentifier
    
    Private ticketOrderItemIDField As String
    
    Private ticketItemsField() As TicketIdentifier
    
    Private cancelationPriceField As Money
    
    Private sellerField As Seller
    
    Private cancelTicketOrderItemIDField As String
    
    Private cancelOrderIDField As String
    
    ''' <summary>
    ''' Stores the caller's array reference rather than a copy, so later changes to that array show
    ''' here; Seller, CancelTicketOrderItemID and CancelOrderID stay Nothing and are left out of the
    ''' XML until set.
    ''' </summary>
    Public Sub New(ByVal TicketOrderItemID As String, ByVal CancelationPrice As Money, ByVal TicketItems() As TicketIdentifier)
        MyBase.New
        Me.TicketOrderItemID = TicketOrderItemID
        Me.CancelationPrice = CancelationPrice
        Me.TicketItems = TicketItems
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Property TicketOrderItemID() As String
        Get
            Return Me.ticketOrderItemIDField
        End Get
        Set
            Me.ticketOrderItemIDField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each entry is written as a TicketIdentifier child of TicketItems; Nothing entries are
    ''' skipped, and a Nothing array leaves out TicketItems entirely.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property TicketItems() As TicketIdentifier()
        Get
            Return Me.ticketItemsField
        End Get
        Set
            Me.ticketItemsField = value
        End Set
    End Property
    
    Public Property CancelationPrice() As Money
        Get
            Return Me.cancelationPriceField
        End Get
        Set
            Me.cancelationPriceField = value
        End Set
    End Property
    
    Public Property Seller() As Seller
        Get
            Return Me.sellerField
        End Get
        Set
            Me.sellerField = value
        End Set
    End Property
    
    Public Property CancelTicketOrderItemID() As String
        Get
            Return Me.cancelTicketOrderItemIDField
        End Get
        Set
            Me.cancelTicketOrderItemIDField = value
        End Set
    End Property
    
    Public Property CancelOrderID() As String
        Get
            Return Me.cancelOrderIDField
        End Get
        Set
            Me.cancelOrderIDField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no members of its own; it gives a HistoryEntry a distinct XML type in the permission
''' namespace, and its constructor fills the inherited Id, Usage and UsageTime.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _
Public Class SalesHistoryEntry
    Inherits HistoryEntry
    
    Public Sub New(ByVal Id As String, ByVal Usage As UsageEnum, ByVal UsageTime As Date)
        MyBase.New
        Me.Id = Id
        Me.Usage = Usage
        Me.UsageTime = UsageTime
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' A quantity with a unit; Amount is a Decimal, though both constructors accept only whole numbers.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class Value
    
    ''' <summary>
    ''' Decimal holds about 28 significant digits, so any ULong handed to the constructor is kept
    ''' exactly.
    ''' </summary>
    Private amountField As Decimal
    
    Private unitField As ValueUnitEnum
    
    ''' <summary>
    ''' ULong widens to Decimal without loss, so every value up to ULong.MaxValue is stored exactly.
    ''' </summary>
    Public Sub New(ByVal Amount As ULong, ByVal Unit As ValueUnitEnum)
        MyBase.New
        Me.Amount = Amount
        Me.Unit = Unit
    End Sub
    
    ''' <summary>
    ''' Lets an Integer such as the literal 5 be passed directly, storing 5 as Amount; Integer to
    ''' ULong is narrowing, so Option Strict would otherwise demand an explicit conversion. With
    ''' VB's default overflow checking, CULng raises OverflowException for a negative argument, so
    ''' Amount must be zero or more.
    ''' </summary>
    Public Sub New(ByVal Amount As Integer, ByVal Unit As ValueUnitEnum)
        MyBase.New
        Me.Amount = CULng(Amount)
        Me.Unit = Unit
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Fractional amounts can be set here directly, although neither constructor produces them.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Return Me.amountField
        End Get
        Set
            Me.amountField = value
        End Set
    End Property
    
    Public Property Unit() As ValueUnitEnum
        Get
            Return Me.unitField
        End Get
        Set
            Me.unitField = value
        End Set
    End Property
End Class

''' <summary>
''' Reports a defined, consumed and remaining Value, optionally with localized location names; the
''' three values are stored as given, with no arithmetic between them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _
Public Class ValueInfo
    
    Private locationNameField() As LocalizedText
    
    Private definedValueField As Value
    
    Private consumedValueField As Value
    
    Private remainingValueField As Value
    
    ''' <summary>
    ''' LocationName is not set here, so it stays Nothing and no LocationName element is written
    ''' until it is assigned.
    ''' </summary>
    Public Sub New(ByVal DefinedValue As Value, ByVal ConsumedValue As Value, ByVal RemainingValue As Value)
        MyBase.New
        Me.DefinedValue = DefinedValue
        Me.ConsumedValue = ConsumedValue
        Me.RemainingValue = RemainingValue
    End Sub
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Items are written in the common namespace rather than this class's namespace, and Nothing
    ''' entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=false)>  _
    Public Property LocationName() As LocalizedText()
        Get
            Return Me.locationNameField
        End Get
        Set
            Me.locationNameField = value
        End Set
    End Property
    
    Public Property DefinedValue() As Value
        Get
            Return Me.definedValueField
        End Get
        Set
            Me.definedValueField = value
        End Set
    End Property
    
    Public Property ConsumedValue() As Value
        Get
            Return Me.consumedValueField
        End Get
        Set
            Me.consumedValueField = value
        End Set
    End Property
    
    Public Property RemainingValue() As Value
        Get
            Return Me.remainingValueField
        End Get
        Set
            Me.remainingValueField = value
        End Set
    End Property
End Class
