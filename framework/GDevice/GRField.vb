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
    ' Added to a numeric Info for each ticket of the request already printed
    Public AutoIncr As Integer

    ''' <summary>
    ''' The field's point in millimetres.
    ''' </summary>
    Public ReadOnly Property Location() As System.Drawing.PointF
        Get
            Return New System.Drawing.PointF(XPos, YPos)
        End Get
    End Property

    ''' <summary>
    ''' Character height (YDim) and width (XDim) and the direction of a text field.
    ''' </summary>
    Public Function MakePrintTextParam() As GBasicCS.PrintTextParam
        Return New GBasicCS.PrintTextParam With {.FontHeight = YDim, .FontWidth = XDim, .Rotation = WritingDirection}
    End Function

End Class
