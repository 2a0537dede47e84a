''' <summary>
''' One field of a ticket layout: what to print (Info), where (XPos, YPos in mm), how large
''' (XDim, YDim), turned how (WritingDirection, see EFieldWritingDirection) and styled how.
''' </summary>
Public Class GRField

    Public FieldType As GDeclaration.EFieldType
    Public Info As String = ""
    Public XPos As Short
    Public YPos As Short
    Public XDim As Short
    Public YDim As Short
    Public WritingDirection As Short
    Public Style As Short

End Class
