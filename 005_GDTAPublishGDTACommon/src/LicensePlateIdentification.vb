' Identifies a vehicle by its licence plate, holding the number, country, province, licence type
' and vehicle. Apart from the country enum, these are free strings that are stored unchecked and
' omitted while Nothing.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public Class LicensePlateIdentification
    Inherits Identification

    Private licenseNoField As String

    ''' <summary>
    ''' Country has no Specified flag, so it is always serialized. A plate whose country was never
    ''' set is sent with the enum's default member, which cannot be told apart from a deliberate
    ''' choice of that member.
    ''' </summary>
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
