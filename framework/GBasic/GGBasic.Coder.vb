Partial Public Class GGBasic

    ''' <summary>
    ''' Code of the active season ([Season] Active of Workstation.INI); "" when none is set.
    ''' </summary>
    Public ReadOnly Property ActiveSeasonCode() As String
        Get
            Dim s As String = ""
            Settings.ReadString("Season", "Active", "", s, False)
            Return s
        End Get
    End Property

    ''' <summary>
    ''' The working folder of the program, offered by its save dialogs.
    ''' </summary>
    Public ReadOnly Property GCurrentPath() As String
        Get
            Return Directory.GetCurrentDirectory()
        End Get
    End Property

    ''' <summary>
    ''' Records a start-up error as the framework's last error; it is also shown unless the
    ''' framework was started in batch mode.
    ''' </summary>
    Public Sub ErrorInitMessage(ByVal Message As String, ByVal ClassName As String, ByVal MethodName As String)
        m_Error.InitWithString(Message, GDeclaration.EErrorLevel.Error, ClassName, MethodName, "", "", 0)
        Console.Error.WriteLine(m_Error.ToString())
        If Not m_Batch Then MsgBox(m_Error.ToString(), MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' A keycard serial number (3 digits of card type, then the card number) written
    ''' TTT-NNNNNNNNNN, followed with bLuhnKey by -K, the Luhn check digit of all its digits.
    ''' Any other text is given back as it is.
    ''' </summary>
    Public Shared Function FormatSerialNumberWithLuhnKey(ByVal SerialNumber As String, ByVal bLuhnKey As Boolean) As String
        If SerialNumber Is Nothing OrElse SerialNumber.Length < 4 OrElse Not System.Text.RegularExpressions.Regex.IsMatch(SerialNumber, "^\d+$") Then Return SerialNumber
        Dim Formatted As String = SerialNumber.Substring(0, 3) & "-" & SerialNumber.Substring(3).PadLeft(10, "0"c)
        If Not bLuhnKey Then Return Formatted
        ' Luhn: from the rightmost digit, every second digit is doubled (less 9 above 9); the key
        ' brings the sum to a multiple of 10.
        Dim Sum As Integer = 0
        Dim Digits As String = Formatted.Replace("-", "")
        For i As Integer = 0 To Digits.Length - 1
            Dim d As Integer = AscW(Digits(Digits.Length - 1 - i)) - 48
            If i Mod 2 = 0 Then d = If(d * 2 > 9, d * 2 - 9, d * 2)
            Sum += d
        Next
        Return Formatted & "-" & ((10 - Sum Mod 10) Mod 10)
    End Function

    ''' <summary>
    ''' Writes the picture Source as a BMP file Target of Width x Height dots (the picture's own
    ''' size when either is 0), turned clockwise by Direction: a code 1-3 (quarter turns) or
    ''' degrees. False, with the framework error set, when it cannot be read or written.
    ''' </summary>
    Public Shared Function ConvertPicture(ByVal Source As String, ByVal Target As String, ByVal Format As GDeclaration.EPictureFormat, ByVal Width As Integer, ByVal Height As Integer, ByVal Direction As Integer) As Boolean
        Try
            Using Picture As New System.Drawing.Bitmap(Source)
                Dim Turn As System.Drawing.RotateFlipType
                Select Case If(Direction >= 90, Direction \ 90, Direction) Mod 4
                    Case 1 : Turn = System.Drawing.RotateFlipType.Rotate90FlipNone
                    Case 2 : Turn = System.Drawing.RotateFlipType.Rotate180FlipNone
                    Case 3 : Turn = System.Drawing.RotateFlipType.Rotate270FlipNone
                    Case Else : Turn = System.Drawing.RotateFlipType.RotateNoneFlipNone
                End Select
                Picture.RotateFlip(Turn)
                If Width = 0 OrElse Height = 0 Then
                    Width = Picture.Width
                    Height = Picture.Height
                End If
                Using Result As New System.Drawing.Bitmap(Picture, Width, Height)
                    Result.Save(Target, System.Drawing.Imaging.ImageFormat.Bmp)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("Picture not converted", GDeclaration.EErrorLevel.Error, "GGBasic", "ConvertPicture", Source, ex.Message, 0)
            Return False
        End Try
    End Function

End Class
