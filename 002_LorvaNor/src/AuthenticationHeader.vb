' Defines the SOAP header that carries contractor, client and login identity with each web-service
' call. Because the class inherits SoapHeader and its XmlRoot sets IsNullable false, XmlSerializer
' writes it as one header element in its own XML namespace. Inside that element, each property
' whose value is not Nothing becomes one child element. The four properties are plain get/set
' wrappers over private fields, so nothing here validates, trims or combines the values before
' they are sent.
Imports System
Imports System.Web.Services
Imports System.Xml
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1015"),  _ 
 System.SerializableAttribute(),  _ 
 System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
 System.ComponentModel.DesignerCategoryAttribute("code"),  _ 
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractorheader"),  _ 
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractorheader", IsNullable:=false)>  _ 
Public Class AuthenticationHeader
    Inherits System.Web.Services.Protocols.SoapHeader
    
    Private contractorIdField As String
    
    Private clientIdField As String
    
    Private userNameField As String
    
    Private passwordField As String
    
    Public Property ContractorId() As String
        Get
            Return Me.contractorIdField
        End Get
        Set
            Me.contractorIdField = value
        End Set
    End Property
    
    Public Property ClientId() As String
        Get
            Return Me.clientIdField
        End Get
        Set
            Me.clientIdField = value
        End Set
    End Property
    
    Public Property UserName() As String
        Get
            Return Me.userNameField
        End Get
        Set
            Me.userNameField = value
        End Set
    End Property
    
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set
            Me.passwordField = value
        End Set
    End Property
End Class
