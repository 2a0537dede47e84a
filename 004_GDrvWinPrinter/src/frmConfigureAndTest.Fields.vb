Partial Class frmConfigureAndTest
    ''' <summary>
    ''' Adds one text field of the test page to the driver's Fields.
    ''' </summary>
    Private Sub AddFieldText(x As Short, y As Short, w As Short, h As Short, direction As EFieldWritingDirection, text As String, style As EFieldStyle)
        Dim field As New GRField
        field.FieldType = EFieldType.Text
        field.XPos = x
        field.YPos = y
        field.XDim = w
        field.YDim = h
        field.WritingDirection = direction
        field.Style = style
        field.Info = text
        ObjPr.Fields.Add(field)
    End Sub
End Class
