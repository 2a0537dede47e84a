' Describes one ticket medium as a flat serializable record of identity, localized text, and print
' and erase settings, with no behaviour of its own.
Imports System.Xml.Serialization
Imports System.Web.Services

<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/catalog")> _
Public Class TicketMedia
  Public Property Id As String
  ''' <summary>
  ''' The wrapper element stays in the catalog namespace while each LocalizedText item is written in
  ''' the common namespace.
  ''' </summary>
  <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
  Public Property Name() As LocalizedText()
  <XmlArrayItem([Namespace]:="http://www.torvozo.com/contractor/dtaservice/v9/common", IsNullable:=False)> _
  Public Property Description() As LocalizedText()
  Public Property Abbreviation As String
  Public Property TicketMediaType As TicketMediaTypeEnum
  ''' <summary>
  ''' The intensities and the three flags are value types with no Specified companions, so each one
  ''' is always written and no range is checked here.
  ''' </summary>
  Public Property PrintIntensity As Decimal
  Public Property Erasable As Boolean
  Public Property FanFold As Boolean
  Public Property SymmetricBarcode As Boolean
  Public Property EraseIntensity As Decimal
  Public Property EraseMode As TicketEraseModeEnum
End Class
