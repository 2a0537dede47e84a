' Defines the XML contracts for changing an existing permission. UpdatePermissionCallItem names
' the permission by serial number and carries only the changes to apply. SuspendInfo groups a
' suspension flag with an optional window, and Identification and its subclasses describe the
' media linked to the permission. As with the other contracts, optional value-type members pair
' with XmlIgnore'd Specified flags and polymorphic members depend on XmlInclude. A change is sent
' only when its value is set and, for value types, its Specified flag is True.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Suspend is always written because it has no Specified flag, so an attached SuspendInfo always
''' states suspend as true or false. SuspendBegin and SuspendEnd are written only when their flags
''' are True, and nothing here checks that the begin comes before the end.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _ 
Public Class SuspendInfo
    
    Private suspendField As Boolean
    
    Private suspendBeginField As Date
    
    Private suspendBeginFieldSpecified As Boolean
    
    Private suspendEndField As Date
    
    Private suspendEndFieldSpecified As Boolean
    
    Public Property Suspend() As Boolean
        Get
            Return Me.suspendField
        End Get
        Set
            Me.suspendField = value
        End Set
    End Property
    
    Public Property SuspendBegin() As Date
        Get
            Return Me.suspendBeginField
        End Get
        Set
            Me.suspendBeginField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SuspendBeginSpecified() As Boolean
        Get
            Return Me.suspendBeginFieldSpecified
        End Get
        Set
            Me.suspendBeginFieldSpecified = value
        End Set
    End Property
    
    Public Property SuspendEnd() As Date
        Get
            Return Me.suspendEndField
        End Get
        Set
            Me.suspendEndField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SuspendEndSpecified() As Boolean
        Get
            Return Me.suspendEndFieldSpecified
        End Get
        Set
            Me.suspendEndFieldSpecified = value
        End Set
    End Property
End Class

''' <summary>
''' Each member after PermissionSerialNumber is an independent optional change. Reference-type
''' members are left out while Nothing, and value-type members while their Specified flag is False.
''' For example, to extend only the validity, set NewValidityEndDate and NewValidityEndDateSpecified
''' = True and leave the rest alone; the request then carries just the serial number and the new end
''' date.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/permission")>  _ 
Public Class UpdatePermissionCallItem
    
    Private permissionSerialNumberField As String
    
    ''' <summary>
    ''' Nothing omits the whole SuspendInfo element, which is the only way to leave suspension
    ''' untouched, because an attached instance always sends Suspend.
    ''' </summary>
    Private suspendInfoField As SuspendInfo
    
    ''' <summary>
    ''' Like the other flagged Booleans, this has three states: absent, explicit true or explicit
    ''' false.
    ''' </summary>
    Private setPermanentNeutralField As Boolean
    
    Private setPermanentNeutralFieldSpecified As Boolean
    
    Private setNeutralOnceField As Boolean
    
    Private setNeutralOnceFieldSpecified As Boolean
    
    Private newValidityEndDateField As Date
    
    Private newValidityEndDateFieldSpecified As Boolean
    
    Private newExpiryDateField As Date
    
    Private newExpiryDateFieldSpecified As Boolean
    
    Private newDisplayTextField As String
    
    ''' <summary>
    ''' Sent independently of the Identification array; nothing here ties this flag to whether that
    ''' array is filled.
    ''' </summary>
    Private updateIdentificationsField As Boolean
    
    Private updateIdentificationsFieldSpecified As Boolean
    
    Private identificationField() As Identification
    
    Public Property PermissionSerialNumber() As String
        Get
            Return Me.permissionSerialNumberField
        End Get
        Set
            Me.permissionSerialNumberField = value
        End Set
    End Property
    
    Public Property SuspendInfo() As SuspendInfo
        Get
            Return Me.suspendInfoField
        End Get
        Set
            Me.suspendInfoField = value
        End Set
    End Property
    
    Public Property SetPermanentNeutral() As Boolean
        Get
            Return Me.setPermanentNeutralField
        End Get
        Set
            Me.setPermanentNeutralField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SetPermanentNeutralSpecified() As Boolean
        Get
            Return Me.setPermanentNeutralFieldSpecified
        End Get
        Set
            Me.setPermanentNeutralFieldSpecified = value
        End Set
    End Property
    
    Public Property SetNeutralOnce() As Boolean
        Get
            Return Me.setNeutralOnceField
        End Get
        Set
            Me.setNeutralOnceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SetNeutralOnceSpecified() As Boolean
        Get
            Return Me.setNeutralOnceFieldSpecified
        End Get
        Set
            Me.setNeutralOnceFieldSpecified = value
        End Set
    End Property
    
    Public Property NewValidityEndDate() As Date
        Get
            Return Me.newValidityEndDateField
        End Get
        Set
            Me.newValidityEndDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NewValidityEndDateSpecified() As Boolean
        Get
            Return Me.newValidityEndDateFieldSpecified
        End Get
        Set
            Me.newValidityEndDateFieldSpecified = value
        End Set
    End Property
    
    Public Property NewExpiryDate() As Date
        Get
            Return Me.newExpiryDateField
        End Get
        Set
            Me.newExpiryDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NewExpiryDateSpecified() As Boolean
        Get
            Return Me.newExpiryDateFieldSpecified
        End Get
        Set
            Me.newExpiryDateFieldSpecified = value
        End Set
    End Property
    
    Public Property NewDisplayText() As String
        Get
            Return Me.newDisplayTextField
        End Get
        Set
            Me.newDisplayTextField = value
        End Set
    End Property
    
    Public Property UpdateIdentifications() As Boolean
        Get
            Return Me.updateIdentificationsField
        End Get
        Set
            Me.updateIdentificationsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property UpdateIdentificationsSpecified() As Boolean
        Get
            Return Me.updateIdentificationsFieldSpecified
        End Get
        Set
            Me.updateIdentificationsFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlElement instead of XmlArray writes the array flat, as repeated Identification elements
    ''' directly inside the call item with no wrapper. Each element's xsi:type names its subclass,
    ''' so two license plates become two sibling Identification elements typed
    ''' LicensePlateIdentification. A Nothing array writes no elements at all.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Identification")>  _
    Public Property Identification() As Identification()
        Get
            Return Me.identificationField
        End Get
        Set
            Me.identificationField = value
        End Set
    End Property
End Class

''' <summary>
''' Abstract base with no members; XmlInclude registers the concrete kinds. Serializing a subclass
''' that is not in this list fails with an InvalidOperationException.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common"),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BarcodeIdentification)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DataCarrierDescriptor)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GenericIdentification)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(HashedCreditCard)),  _ 
 System.Xml.Serialization.XmlIncludeAttribute(GetType(LicensePlateIdentification))>  _ 
Public MustInherit Class Identification
End Class

''' <summary>
''' Describes a card only through a hash, a masked number and a card-type string; no member here
''' holds or derives the full number.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class HashedCreditCard
    Inherits Identification
    
    Private hashedNoField As String
    
    Private maskedNoField As String
    
    Private cardTypeField As String
    
    Public Property HashedNo() As String
        Get
            Return Me.hashedNoField
        End Get
        Set
            Me.hashedNoField = value
        End Set
    End Property
    
    Public Property MaskedNo() As String
        Get
            Return Me.maskedNoField
        End Get
        Set
            Me.maskedNoField = value
        End Set
    End Property
    
    Public Property CardType() As String
        Get
            Return Me.cardTypeField
        End Get
        Set
            Me.cardTypeField = value
        End Set
    End Property
End Class

''' <summary>
''' Country is an enum without a Specified flag, so it is always written. Province, LicenseType and
''' Vehicle are free strings that are omitted when Nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class LicensePlateIdentification
    Inherits Identification
    
    Private licenseNoField As String
    
    Private countryField As CountryCodeEnum
    
    Private provinceField As String
    
    Private licenseTypeField As String
    
    Private vehicleField As String
    
    Public Property LicenseNo() As String
        Get
            Return Me.licenseNoField
        End Get
        Set
            Me.licenseNoField = value
        End Set
    End Property
    
    Public Property Country() As CountryCodeEnum
        Get
            Return Me.countryField
        End Get
        Set
            Me.countryField = value
        End Set
    End Property
    
    Public Property Province() As String
        Get
            Return Me.provinceField
        End Get
        Set
            Me.provinceField = value
        End Set
    End Property
    
    Public Property LicenseType() As String
        Get
            Return Me.licenseTypeField
        End Get
        Set
            Me.licenseTypeField = value
        End Set
    End Property
    
    Public Property Vehicle() As String
        Get
            Return Me.vehicleField
        End Get
        Set
            Me.vehicleField = value
        End Set
    End Property
End Class

''' <summary>
''' Free-form identification whose Type and SubType are plain strings, so any classification passes
''' through unchecked.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _ 
Public Class GenericIdentification
    Inherits Identification
    
    Private identificatorField As String
    
    Private typeField As String
    
    Private subTypeField As String
    
    Private externalIdField As String
    
    Public Property Identificator() As String
        Get
            Return Me.identificatorField
        End Get
        Set
            Me.identificatorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The brackets escape the VB keyword Type; the XML element is still named Type.
    ''' </summary>
    Public Property [Type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    Public Property SubType() As String
        Get
            Return Me.subTypeField
        End Get
        Set
            Me.subTypeField = value
        End Set
    End Property
    
    Public Property ExternalId() As String
        Get
            Return Me.externalIdField
        End Get
        Set
            Me.externalIdField = value
        End Set
    End Property
End Class
