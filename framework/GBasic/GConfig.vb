''' <summary>
''' An ini file: [Section] headers, Key=Value lines, ';' comments. Section and key names are not
''' case-sensitive. Reads answer False when the key is missing (the value is then the default);
''' writes save the whole file at once.
''' </summary>
Public Class GConfig

    Private m_Path As String = ""
    ' Asks that a missing file be created when written; every write here saves the whole file,
    ' creating it, so the setting changes nothing.
    Public bUseOpenFile As Boolean
    ''' <summary>
    ''' Section names, and the keys inside each section, are matched without regard to case, so
    ''' "[Main]" and "[MAIN]" are the same section.
    ''' </summary>
    Private ReadOnly m_Sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Bound to the file at Path (Init), which is created empty when missing and bCreate is set.
    ''' </summary>
    Public Sub New(ByVal Path As String, ByVal bCreate As Boolean)
        ' The file is created before Init so that Init finds it and binds to it; the result of
        ' Init is not used here.
        If bCreate AndAlso Not File.Exists(Path) Then File.WriteAllText(Path, "")
        Init(Path)
    End Sub

    Public Function Init(ByVal Path As String) As Boolean
        m_Path = Path
        ' Clearing first means a second Init does not keep entries from the previous file. m_Path
        ' is set even when the file is missing, so a later write creates the file there.
        m_Sections.Clear()
        If Not File.Exists(Path) Then Return False
        Dim Section As Dictionary(Of String, String) = Nothing
        For Each RawLine As String In File.ReadAllLines(Path)
            Dim Line As String = RawLine.Trim()
            If Line = "" OrElse Line.StartsWith(";") Then Continue For
            ' A repeated header reuses the section that already exists, so its keys merge into it.
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                Section = GetSection(Line.Substring(1, Line.Length - 2).Trim(), True)
            ElseIf Section IsNot Nothing AndAlso Line.Contains("=") Then
                Dim Pos As Integer = Line.IndexOf("="c)
                ' The line is split at the first "=", so "a=b=c" gives key a and value "b=c". A
                ' later duplicate key replaces the earlier value.
                Section(Line.Substring(0, Pos).Trim()) = Line.Substring(Pos + 1).Trim()
            End If
        Next
        Return True
    End Function

    Private Function GetSection(ByVal Name As String, ByVal bCreate As Boolean) As Dictionary(Of String, String)
        Dim Section As Dictionary(Of String, String) = Nothing
        ' A missing section gives Nothing unless bCreate is set.
        If Not m_Sections.TryGetValue(Name, Section) AndAlso bCreate Then
            Section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            m_Sections(Name) = Section
        End If
        Return Section
    End Function

    Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, ByRef Value As String, Optional ByVal bLogError As Boolean = True) As Boolean
        Dim Keys As Dictionary(Of String, String) = GetSection(Section, False)
        ' TryGetValue leaves Value at Nothing when the key is missing, so the default is assigned
        ' after it.
        If Keys IsNot Nothing AndAlso Keys.TryGetValue(Key, Value) Then Return True
        Value = DefaultValue
        If bLogError Then
            Call (New GBGlobal).GB.Error.InitWithString("Entry missing", GDeclaration.EErrorLevel.Error, "GConfig", "ReadString", m_Path & " [" & Section & "] " & Key, "", 0)
        End If
        Return False
    End Function

    Public Function ReadLong(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Integer, ByRef Value As Integer) As Boolean
        Dim s As String = ""
        ' Missing keys are not logged here. Text that is not a whole number, such as "12.5", also
        ' falls back to the default.
        If Not ReadString(Section, Key, "", s, False) OrElse Not Integer.TryParse(s, Value) Then
            Value = DefaultValue
            Return False
        End If
        Return True
    End Function

    Public Function ReadInteger(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Short, ByRef Value As Short) As Boolean
        Dim s As String = ""
        ' Short holds only -32768 to 32767, so "40000" fails to parse and gives the default.
        If Not ReadString(Section, Key, "", s, False) OrElse Not Short.TryParse(s, Value) Then
            Value = DefaultValue
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' True, Yes, or a number other than 0 read as True; False, No, 0 as False.
    ''' </summary>
    Public Function ReadBoolean(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Boolean, ByRef Value As Boolean) As Boolean
        Dim s As String = ""
        ' Value is set to the default before reading, so every False return leaves the default in
        ' it.
        Value = DefaultValue
        If Not ReadString(Section, Key, "", s, False) Then Return False
        Select Case s.ToUpperInvariant()
            Case "TRUE", "YES" : Value = True
            Case "FALSE", "NO" : Value = False
            Case Else
                If Not IsNumeric(s) Then Return False
                ' Any numeric text counts: "2" gives True, "0" gives False, and "maybe" returns
                ' False with the default.
                Value = (Val(s) <> 0)
        End Select
        Return True
    End Function

    Public Function ReadSection(ByVal Section As String, ByRef Count As Short, ByRef Keys() As String, ByRef Values() As String) As Boolean
        Dim Entries As Dictionary(Of String, String) = GetSection(Section, False)
        If Entries Is Nothing Then
            ' On a missing section, Keys and Values are left as they were.
            Count = 0
            Return False
        End If
        Count = CShort(Entries.Count)
        ' Keys and Values come from the same dictionary, so Keys(i) pairs with Values(i).
        Keys = New List(Of String)(Entries.Keys).ToArray()
        Values = New List(Of String)(Entries.Values).ToArray()
        Return True
    End Function

    Public Function WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean) As Boolean
        ' CStr gives "True" or "False", which ReadBoolean reads back.
        Return WriteString(Section, Key, CStr(Value))
    End Function

    Public Function WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        ' The entry is stored in memory before the file is written, so after a failed write memory
        ' and file differ.
        GetSection(Section, True)(Key) = Value
        Try
            Dim Text As New System.Text.StringBuilder
            ' The file is rebuilt from memory alone, so the original comments and blank lines are
            ' lost.
            For Each s As KeyValuePair(Of String, Dictionary(Of String, String)) In m_Sections
                Text.AppendLine("[" & s.Key & "]")
                For Each k As KeyValuePair(Of String, String) In s.Value
                    Text.AppendLine(k.Key & "=" & k.Value)
                Next
            Next
            File.WriteAllText(m_Path, Text.ToString())
            Return True
        Catch ex As Exception
            Call (New GBGlobal).GB.Error.InitWithString("Ini file not written", GDeclaration.EErrorLevel.Error, "GConfig", "WriteString", m_Path, ex.Message, 0)
            Return False
        End Try
    End Function

End Class
