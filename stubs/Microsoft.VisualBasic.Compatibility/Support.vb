'----------------------------------------------------------------------------------------------
' Stand-in for the VB6 compatibility library: the members of its VB6 module that the parts call.
'----------------------------------------------------------------------------------------------
Namespace VB6

    Public Module Support

        ''' <summary>
        ''' VB6 Format. A date takes the VB6 tokens: d dd ddd dddd (day), m mm mmm mmmm (month, or
        ''' minutes right after an hour), n nn (minutes), yy yyyy, h hh, s ss; any other character
        ''' is written as it is, / and : included. Other values go to Strings.Format.
        ''' </summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Not TypeOf Expression Is Date OrElse Style = "" Then Return Strings.Format(Expression, Style)
            Dim Value As Date = CDate(Expression)
            Dim Result As New System.Text.StringBuilder
            Dim Last As Char = " "c
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim Token As Char = Char.ToLowerInvariant(Style(i))
                Dim Count As Integer = 1
                Do While i + Count < Style.Length AndAlso Char.ToLowerInvariant(Style(i + Count)) = Token
                    Count += 1
                Loop
                Select Case Token
                    Case "d"c : Result.Append(Value.ToString(If(Count = 1, "%d", New String("d"c, Math.Min(Count, 4)))))
                    Case "m"c
                        If Last = "h"c Then
                            Result.Append(Value.ToString(If(Count = 1, "%m", "mm")))
                        Else
                            Result.Append(Value.ToString(If(Count = 1, "%M", New String("M"c, Math.Min(Count, 4)))))
                        End If
                    Case "n"c : Result.Append(Value.ToString(If(Count = 1, "%m", "mm")))
                    Case "y"c : Result.Append(Value.ToString(If(Count <= 2, "yy", "yyyy")))
                    Case "h"c : Result.Append(Value.ToString(If(Count = 1, "%H", "HH")))
                    Case "s"c : Result.Append(Value.ToString(If(Count = 1, "%s", "ss")))
                    Case Else : Result.Append(Style, i, Count)
                End Select
                If Char.IsLetter(Token) Then Last = Token
                i += Count
            Loop
            Return Result.ToString()
        End Function

        ' Twips (1/1440 inch) to pixels at the screen's horizontal resolution
        Public Function TwipsToPixelsX(ByVal X As Double) As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return CSng(X * g.DpiX / 1440)
            End Using
        End Function

    End Module

End Namespace
