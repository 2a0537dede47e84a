' Stand-in for a 2x20 character customer pole display: PoleDisplay.exe <file>. It reads the bytes
' sent to the display from its standard input (the far end of a socat pseudo-terminal, see the
' README) and after each read writes the two lines it shows to <file>. FF blanks the display and
' puts the cursor home, CR puts it at the start of its line, ESC commands (ESC DC1 alone, the
' others with one parameter byte) change nothing shown, and every other byte is a character in
' the display's code page 437, written at the cursor, which then moves on through the 40
' places (line 1, then line 2, then back home).
Module Program

    Sub Main(ByVal args As String())
        Dim Screen(39) As Char
        Dim Cursor, Skip As Integer
        Dim CodePage = Text.Encoding.GetEncoding(437)
        Dim Input = Console.OpenStandardInput()
        Dim Buffer(255) As Byte
        For i = 0 To 39 : Screen(i) = " "c : Next
        Show(args(0), Screen)
        Do
            Dim n = Input.Read(Buffer, 0, Buffer.Length)
            If n <= 0 Then Exit Do
            For i = 0 To n - 1
                Dim b = Buffer(i)
                If Skip = -1 Then
                    Skip = If(b = 17, 0, 1)
                ElseIf Skip > 0 Then
                    Skip -= 1
                ElseIf b = 27 Then
                    Skip = -1
                ElseIf b = 12 Then
                    For j = 0 To 39 : Screen(j) = " "c : Next
                    Cursor = 0
                ElseIf b = 13 Then
                    Cursor -= Cursor Mod 20
                ElseIf b >= 32 Then
                    Screen(Cursor) = CodePage.GetChars({b})(0)
                    Cursor = (Cursor + 1) Mod 40
                End If
            Next
            Show(args(0), Screen)
        Loop
    End Sub

    Private Sub Show(ByVal Path As String, ByVal Screen As Char())
        Dim s As New String(Screen)
        File.WriteAllText(Path, s.Substring(0, 20) & vbLf & s.Substring(20) & vbLf)
    End Sub

End Module
