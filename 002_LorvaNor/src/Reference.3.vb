
''' <summary>
''' Defines the XML-serializable catalog product types and the asynchronous completion types of a
''' web-service client. PackageProduct and TicketProduct derive from MerchandizeProduct, which
''' derives from Product, and ValidationProduct derives from TicketProduct. XmlSerializer maps each
''' public property to an element in the catalog namespace and uses the XmlInclude lists to read and
''' write derived instances through base-typed references. Each optional value-type property has an
''' XmlIgnore'd Specified flag that decides whether its element is written. The CompletedEventArgs
''' classes and their delegates carry one service call's outcome, and the enums fix the allowed text
''' of several elements.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class PackageProduct
    Inherits MerchandizeProduct
    
    ''' <summary>
    ''' Holds the package's minimum item quantity. As a ULong it cannot be negative, and it stays 0
    ''' until it is assigned or read from XML.
    ''' </summary>
    Private minItemQuantityField As ULong
    
    ''' <summary>
    ''' Marks whether MinItemQuantity holds a real value. XmlSerializer writes the MinItemQuantity
    ''' element only while the matching Specified property is True, and sets it to True when it
    ''' reads that element. A caller that assigns MinItemQuantity without also setting
    ''' MinItemQuantitySpecified loses the value on serialization.
    ''' </summary>
    Private minItemQuantityFieldSpecified As Boolean
    
    ''' <summary>
    ''' Holds the items that make up the package. When this is Nothing the PackageItems element is
    ''' left out entirely; an empty array gives an empty wrapper element instead.
    ''' </summary>
    Private packageItemsField() As PackageItem
    
    ''' <summary>
    ''' No range check is applied, so any value from 0 up to ULong.MaxValue is stored exactly as
    ''' given.
    ''' </summary>
    Public Property MinItemQuantity() As ULong
        Get
            Return Me.minItemQuantityField
        End Get
        Set
            Me.minItemQuantityField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; it only controls whether the MinItemQuantity
    ''' element is emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinItemQuantitySpecified() As Boolean
        Get
            Return Me.minItemQuantityFieldSpecified
        End Get
        Set
            Me.minItemQuantityFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' With IsNullable false, entries are written as plain PackageItem elements with no nil form.
    ''' The array should therefore hold no Nothing entries if its length must survive a write and
    ''' read back.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property PackageItems() As PackageItem()
        Get
            Return Me.packageItemsField
        End Get
        Set
            Me.packageItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' XmlInclude tells XmlSerializer that a MerchandizeProduct-typed slot may hold TicketProduct,
''' PackageProduct or ValidationProduct instances, which it writes and reads with an xsi:type
''' marker. A new subclass must be listed here, or serializing it through this type fails.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketProduct)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(PackageProduct)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidationProduct))>  _
Public Class MerchandizeProduct
    Inherits Product
    
    ''' <summary>
    ''' This plain Boolean has no Specified partner and no DefaultValue, so it is always written, as
    ''' false when never set.
    ''' </summary>
    Private contactRequiredField As Boolean
    
    ''' <summary>
    ''' Holds a reference-typed value; when it is Nothing, XmlSerializer omits the
    ''' VariablePriceInput element.
    ''' </summary>
    Private variablePriceInputField As VariablePriceInput
    
    Private maxIssueQuantityField As ULong
    
    ''' <summary>
    ''' Uses the same Specified pattern as the other optional numbers: MaxIssueQuantity reaches the
    ''' XML only while this flag is True.
    ''' </summary>
    Private maxIssueQuantityFieldSpecified As Boolean
    
    ''' <summary>
    ''' Nothing ties this to MaxIssueQuantity. A minimum of 5 with a maximum of 2 is stored and
    ''' serialized as is.
    ''' </summary>
    Private minIssueQuantityField As ULong
    
    Private minIssueQuantityFieldSpecified As Boolean
    
    ''' <summary>
    ''' Holds an identifier string, not a period itself; Nothing omits the element.
    ''' </summary>
    Private issueValidityPeriodIdField As String
    
    ''' <summary>
    ''' Follows the same rules as PackageItems: Nothing omits the wrapper element, and the array
    ''' should contain no Nothing entries.
    ''' </summary>
    Private additionalProductItemsField() As AdditionalProductItemMapItem
    
    Public Property ContactRequired() As Boolean
        Get
            Return Me.contactRequiredField
        End Get
        Set
            Me.contactRequiredField = value
        End Set
    End Property
    
    Public Property VariablePriceInput() As VariablePriceInput
        Get
            Return Me.variablePriceInputField
        End Get
        Set
            Me.variablePriceInputField = value
        End Set
    End Property
    
    Public Property MaxIssueQuantity() As ULong
        Get
            Return Me.maxIssueQuantityField
        End Get
        Set
            Me.maxIssueQuantityField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The flag stays in memory only; it decides whether MaxIssueQuantity is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MaxIssueQuantitySpecified() As Boolean
        Get
            Return Me.maxIssueQuantityFieldSpecified
        End Get
        Set
            Me.maxIssueQuantityFieldSpecified = value
        End Set
    End Property
    
    Public Property MinIssueQuantity() As ULong
        Get
            Return Me.minIssueQuantityField
        End Get
        Set
            Me.minIssueQuantityField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MinIssueQuantitySpecified() As Boolean
        Get
            Return Me.minIssueQuantityFieldSpecified
        End Get
        Set
            Me.minIssueQuantityFieldSpecified = value
        End Set
    End Property
    
    Public Property IssueValidityPeriodId() As String
        Get
            Return Me.issueValidityPeriodIdField
        End Get
        Set
            Me.issueValidityPeriodIdField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each entry is written as a non-nil AdditionalProductItemMapItem element inside the
    ''' AdditionalProductItems wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property AdditionalProductItems() As AdditionalProductItemMapItem()
        Get
            Return Me.additionalProductItemsField
        End Get
        Set
            Me.additionalProductItemsField = value
        End Set
    End Property
End Class

''' <summary>
''' This XmlInclude lets a TicketProduct-typed reference carry a ValidationProduct through
''' serialization, in addition to the listing on MerchandizeProduct.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(ValidationProduct)),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class TicketProduct
    Inherits MerchandizeProduct
    
    ''' <summary>
    ''' Starts True to match the DefaultValue(true) on Coding. XmlSerializer leaves the element out
    ''' when the value equals that default, and a message without the element leaves this
    ''' initializer in place, so both sides agree on True. Changing either the initializer or the
    ''' attribute without the other breaks that round trip.
    ''' </summary>
    Private codingField As Boolean = True
    
    ''' <summary>
    ''' Paired with DefaultValue(true) in the same way as codingField. A Printing of True is not
    ''' written, and an absent element reads back as True.
    ''' </summary>
    Private printingField As Boolean = True
    
    ''' <summary>
    ''' Starts at the no member. No DefaultValue attribute applies, so the element is written even
    ''' when it keeps this value.
    ''' </summary>
    Private photoRequiredField As NoOptionalMandatoryEnum = NoOptionalMandatoryEnum.no
    
    ''' <summary>
    ''' The explicit False equals the Boolean default. With no DefaultValue attribute, the element
    ''' is always written.
    ''' </summary>
    Private depotPossibleField As Boolean = False
    
    ''' <summary>
    ''' Has no initializer, so it starts False and, like depotPossibleField, is always serialized.
    ''' </summary>
    Private predatingPossibleField As Boolean
    
    ''' <summary>
    ''' Holds an identifier string resolved elsewhere; it is omitted from the XML when Nothing.
    ''' </summary>
    Private defaultTicketMediaIdField As String
    
    Private validityCategoryIdField As String
    
    ''' <summary>
    ''' Follows the same array rules as the other mapped lists: Nothing drops the element, and
    ''' entries must not be Nothing.
    ''' </summary>
    Private printMaskMapField() As PrintMaskMapItem
    
    <System.ComponentModel.DefaultValueAttribute(true)>  _
    Public Property Coding() As Boolean
        Get
            Return Me.codingField
        End Get
        Set
            Me.codingField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(true)>  _
    Public Property Printing() As Boolean
        Get
            Return Me.printingField
        End Get
        Set
            Me.printingField = value
        End Set
    End Property
    
    Public Property PhotoRequired() As NoOptionalMandatoryEnum
        Get
            Return Me.photoRequiredField
        End Get
        Set
            Me.photoRequiredField = value
        End Set
    End Property
    
    Public Property DepotPossible() As Boolean
        Get
            Return Me.depotPossibleField
        End Get
        Set
            Me.depotPossibleField = value
        End Set
    End Property
    
    Public Property PredatingPossible() As Boolean
        Get
            Return Me.predatingPossibleField
        End Get
        Set
            Me.predatingPossibleField = value
        End Set
    End Property
    
    Public Property DefaultTicketMediaId() As String
        Get
            Return Me.defaultTicketMediaIdField
        End Get
        Set
            Me.defaultTicketMediaIdField = value
        End Set
    End Property
    
    Public Property ValidityCategoryId() As String
        Get
            Return Me.validityCategoryIdField
        End Get
        Set
            Me.validityCategoryIdField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
    Public Property PrintMaskMap() As PrintMaskMapItem()
        Get
            Return Me.printMaskMapField
        End Get
        Set
            Me.printMaskMapField = value
        End Set
    End Property
End Class

''' <summary>
''' This is the deepest product type here. It inherits every ticket and merchandize element and adds
''' the validation ones, which XmlSerializer writes after the members of its base types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Class ValidationProduct
    Inherits TicketProduct
    
    ''' <summary>
    ''' Holds a plain string with no Specified flag; it is omitted only when Nothing.
    ''' </summary>
    Private validationCodeField As String
    
    ''' <summary>
    ''' This value type defaults to the enum's zero member. The Specified flag is the only way to
    ''' tell an unset type from a real choice of that member.
    ''' </summary>
    Private validationTypeField As ValidationTypeEnum
    
    Private validationTypeFieldSpecified As Boolean
    
    ''' <summary>
    ''' Decimal keeps the value free of binary rounding. It is sent only while
    ''' ValidationValueSpecified is True, so 0 and "not given" stay distinguishable.
    ''' </summary>
    Private validationValueField As Decimal
    
    Private validationValueFieldSpecified As Boolean
    
    ''' <summary>
    ''' Holds a reference-typed provider that is omitted from the XML when Nothing.
    ''' </summary>
    Private validationProviderField As ValidationProvider
    
    Public Property ValidationCode() As String
        Get
            Return Me.validationCodeField
        End Get
        Set
            Me.validationCodeField = value
        End Set
    End Property
    
    Public Property ValidationType() As ValidationTypeEnum
        Get
            Return Me.validationTypeField
        End Get
        Set
            Me.validationTypeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept out of the XML; setting it False suppresses ValidationType on the next write.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValidationTypeSpecified() As Boolean
        Get
            Return Me.validationTypeFieldSpecified
        End Get
        Set
            Me.validationTypeFieldSpecified = value
        End Set
    End Property
    
    Public Property ValidationValue() As Decimal
        Get
            Return Me.validationValueField
        End Get
        Set
            Me.validationValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept out of the XML; it decides whether ValidationValue is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValidationValueSpecified() As Boolean
        Get
            Return Me.validationValueFieldSpecified
        End Get
        Set
            Me.validationValueFieldSpecified = value
        End Set
    End Property
    
    Public Property ValidationProvider() As ValidationProvider
        Get
            Return Me.validationProviderField
        End Get
        Set
            Me.validationProviderField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries the event data for the asynchronous GetProductCatalog call. The same shape repeats for
''' every operation below; the classes differ only in the type Result casts to.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetProductCatalogCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the raw return values of the call; only index 0 is ever read.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend keeps construction inside this assembly. The base constructor stores the error,
    ''' cancellation flag and user state that Result checks.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Catalog
        Get
            ' Throws before results is read when the call failed or was cancelled. Error set gives
            ' a TargetInvocationException wrapping it; otherwise a cancellation gives an
            ' InvalidOperationException. Handlers should test Error and Cancelled before touching
            ' Result.
            Me.RaiseExceptionIfNecessary
            ' Casts the first return value directly. A value of another type throws
            ' InvalidCastException, while Nothing comes back as Nothing.
            Return CType(Me.results(0),Catalog)
        End Get
    End Property
End Class

''' <summary>
''' Follows the same pattern, returning a single Contractor.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetContractorDataCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Contractor
        Get
            Me.RaiseExceptionIfNecessary
            ' Returns only index 0; any further return values in results are ignored.
            Return CType(Me.results(0),Contractor)
        End Get
    End Property
End Class

''' <summary>
''' Follows the same pattern for BookOrders, whose result is an array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class BookOrdersCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As OrderConfirmation()
        Get
            Me.RaiseExceptionIfNecessary
            ' An array result arrives as one element holding the whole array. Index 0 is the
            ' complete OrderConfirmation array, not its first confirmation.
            Return CType(Me.results(0),OrderConfirmation())
        End Get
    End Property
End Class

''' <summary>
''' CancelItems and CancelTicketItems both return CancelationError arrays but keep separate classes,
''' so each completion event has its own handler type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CancelItemsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As CancelationError()
        Get
            Me.RaiseExceptionIfNecessary
            ' Gives the whole error array from index 0 after the failure check.
            Return CType(Me.results(0),CancelationError())
        End Get
    End Property
End Class

''' <summary>
''' Has the same shape as CancelItemsCompletedEventArgs, raised for the CancelTicketItems operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CancelTicketItemsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As CancelationError()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),CancelationError())
        End Get
    End Property
End Class

''' <summary>
''' BlockIdentifications and UnblockIdentifications share the IdentificationError array result type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class BlockIdentificationsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As IdentificationError()
        Get
            Me.RaiseExceptionIfNecessary
            ' Throws first on failure or cancellation, then casts the stored array.
            Return CType(Me.results(0),IdentificationError())
        End Get
    End Property
End Class

''' <summary>
''' Mirrors BlockIdentificationsCompletedEventArgs for the unblock operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class UnblockIdentificationsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As IdentificationError()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),IdentificationError())
        End Get
    End Property
End Class

''' <summary>
''' Carries the ConsumptionItem array returned by CheckOrderConsumptionStatus.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CheckOrderConsumptionStatusCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As ConsumptionItem()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),ConsumptionItem())
        End Get
    End Property
End Class

''' <summary>
''' Carries the AccessLocationItem array returned by CheckOnlineStatus.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CheckOnlineStatusCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As AccessLocationItem()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),AccessLocationItem())
        End Get
    End Property
End Class

''' <summary>
''' GetPermission yields one Permission, while GetPermissions below yields an array; the casts must
''' match or Result throws.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetPermissionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Permission
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Permission)
        End Get
    End Property
End Class

''' <summary>
''' Returns the Permission array as a whole from index 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetPermissionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Permission()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Permission())
        End Get
    End Property
End Class

''' <summary>
''' Block, Unblock and UpdatePermissions all report PermissionError arrays through identically
''' shaped classes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class BlockPermissionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As PermissionError()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),PermissionError())
        End Get
    End Property
End Class

''' <summary>
''' Follows the same shape as BlockPermissionsCompletedEventArgs, for the unblock call.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class UnblockPermissionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As PermissionError()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),PermissionError())
        End Get
    End Property
End Class

''' <summary>
''' Follows the same shape again, for UpdatePermissions.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class UpdatePermissionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As PermissionError()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),PermissionError())
        End Get
    End Property
End Class

''' <summary>
''' Result casts to the Version type in scope here; the cast fails if the stored value is of another
''' type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetVersionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Version
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Version)
        End Get
    End Property
End Class


''' <summary>
''' XmlSerializer writes and reads the member name as text. Renaming a member changes the wire
''' value, while its number (Mandatory 0, Recommended 1, Optional 2) matters only inside the
''' program.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum AdditionalProductUsageEnum
    
    Mandatory
    
    Recommended
    
    ''' <summary>
    ''' The brackets escape the VB keyword Optional; the XML text is Optional without brackets.
    ''' </summary>
    [Optional]
End Enum

''' <summary>
''' Belongs to the common namespace rather than catalog, so the element's namespace must match for
''' the value to bind.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum AttributeCategoryEnum
    
    Any
    
    Pricing
    
    Permission
    
    SalesChannel
End Enum

''' <summary>
''' Members are numbered by position from 0, so Standard_2Of5 is 0 and QR_Code is 10. Inserting a
''' member in the middle shifts later numbers for code that stores them as integers, though the XML
''' text stays the same.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum BarcodeSymbologyEnum
    
    Standard_2Of5
    
    Interleaved_2Of5
    
    EAN
    
    UPC
    
    Code_39
    
    Code_93
    
    Code_128
    
    DataMatrix_2D
    
    MSI
    
    Other
    
    QR_Code
End Enum

''' <summary>
''' Text values are B2BImage and B2CImage; any other text fails to deserialize.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")>  _
Public Enum BitmapPlaceHolderEnum
    
    B2BImage
    
    B2CImage
End Enum

''' <summary>
''' Handler signature for the BlockIdentifications completion event. e exposes the outcome, and
''' reading e.Result throws if the call failed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub BlockIdentificationsCompletedEventHandler(ByVal sender As Object, ByVal e As BlockIdentificationsCompletedEventArgs)

''' <summary>
''' Handler signature for the BlockPermissions completion event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub BlockPermissionsCompletedEventHandler(ByVal sender As Object, ByVal e As BlockPermissionsCompletedEventArgs)

''' <summary>
''' Names are matched case-sensitively on read, so cancelation in lower case would not bind to
''' Cancelation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum BlockingReasonEnum
    
    Cancelation
    
    Refund
    
    Copy
    
    NewCard
    
    User
End Enum

''' <summary>
''' Handler signature for the BookOrders completion event; its e.Result is the OrderConfirmation
''' array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub BookOrdersCompletedEventHandler(ByVal sender As Object, ByVal e As BookOrdersCompletedEventArgs)

''' <summary>
''' Member names are used verbatim as XML text, upper case and underscores included.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum CalculationCodeEnum
    
    TODAY_SEASON_PRICE
    
    MAXIMUM_SEASON_PRICE
    
    MINIMUM_SEASON_PRICE
    
    MAIN_FRACTION_SEASON_PRICE
    
    ALIQUOTE_PRICE
End Enum

''' <summary>
''' PRE_SALES is 0, so an unset field of this type reads as PRE_SALES.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum CalculationModeEnum
    
    PRE_SALES
    
    POST_PAYMENT
End Enum

''' <summary>
''' Handler signature for the CancelItems completion event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CancelItemsCompletedEventHandler(ByVal sender As Object, ByVal e As CancelItemsCompletedEventArgs)

''' <summary>
''' Handler signature for the CancelTicketItems completion event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CancelTicketItemsCompletedEventHandler(ByVal sender As Object, ByVal e As CancelTicketItemsCompletedEventArgs)

''' <summary>
''' Handler signature for the CheckOnlineStatus completion event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOnlineStatusCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOnlineStatusCompletedEventArgs)

''' <summary>
''' Handler signature for the CheckOrderConsumptionStatus completion event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
Public Delegate Sub CheckOrderConsumptionStatusCompletedEventHandler(ByVal sender As Object, ByVal e As CheckOrderConsumptionStatusCompletedEventArgs)

''' <summary>
''' Holds two-letter country codes in ISO 3166-1 alpha-2 form, serialized as their names. Positions
''' start at 0, so AD is 0 and AE is 1. A code not listed here makes deserialization throw.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Enum CountryCodeEnum
    AD
    AE
    AF
    AG
    AI
    AL
    AM
    AN
    AO
    AQ
    AR
    ''' <summary>
    ''' Bracketed because AS is a VB keyword; the serialized text is plain AS.
    ''' </summary>
    [AS]
    AT
    AU
    AW
    AX
    AZ
    BA
    BB
    BD
    BE
    BF
    BG
    BH
    BI
    BJ
    BM
    BN
    BO
    BR
    BS
    BT
    BV
    BW
    BY
    BZ
    CA
    CC
    CD
    CF
    CG
    CH
    CI
    CK
    CL
    CM
    CN
    CO
    CR
    CU
    CV
    CX
    CY
    CZ
    DE
    DJ
    DK
    DM
    ''' <summary>
    ''' Bracketed for the keyword Do; the XML value is DO.
    ''' </summary>
    [DO]
    DZ
    EC
    EE
    EG
    EH
    ER
    ES
    ET
    FI
    FJ
    FK
    FM
    FO
    FR
    GA
    GB
    GD
    GE
    GF
    GH
    GI
    GL
    GM
    GN
    GP
    GQ
    GR
    GS
    GT
    GU
    GW
    GY
    HK
    HM
    HN
    HR
    HT
    HU
    ID
    IE
    IL
    ''' <summary>
    ''' Bracketed for the keyword In; the XML value is IN.
    ''' </summary>
    [IN]
    IO
    IQ
    IR
    ''' <summary>
    ''' Bracketed for the keyword Is; the XML value is IS.
    ''' </summary>
    [IS]
    IT
    JM
    JO
    JP
    KE
    KG
    KH
    KI
    KM
    KN
    KP
    KR
    KW
    KY
    KZ
    LA
    LB
    LC
    LI
    LK
    LR
    LS
    LT
    LU
    LV
    LY
    MA
    MC
    MD
    ''' <summary>
    ''' Bracketed for the keyword Me; the XML value is ME.
    ''' </summary>
    [ME]
    MG
    MH
    MK
    ML
    MM
    MN
    MO
    MP
    MQ
    MR
    MS
    MT
    MU
    MV
    MW
    MX
    MY
    MZ
    NA
    NC
    NE
    NF
    NG
    NI
    NL
    NO
    NP
    NR
    NU
    NZ
    OM
    PA
    PE
    PF
    PG
    PH
    PK
    PL
    PM
    PN
    PR
    PS
    PT
    PW
    PY
    QA
    RE
    RO
    RS
    RU
    RW
    SA
    SB
    SC
    SD
    SE
    SG
    SH
    SI
    SJ
    SK
    SL
    SM
    SN
    SO
    SR
    ST
    SV
    SY
    SZ
    TC
    TD
    TF
    TG
    TH
    TJ
    TK
    TL
    TM
    TN
    ''' <summary>
    ''' Bracketed for the keyword To; the XML value is TO.
    ''' </summary>
    [TO]
    TR
    TT
    TV
    TW
    TZ
    UA
    UG
    UM
    US
    UY
    UZ
    VA
    VC
    VE
    VG
    VI
    VN
    VU
    WF
    WS
    YE
    YT
    ZA
    ZM
    ''' <summary>
    ''' Last member, at position 240 when counting AD as 0; new codes added after it keep every
    ''' earlier number unchanged.
    ''' </summary>
    ZW
End Enum
