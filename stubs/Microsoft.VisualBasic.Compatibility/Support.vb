' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which is
' not to be had here: the members the project calls, with VB6 behaviour.
Namespace VB6

    Public Module Support

        ''' <summary>
        ''' VB6 Format: a date is formatted with VB6 date tokens (d, dd, ddd, dddd, m, mm, mmm,
        ''' mmmm, yy, yyyy, h, hh, n, nn, s, ss, AM/PM), where m and mm after an hour or before
        ''' seconds stand for minutes, "/" and ":" are written as such and quoted text is kept;
        ''' any other value is formatted as Strings.Format does.
        ''' </summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Not TypeOf Expression Is Date OrElse Style = "" Then Return Global.Microsoft.VisualBasic.Strings.Format(Expression, Style)
            Dim Pattern As New System.Text.StringBuilder
            Dim Tokens As New System.Collections.Generic.List(Of String)
            Dim i As Integer = 0
            While i < Style.Length
                Dim c As Char = Char.ToLowerInvariant(Style(i))
                If "dmyhns".IndexOf(c) >= 0 Then
                    Dim n As Integer = 1
                    While i + n < Style.Length AndAlso Char.ToLowerInvariant(Style(i + n)) = c
                        n += 1
                    End While
                    Tokens.Add(New String(c, n))
                    i += n
                ElseIf Style.Substring(i).ToUpperInvariant().StartsWith("AM/PM") Then
                    Tokens.Add("tt")
                    i += 5
                ElseIf c = """"c AndAlso Style.IndexOf(""""c, i + 1) > i Then
                    Dim Last As Integer = Style.IndexOf(""""c, i + 1)
                    Tokens.Add("'" & Style.Substring(i + 1, Last - i - 1) & "'")
                    i = Last + 1
                Else
                    Tokens.Add("\" & Style(i))
                    i += 1
                End If
            End While
            Dim TwelveHours As Boolean = Tokens.Contains("tt")
            Dim LastWasHour As Boolean = False
            For t As Integer = 0 To Tokens.Count - 1
                Dim Token As String = Tokens(t)
                Select Case Token(0)
                    Case "m"c
                        Dim NextIsSecond As Boolean = False
                        For u As Integer = t + 1 To Tokens.Count - 1
                            If Tokens(u)(0) = "\"c Then Continue For
                            NextIsSecond = Tokens(u)(0) = "s"c
                            Exit For
                        Next
                        If Not (Token.Length <= 2 AndAlso (LastWasHour OrElse NextIsSecond)) Then Token = Token.Replace("m", "M")
                    Case "n"c
                        Token = Token.Replace("n", "m")
                    Case "h"c
                        Token = Token.Replace("h", If(TwelveHours, "h", "H"))
                End Select
                If Token(0) <> "\"c Then LastWasHour = (Token(0) = "h"c OrElse Token(0) = "H"c)
                Pattern.Append(Token)
            Next
            Dim Result As String = Pattern.ToString()
            If Result.Length = 1 Then Result = "%" & Result
            Return CDate(Expression).ToString(Result, System.Globalization.CultureInfo.CurrentCulture)
        End Function

    End Module

End Namespace
