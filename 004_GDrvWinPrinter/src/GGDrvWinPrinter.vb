''' <summary>
''' Driver for a printer of the system spooler, named by the printer's Param. The fields of a
''' request are drawn as text on one page per ticket, positions and sizes in millimetres.
''' </summary>
Public Class GGDrvWinPrinter
    Inherits GDevice.GPrinterDriver

    ''' <summary>
    ''' Fields of the page that StartTestPrint prints, filled by the dialog.
    ''' </summary>
    Public Property Fields As List(Of GRField)

    Public Sub New(Printer As GDevice.GPrinter)
        MyBase.New(Printer)
        'Creation de l'objet de traitement des messages
        GGlobal.MMessage = New GBasic.GMMessage
    End Sub

    Public Overrides Function Init(bBatchMode As Boolean, ByRef errorMsg As String) As Boolean
        If Not GBasicGBGlobal_definst.GB.Init() Then Return False

        If Not GUIGUIGlobal_definst.GU.Init() Then Return False

        If Not GGlobal.MMessage.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, "Message\GMGDrvWinPrinter.mdb")) Then
            errorMsg = GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.gbLoadConfig) & " GDrvWinPrinter"
            Return False
        End If

        If GetStatus() <> ERequestStatus.Printed Then
            errorMsg = GGlobal.MMessage.FindMessage(1, 0) & " " & Printer.Param
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Printed (ready) when the spooler knows the printer named by Param, else PrinterUnavailable.
    ''' </summary>
    Public Overrides Function GetStatus() As ERequestStatus
        For Each name As String In PrinterSettings.InstalledPrinters
            If name = Printer.Param Then Return ERequestStatus.Printed
        Next
        Return ERequestStatus.PrinterUnavailable
    End Function

    ''' <summary>
    ''' Prints the tickets not yet printed, one page each, and ends the request as Printed.
    ''' </summary>
    Public Overrides Function Edit(Request As GDevice.GRequest, ByRef StringToPrint As String) As ERequestStatus
        StringToPrint = ""
        If PrintRequest(Request, Request.Quantity - Request.NumberOfPrinted) Then
            Request.Status = ERequestStatus.Printed
        End If
        Request.LogMessage = "GDrvWinPrinter.Edit : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()
        Return Request.Status
    End Function

    ''' <summary>
    ''' A preview prints the layout once, and the request ends as Printed with its full quantity.
    ''' </summary>
    Public Overrides Function Cancel(Request As GDevice.GRequest) As ERequestStatus
        If PrintRequest(Request, 1) Then
            Request.Status = ERequestStatus.Printed
            Request.NumberOfPrinted = Request.Quantity
        End If
        Request.LogMessage = "GDrvWinPrinter.Cancel : " & Request.NumberOfPrinted & "/" & Request.Quantity & " (" & Request.Status & " - " & Request.StatusText & ")"
        Request.UpdateInProcess()
        Return Request.Status
    End Function

    Public Overrides Function ConfigureAndTest() As Boolean
        With New frmConfigureAndTest
            .ObjPr = Me
            .ShowDialog()
        End With
        Return True
    End Function

    Public Overrides Sub Dispose()

    End Sub

    ''' <summary>
    ''' Prints Fields as one page. Throws when the printer is unknown or printing fails.
    ''' </summary>
    Public Sub StartTestPrint()
        If GetStatus() <> ERequestStatus.Printed Then
            Throw New InvalidOperationException(GGlobal.MMessage.FindMessage(1, 0) & " " & Printer.Param)
        End If
        PrintPage(Fields, GGlobal.MMessage.FindMessage(0, 8))
    End Sub

    ''' <summary>
    ''' Prints the request's fields on nbPage pages, counting each one in NumberOfPrinted. A failure
    ''' sets the request's error status and text and returns False.
    ''' </summary>
    Private Function PrintRequest(Request As GDevice.GRequest, nbPage As Integer) As Boolean
        Dim requestFields As New List(Of GRField)
        Dim field As New GRField
        Dim bFound As Boolean = Request.FindFirstField(field)
        While bFound
            requestFields.Add(field)
            field = New GRField
            bFound = Request.FindNextField(field)
        End While

        Request.Status = GetStatus()
        If Request.Status <> ERequestStatus.Printed Then
            Request.StatusText = GGlobal.MMessage.FindMessage(1, 0) & " " & Printer.Param
            Return False
        End If
        Try
            For i As Integer = 1 To nbPage
                PrintPage(requestFields, Request.Code.Value)
                Request.NumberOfPrinted += 1
            Next
        Catch ex As Exception
            Request.Status = ERequestStatus.PrintError
            Request.StatusText = ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Sub PrintPage(pageFields As List(Of GRField), documentName As String)
        Using doc As New PrintDocument
            doc.PrinterSettings.PrinterName = Printer.Param
            doc.DocumentName = documentName
            AddHandler doc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                          e.Graphics.PageUnit = GraphicsUnit.Point
                                          For Each pageField As GRField In pageFields
                                              DrawField(e.Graphics, pageField)
                                          Next
                                      End Sub
            doc.Print()
        End Using
    End Sub

    ''' <summary>
    ''' Draws the field's text standing on its point (XPos, YPos) plus the printer offset, turned
    ''' to its writing direction. YDim is the character height and XDim the character width.
    ''' </summary>
    Private Sub DrawField(g As Graphics, field As GRField)
        ' Drawn in points, 72 to the inch: Mono places and measures text in points whatever the page unit.
        Const mm As Single = 72 / 25.4!
        Dim state As Drawing2D.GraphicsState = g.Save()
        Dim fontStyle As FontStyle = FontStyle.Regular
        Dim brush As Brush = Brushes.Black

        g.TranslateTransform((field.XPos + Printer.dx) * mm, (field.YPos + Printer.dy) * mm)
        ' EFieldWritingDirection gives the angle in degrees, clockwise
        g.RotateTransform(field.WritingDirection)

        Select Case field.Style
            Case EFieldStyle.EBold
                fontStyle = FontStyle.Bold
            Case EFieldStyle.EUnderline
                fontStyle = FontStyle.Underline
        End Select
        Using font As New Font(FontFamily.GenericMonospace, field.YDim, fontStyle, GraphicsUnit.Millimeter)
            ' Each character is XDim wide: the text as this font draws it is scaled to that width.
            Dim width As Single = g.MeasureString(field.Info, font, PointF.Empty, StringFormat.GenericTypographic).Width
            If width > 0 Then g.ScaleTransform(field.XDim * mm * Len(field.Info) / width, 1)
            If field.Style = EFieldStyle.EReverse Then
                ' Measured under the scale, the box covers the text as it is drawn.
                g.FillRectangle(Brushes.Black, 0, -field.YDim * mm, g.MeasureString(field.Info, font, PointF.Empty, StringFormat.GenericTypographic).Width, 1.2! * field.YDim * mm)
                brush = Brushes.White
            End If
            g.DrawString(field.Info, font, brush, 0, -field.YDim * mm, StringFormat.GenericTypographic)
        End Using
        g.Restore(state)
    End Sub

End Class
