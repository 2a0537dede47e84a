' Abstract base for identification records in the common namespace. It has no members. Its
' XmlInclude list names the five subtypes the serializer accepts wherever an Identification is
' declared, such as in B2CContact's identification arrays.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(HashedCreditCard)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(LicensePlateIdentification)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(DataCarrierDescriptor)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(BarcodeIdentification)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GenericIdentification)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/common")>  _
Public MustInherit Class Identification
End Class
