''' <summary>
''' One field of a ticket layout: what to print (Info), where (XPos, YPos in mm), how large
''' (XDim, YDim), turned how (WritingDirection, see EFieldWritingDirection) and styled how; a
''' barcode's Format is an EBarCodeFormat.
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
    Public Format As Short
    ' Added to a numeric Info for each ticket of the request already printed
    Public AutoIncr As Integer

    Public ReadOnly Property Location() As System.Drawing.PointF
        Get
            Return New System.Drawing.PointF(XPos, YPos)
        End Get
    End Property

    ''' <summary>
    ''' How the field's text is drawn: YDim high, XDim wide a character, turned by its writing
    ''' direction.
    ''' </summary>
    Public Function MakePrintTextParam() As GBasicCS.PrintTextParam
        Return New GBasicCS.PrintTextParam With {.FontHeight = YDim, .FontWidth = XDim, .Rotation = WritingDirection}
    End Function

    Friend Function Copy() As GRField
        Return DirectCast(MemberwiseClone(), GRField)
    End Function

End Class

''' <summary>
''' A background of a ticket layout: the code of a picture stored in the printer.
''' </summary>
Public Class GRBackground

    Public BackgroundCode As String = ""

End Class
