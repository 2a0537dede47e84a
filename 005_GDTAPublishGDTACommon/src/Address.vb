' Holds one postal address of a contact as plain get/set properties that XmlSerializer maps to
' elements in the contact XML namespace. No setter validates or transforms its value; each stores
' exactly what it receives. String members left Nothing are omitted from the XML. Value-typed
' members are always written unless a matching Specified flag controls them.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contact")>  _
Public Class Address

    ''' <summary>
    ''' Position has no Specified partner, so it is always serialized; an address whose position was
    ''' never assigned is written with 0.
    ''' </summary>
    Private positionField As Long

    Private address1stLineField As String

    Private address2ndLineField As String

    Private address3rdLineField As String

    Private address4thLineField As String

    Private cityField As String

    Private zipCodeField As String

    ''' <summary>
    ''' CountryCode is written only when CountryCodeSpecified is True, so setting CountryCode alone
    ''' leaves it out of the XML.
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
    ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer links it to CountryCode
    ''' through the Specified naming convention, and it sets the flag to True when it reads a
    ''' CountryCode element.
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
