' A LocationDescriptor subtype with no members of its own, giving area locations their own XML
' type name in the contractor namespace.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
 System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 XmlType(Namespace:="http://www.torvozo.com/contractor/dtaservice/v9/contractor")>  _
Public Class AreaDescriptor
    Inherits LocationDescriptor
End Class
