''' <summary>
''' Turns a printer's card or paper support list from Printers.INI into GPrintSupport objects:
''' FindAllSupportsForPrinter takes the list for the kind, splits it on commas, skips blank items
''' and splits each "company/code" item on "/" into the support's company code and code.
''' </summary>
Public Enum SupportTypeEnum
    CardSupport
    PaperSupport
End Enum

''' <summary>
''' A support (ticket or keycard stock) that a printer takes, as listed for it in Printers.INI.
''' </summary>
Public Class GPrintSupport

    Private ReadOnly m_Support As New GData.GSupport

    Public ReadOnly Property Support() As GData.GSupport
        Get
            Return m_Support
        End Get
    End Property

    Public Shared Function FindAllSupportsForPrinter(ByVal Printer As GPrinter, ByVal Kind As SupportTypeEnum) As GPrintSupport()
        Dim Supports As New List(Of GPrintSupport)
        Dim List As String = ""
        ' A kind with no entry leaves List as Nothing, so the split below falls back to "" and
        ' returns an empty array.
        Printer.Supports.TryGetValue(Kind, List)
        For Each Item As String In If(List, "").Split(","c)
            If Item.Trim() = "" Then Continue For
            Dim s As New GPrintSupport
            Dim Key As New GBString(Item.Trim())
            Key.Separate("/", s.m_Support.CompanyCode.Value, s.m_Support.Code.Value, CompareMethod.Binary)
            Supports.Add(s)
        Next
        Return Supports.ToArray()
    End Function

End Class
