' Holds one postal address of a contact as a plain XML-serializable data class, where each
' property just stores and returns its backing field with no validation. Strings left Nothing are
' omitted when XmlSerializer writes the object. CountryCode is written only when
' CountryCodeSpecified is True. Contact carries these objects in its Addresses array.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Serialized in the contact namespace. Property names double as element names, so renaming a
''' property changes the XML this class writes and expects on input.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class Address
    
    ''' <summary>
    ''' Long has no Specified companion, so Position is always written, as 0 when never set. An
    ''' unset position therefore cannot be told apart from an explicit 0.
    ''' </summary>
    Private positionField As Long
    
    Private address1stLineField As String
    
    Private address2ndLineField As String
    
    Private address3rdLineField As String
    
    Private address4thLineField As String
    
    Private cityField As String
    
    Private zipCodeField As String
    
    ''' <summary>
    ''' Enum-typed, so it can never be Nothing; it holds the enum's zero value until assigned.
    ''' </summary>
    Private countryCodeField As CountryCodeEnum
    
    Private countryCodeFieldSpecified As Boolean
    
    Private regionNameField As String
    
    Public Property Position() As Long
        Get
            Return Me.positionField
        End Get
        Set
            Me.positionField = value
        End Set
    End Property
    
    Public Property Address1stLine() As String
        Get
            Return Me.address1stLineField
        End Get
        Set
            Me.address1stLineField = value
        End Set
    End Property
    
    Public Property Address2ndLine() As String
        Get
            Return Me.address2ndLineField
        End Get
        Set
            Me.address2ndLineField = value
        End Set
    End Property
    
    Public Property Address3rdLine() As String
        Get
            Return Me.address3rdLineField
        End Get
        Set
            Me.address3rdLineField = value
        End Set
    End Property
    
    Public Property Address4thLine() As String
        Get
            Return Me.address4thLineField
        End Get
        Set
            Me.address4thLineField = value
        End Set
    End Property
    
    Public Property City() As String
        Get
            Return Me.cityField
        End Get
        Set
            Me.cityField = value
        End Set
    End Property
    
    Public Property ZipCode() As String
        Get
            Return Me.zipCodeField
        End Get
        Set
            Me.zipCodeField = value
        End Set
    End Property
    
    Public Property CountryCode() As CountryCodeEnum
        Get
            Return Me.countryCodeField
        End Get
        Set
            Me.countryCodeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer reads this flag to decide whether to write CountryCode, and sets it to True
    ''' when the element is present on input. Setting CountryCode alone leaves the element out of
    ''' the output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CountryCodeSpecified() As Boolean
        Get
            Return Me.countryCodeFieldSpecified
        End Get
        Set
            Me.countryCodeFieldSpecified = value
        End Set
    End Property
    
    Public Property RegionName() As String
        Get
            Return Me.regionNameField
        End Get
        Set
            Me.regionNameField = value
        End Set
    End Property
End Class
