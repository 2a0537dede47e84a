Partial Public Class GGBasic

    ''' <summary>
    ''' Writes the picture of the file Source into Destination, turned by Direction degrees
    ''' clockwise (0, 90, 180 or 270) and then sized Width by Height pixels, as a BMP (of 24-bit
    ''' colours for BMP24Bits). False when the source cannot be read or the result not written.
    ''' </summary>
    Public Shared Function ConvertPicture(ByVal Source As String, ByVal Destination As String, ByVal Format As GDeclaration.EPictureFormat, ByVal Width As Integer, ByVal Height As Integer, ByVal Direction As Integer) As Boolean
        Try
            Using Picture As New System.Drawing.Bitmap(Source.Replace("\"c, Path.DirectorySeparatorChar))
                Select Case Direction
                    Case 90 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                    Case 180 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipNone)
                    Case 270 : Picture.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipNone)
                End Select
                Using Sized As New System.Drawing.Bitmap(Picture, Width, Height), Result As System.Drawing.Bitmap = Sized.Clone(New System.Drawing.Rectangle(0, 0, Width, Height), If(Format = GDeclaration.EPictureFormat.BMP24Bits, System.Drawing.Imaging.PixelFormat.Format24bppRgb, Sized.PixelFormat))
                    Result.Save(Destination.Replace("\"c, Path.DirectorySeparatorChar), System.Drawing.Imaging.ImageFormat.Bmp)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("Picture not converted", GDeclaration.EErrorLevel.Error, "GGBasic", "ConvertPicture", Source, ex.Message, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The printed form of a ticket's serial number, "AAA-BBBBBBK-R": its first 3 digits, the next
    ''' 6 followed by the Luhn key of those 9 digits, then the digits left (the random key). A
    ''' serial number of fewer than 9 digits, or holding anything but digits, is answered as it
    ''' is. The form is the same for keycards (bKeycard) and paper tickets.
    ''' </summary>
    Public Shared Function FormatSerialNumberWithLuhnKey(ByVal SerialNumber As String, ByVal bKeycard As Boolean) As String
        If SerialNumber Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(SerialNumber, "^[0-9]{9,}$") Then Return SerialNumber
        Dim Sum As Integer = 0
        For i As Integer = 0 To 8
            ' From the right, every other digit starting with the last one is doubled.
            Dim Digit As Integer = If((8 - i) Mod 2 = 0, 2, 1) * (AscW(SerialNumber(i)) - AscW("0"c))
            Sum += Digit \ 10 + Digit Mod 10
        Next
        Return SerialNumber.Substring(0, 3) & "-" & SerialNumber.Substring(3, 6) & ((10 - Sum Mod 10) Mod 10) & "-" & SerialNumber.Substring(9)
    End Function

End Class
