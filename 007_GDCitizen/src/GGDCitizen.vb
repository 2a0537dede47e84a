' Drives a text display over a serial port through the MSComm control. Init opens the port named
' by the display's Param and sends a setup sequence. Display, Clear and closing all write through
' Send, which does nothing while the port object is Nothing. Display builds a 40-character frame
' of two 20-character lines and passes it through CheckStr's code table one character at a time.
' Errors are logged through the GB error object, not thrown.
Imports GDevice
Imports GBasic
Imports MSCommLib

Public Class GGDCitizen
    Inherits GDisplayDriver

    ''' <summary>
    ''' Set only once the port has opened, so later Init calls return at once; after a failed Init
    ''' it stays False, which allows a retry.
    ''' </summary>
    Public InitOK As Boolean
    ''' <summary>
    ''' Nothing after a failed Init or a close, which turns Send into a no-op.
    ''' </summary>
    Private MyMScomm As MSComm


    ''' <summary>
    ''' Creates the port object without opening it; nothing reaches the device before Init.
    ''' </summary>
    Public Sub New(Display As GDevice.GDisplay)
        MyBase.New(Display)
        MyMScomm = New MSComm
    End Sub

    Public Overrides Function Init() As Boolean
        If InitOK = True Then Return True
        If GBasicGBGlobal_definst.GB.Init() = False Then Return False
        'on recupere le numero du port com

        On Error GoTo Erreur

        If MyMScomm Is Nothing Then MyMScomm = New MSComm

        With MyMScomm
            ' The port number is Param from its fourth character on, so COM3 gives 3; non-numeric
            ' text jumps to Erreur.
            .CommPort = CShort(Mid$(MyBase.m_Display.Param, 4))
            .Settings = "9600,n," & "8" & "," & "1"
            .PortOpen = True
        End With

        ' Set before the setup bytes; Send logs its own failures, so they never reach Erreur.
        InitOK = True

        Send(Chr(27) & "f" & Chr(65))
        Send(Chr(27) & "c" & Chr(48))
        Send(Chr(27) & Chr(17))
        Send(Chr(12))
        Send(Chr(27) & "_" & Chr(0))
        Send(Chr(27) & "*" & Chr(4))
        Return True
Erreur:
        GBasicGBGlobal_definst.GB.Error.InitWithString("Erreur lors de l'initialisation de l'afficheur Citizen", GBasic.GDeclaration.EErrorLevel.Error, "GGDCitizen", "Init", MyBase.m_Display.Param, Err.Description, Err.Number)
        MyMScomm = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Logs rather than throws when a write fails.
    ''' </summary>
    Sub Send(s As String)

        If MyMScomm Is Nothing Then Exit Sub

        Try
            MyMScomm.Output = s
        Catch ex As Exception
            GBasicGBGlobal_definst.GB.Error.InitWithString("GGDCitizen Send Error", GBasic.GDeclaration.EErrorLevel.Error, "GGDCitizen", "Send", MyBase.m_Display.Param, ex.ToString, 0, "")
        End Try

    End Sub

    Public Overrides Sub Dispose()
        ClosePort()
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears the screen only while the port is open, then releases the object either way.
    ''' </summary>
    Private Sub ClosePort()

        If Not MyMScomm Is Nothing Then
            If MyMScomm.PortOpen = True Then
                Clear()
                MyMScomm.PortOpen = False
            End If
            MyMScomm = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Always reports True, even when Send fails.
    ''' </summary>
    Public Overrides Function [Clear]() As Boolean
        Send(Chr(12))
        Return True
    End Function

    Public Overrides Function Display(Line1 As String, Line2 As String) As Boolean

        Line1 = Line1 + Space(20)
        Line1 = Left(Line1, 20)


        Dim WTemp As String = Space(20)

        WTemp = WTemp + Line2

        WTemp = Right(WTemp, 20)

        Dim NewStr As String = Line1 + WTemp

        ' Substitution is one for one, so the frame stays 40 characters.
        CheckStr(NewStr)

        Send(Chr(12))
        Send(Chr(13))
        Send(NewStr)
        Return True
    End Function

    ''' <summary>
    ''' Rewrites the caller's string through ByRef.
    ''' </summary>
    Private Function CheckStr(ByRef Texte As String) As Boolean
        Dim I As Short
        Dim S As String
        Dim Temp As String = ""

        ' Non-breaking spaces and euro signs are replaced before the table loop.
        Texte = Texte.Replace(Chr(160), " "c)
        Texte = Texte.Replace("€"c, "E"c)

        For I = 1 To CShort(Len(Texte))
            S = Mid(Texte, I, 1)
            ' Asc and Chr use the system ANSI code page; each listed code becomes one substitute
            ' character and every other character is copied unchanged.
            Select Case Asc(S)
                Case 128 : S = "E"                  ' à€
                Case 129 : S = " "                  ' à Espace
                Case 130 : S = ","                  ' È,
                Case 131 : S = Chr(159)             ' Èƒ
                Case 138 : S = "S"                  ' ÈŠ
                Case 142 : S = "Z"                  ' Èš
                Case 154 : S = "s"                  ' È›š
                Case 158 : S = "z"                  ' È ž
                Case 159 : S = "Y"                  ' È Ÿ
                Case 161 : S = Chr(173)             ' È¡
                Case 163 : S = Chr(156)             ' È£
                Case 165 : S = Chr(157)             ' È¥
                Case 171 : S = Chr(174)             ' È«
                Case 176, 186 : S = Chr(248)        ' È°
                Case 177 : S = Chr(241)             ' È±
                Case 178 : S = Chr(253)             ' È²
                Case 187 : S = Chr(175)             ' È»
                Case 188 : S = Chr(172)             ' È¼
                Case 189 : S = Chr(171)             ' È½
                Case 191 : S = Chr(168)             ' È¿
                Case 192, 193, 194, 195, 196, 197 : S = "A"
                Case 199 : S = Chr(128)             ' È‡
                Case 200, 201, 202, 203 : S = "E"
                Case 204, 205, 206, 207 : S = "I"
                Case 209 : S = Chr(165)             ' ÈÑ
                Case 210 : S = Chr(149)             ' ÈÒ
                Case 211 : S = Chr(162)             ' ÈÓ
                Case 214 : S = Chr(153)             ' ÈÖ
                Case 217, 218, 219, 220 : S = "U"
                Case 221 : S = "Y"
                Case 224 : S = Chr(133)             ' Èà
                Case 225 : S = Chr(160)             ' Èá
                Case 226, 227 : S = "a"
                Case 228 : S = Chr(132)             ' Èä
                Case 229 : S = Chr(134)             ' Èå
                Case 230 : S = Chr(145)             ' Èæ
                Case 231 : S = Chr(135)             ' Èç
                Case 232 : S = Chr(138)             ' Èè
                Case 233 : S = Chr(130)             ' Èé
                Case 234 : S = Chr(136)             ' Èê
                Case 235 : S = Chr(137)             ' Èë
                Case 236 : S = Chr(141)             ' Èì
                Case 237 : S = Chr(161)             ' Èí
                Case 238 : S = Chr(140)             ' Èî
                Case 239 : S = Chr(139)             ' Èï
                Case 241 : S = Chr(164)             ' Èñ
                Case 242 : S = Chr(149)             ' Èò
                Case 243 : S = Chr(162)             ' Èó
                Case 244 : S = Chr(147)             ' Èô
                Case 246 : S = Chr(148)             ' Èö
                Case 249 : S = Chr(151)             ' Èù
                Case 250 : S = Chr(163)             ' Èú
                Case 251 : S = Chr(150)             ' Èû
                Case 252 : S = Chr(129)             ' Èü
                Case 253 : S = "y"
                Case 255 : S = Chr(152)             ' ÈÿÈÿ
                Case Else
            End Select
            Temp = Temp & S
        Next
        Texte = Temp
    End Function

End Class
