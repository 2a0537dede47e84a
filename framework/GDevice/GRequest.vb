''' <summary>
''' One print request, kept as an ini-style file named by its keys (BuildFileName):
''' [Request] with its values, [Field1]..[FieldN] the layout fields (FieldCount),
''' [Ticket1]..[TicketN] the ticket codes (TicketCount), [Background1]..[BackgroundN] the
''' backgrounds (BackgroundCount), and [Trace] the lines of a request that keeps its own trace.
''' </summary>
Public Class GRequest

    Public CashDeskCode As New GBString
    Public Code As New GBString
    Public LocalPrinterCode As Short
    Public DistantPrinterCode As Short
    Public CompanyCode As New GBString
    Public MainTicketCode As New GBString
    Public SerialNumber As New GBString
    Public RequestType As GDeclaration.ERequestType
    Public Status As GDeclaration.ERequestStatus
    Public StatusText As String = ""
    Public LogMessage As String = ""
    Public Quantity As Integer
    Public NumberOfPrinted As Integer
    Public BatchNumOrder As Integer
    Public BatchQuantity As Integer
    Public EndBatch As Boolean
    Public RTicketsCodes As New GCollectionGRTicketCode
    ''' <summary>
    ''' PermissionsRawData, PermissionRental and PersoClient stay Nothing unless they are set or
    ''' found in the file. Load stores the text it reads. Save writes each with CStr only when it is
    ''' not Nothing, so a missing key is still Nothing after a save and reload.
    ''' </summary>
    Public PermissionsRawData As Object
    Public PermissionRental As Object
    Public TraceRequest As Boolean
    Public PaperSource As GDeclaration.EPaperSource
    Public Support As New GCodeAndCompany
    Public PrintingFormatCode As New GBString
    Public SerialNumberToCheck As New GBString
    Public NumberOfRecycledKeycard As Integer
    Public PersoClient As Object
    Public BarcodeData As String = ""
    Public MoneticFunction As GDeclaration.ERTRequestMoneticType
    Public MoneticWithEject As Boolean
    ' The electronic purse record read from or to be written to the keycard
    Public MoneticData As String = ""

    ''' <summary>
    ''' Only Load sets this, from the Specimen key, and Save writes it back; nothing else in the
    ''' class changes it.
    ''' </summary>
    Private m_Specimen As Boolean
    Private ReadOnly m_Fields As New List(Of GRField)
    ''' <summary>
    ''' Cursor shared by FindFirstField and FindNextField: FindFirstField resets it to 0 and each
    ''' successful FindNextField moves it on, so a request holds one field scan at a time.
    ''' </summary>
    Private m_FieldIndex As Integer
    Private ReadOnly m_Backgrounds As New List(Of GRBackground)
    ''' <summary>
    ''' Cursor of the background scan, which works like m_FieldIndex.
    ''' </summary>
    Private m_BackgroundIndex As Integer
    ''' <summary>
    ''' Lines gathered by AddTraceData. Save writes them as [Trace] Line1..LineN only when
    ''' TraceRequest is set, and Load reads no [Trace] section back.
    ''' </summary>
    Private ReadOnly m_TraceData As New List(Of String)

    Public ReadOnly Property IsSpecimen() As Boolean
        Get
            Return m_Specimen
        End Get
    End Property

    Public ReadOnly Property NumberOfField() As Integer
        Get
            Return m_Fields.Count
        End Get
    End Property

    ''' <summary>
    ''' Paper tickets come from the paper sources 1, 12 to 19 and 32 (see EPaperSource).
    ''' </summary>
    Public Function IsPaper() As Boolean
        ' Example: PaperSource 15 falls in 12 To 19 and gives True. A value outside the three
        ' cases, such as 2, gives False and so counts as a keycard.
        Select Case PaperSource
            Case 1, 12 To 19, 32
                Return True
        End Select
        Return False
    End Function

    Public Function IsKeyCard() As Boolean
        ' Everything that is not a paper source counts as a keycard, including the source tested
        ' by IsKeycardExternal.
        Return Not IsPaper()
    End Function

    ''' <summary>
    ''' The keycard is presented on the coder's reader from outside (source Up).
    ''' </summary>
    Public Function IsKeycardExternal() As Boolean
        Return PaperSource = GDeclaration.EPaperSource.krPaperSourceUp
    End Function

    ''' <summary>
    ''' A duplicate's code is its original's code followed by "-D".
    ''' </summary>
    Public Function IsDuplicate() As Boolean
        ' The test is case-sensitive: "R5-D" is a duplicate, "R5-d" is not.
        Return Code.Value.EndsWith("-D")
    End Function

    ''' <summary>
    ''' The number the main ticket code ends with (0 when it ends with no digit).
    ''' </summary>
    Public Function GetControlNumber() As Integer
        ' The pattern takes the run of digits at the very end. "T-00123" gives 123, because CInt
        ' drops the leading zeros, while "T12A" ends with no digit and gives 0.
        Dim Digits As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(MainTicketCode.Value, "\d+$")
        If Not Digits.Success Then Return 0
        Return CInt(Digits.Value)
    End Function

    Public Function BuildFileName() As String
        ' Joins the four keys with underscores: cash desk "C1", code "R5", local printer 2 and
        ' distant printer 0 give "C1_R5_2_0.REQ". Two requests with the same four keys share one
        ' file name.
        Return CashDeskCode.Value & "_" & Code.Value & "_" & LocalPrinterCode & "_" & DistantPrinterCode & ".REQ"
    End Function

    Public Function GetFileName(ByVal SubDirectory As String) As String
        Dim GB As GGBasic = (New GBGlobal).GB
        ' Places the name under GLocalPath\SubDirectory, for example
        ' GLocalPath\PRINT\INPROCESS\C1_R5_2_0.REQ for UpdateInProcess.
        Return GB.ConcatDirectoryFile(GB.ConcatDirectoryFile(GB.GLocalPath, SubDirectory), BuildFileName())
    End Function

    Public Function FindFirstField(ByRef Field As GRField) As Boolean
        ' Restarts the scan, so calling it after a partial scan starts again at the first field.
        m_FieldIndex = 0
        Return FindNextField(Field)
    End Function

    ''' <summary>
    ''' Hands out a copy of the next field of the layout, so that what a driver fills in for one
    ''' ticket (a date, a number) leaves the layout as it is for the next.
    ''' </summary>
    Public Function FindNextField(ByRef Field As GRField) As Boolean
        ' At the end the ByRef Field is left untouched and False ends the caller's loop; an empty
        ' layout gives False on the first call.
        If m_FieldIndex >= m_Fields.Count Then Return False
        Field = m_Fields(m_FieldIndex).Copy()
        m_FieldIndex += 1
        Return True
    End Function

    Public Function FindFirstBackground(ByRef Background As GRBackground) As Boolean
        m_BackgroundIndex = 0
        Return FindNextBackground(Background)
    End Function

    Public Function FindNextBackground(ByRef Background As GRBackground) As Boolean
        If m_BackgroundIndex >= m_Backgrounds.Count Then Return False
        ' Unlike fields, the stored background itself is handed out, so changes made to it stay in
        ' the request and reach a later Save.
        Background = m_Backgrounds(m_BackgroundIndex)
        m_BackgroundIndex += 1
        Return True
    End Function

    Public Sub AddTraceData(ByVal Text As String)
        m_TraceData.Add(Text)
    End Sub

    Public Function UpdateInProcess() As Boolean
        ' Writes the request's current state over its file in PRINT\INPROCESS. The result is
        ' Save's, False when the write failed.
        Return Save(GetFileName("PRINT\INPROCESS"))
    End Function

    Public Sub DeleteInProcess()
        ' Removes the file UpdateInProcess writes, finding it again through BuildFileName, so the
        ' four keys must not change between the two calls.
        File.Delete(GetFileName("PRINT\INPROCESS"))
    End Sub

    ''' <summary>
    ''' Reads a request file; False when it is missing or holds no request code.
    ''' </summary>
    Friend Function Load(ByVal Path As String) As Boolean
        Dim Config As New GConfig
        Dim s As String = ""
        ' The Code key decides whether the file is a request. When the file cannot be opened or
        ' has no Code, nothing in the object changes and the result is False.
        If Not Config.Init(Path) OrElse Not Config.ReadString("Request", "Code", "", s, False) Then Return False
        Code.Value = s
        Config.ReadString("Request", "CashDeskCode", "", CashDeskCode.Value, False)
        Config.ReadString("Request", "CompanyCode", "", CompanyCode.Value, False)
        Config.ReadString("Request", "MainTicketCode", "", MainTicketCode.Value, False)
        Config.ReadString("Request", "SerialNumber", "", SerialNumber.Value, False)
        Config.ReadString("Request", "StatusText", "", StatusText, False)
        Config.ReadString("Request", "LogMessage", "", LogMessage, False)
        Config.ReadInteger("Request", "LocalPrinterCode", 0, LocalPrinterCode)
        Config.ReadInteger("Request", "DistantPrinterCode", 0, DistantPrinterCode)
        Dim n As Integer
        ' Enums are kept as integers in the file, so each is read into n and cast back; a missing
        ' key gives 0.
        Config.ReadLong("Request", "Type", 0, n) : RequestType = CType(n, GDeclaration.ERequestType)
        Config.ReadLong("Request", "Status", 0, n) : Status = CType(n, GDeclaration.ERequestStatus)
        Config.ReadLong("Request", "Quantity", 0, Quantity)
        Config.ReadLong("Request", "NumberOfPrinted", 0, NumberOfPrinted)
        Config.ReadLong("Request", "BatchNumOrder", 0, BatchNumOrder)
        Config.ReadLong("Request", "BatchQuantity", 0, BatchQuantity)
        Config.ReadBoolean("Request", "EndBatch", False, EndBatch)
        Config.ReadBoolean("Request", "Specimen", False, m_Specimen)
        Config.ReadLong("Request", "PaperSource", 0, n) : PaperSource = CType(n, GDeclaration.EPaperSource)
        Config.ReadString("Request", "SupportCode", "", Support.Code, False)
        Config.ReadString("Request", "SupportCompanyCode", "", Support.CompanyCode, False)
        Config.ReadString("Request", "PrintingFormatCode", "", PrintingFormatCode.Value, False)
        Config.ReadString("Request", "SerialNumberToCheck", "", SerialNumberToCheck.Value, False)
        Config.ReadLong("Request", "NumberOfRecycledKeycard", 0, NumberOfRecycledKeycard)
        If Config.ReadString("Request", "PersoClient", "", s, False) Then PersoClient = s
        If Config.ReadString("Request", "PermissionsRawData", "", s, False) Then PermissionsRawData = s
        If Config.ReadString("Request", "PermissionRental", "", s, False) Then PermissionRental = s
        Config.ReadString("Request", "BarcodeData", "", BarcodeData, False)
        Config.ReadLong("Request", "MoneticFunction", 0, n) : MoneticFunction = CType(n, GDeclaration.ERTRequestMoneticType)
        Config.ReadBoolean("Request", "MoneticWithEject", False, MoneticWithEject)
        Config.ReadString("Request", "MoneticData", "", MoneticData, False)
        ' Sections are numbered from 1, as Save writes them: FieldCount 3 reads [Field1] to
        ' [Field3], and a count of 0 or a missing key adds no field.
        Config.ReadLong("Request", "FieldCount", 0, n)
        For i As Integer = 1 To n
            Dim Field As New GRField
            Dim Section As String = "Field" & i
            Dim Number As Integer
            Config.ReadLong(Section, "FieldType", 0, Number) : Field.FieldType = CType(Number, GDeclaration.EFieldType)
            Config.ReadString(Section, "Info", "", Field.Info, False)
            Config.ReadInteger(Section, "XPos", 0, Field.XPos)
            Config.ReadInteger(Section, "YPos", 0, Field.YPos)
            Config.ReadInteger(Section, "XDim", 0, Field.XDim)
            Config.ReadInteger(Section, "YDim", 0, Field.YDim)
            Config.ReadInteger(Section, "WritingDirection", 0, Field.WritingDirection)
            Config.ReadInteger(Section, "Style", 0, Field.Style)
            Config.ReadInteger(Section, "Format", 0, Field.Format)
            Config.ReadLong(Section, "AutoIncr", 0, Field.AutoIncr)
            m_Fields.Add(Field)
        Next
        ' Tickets follow the same numbered-section pattern, and each one is added to
        ' RTicketsCodes.
        Config.ReadLong("Request", "TicketCount", 0, n)
        For i As Integer = 1 To n
            Dim Ticket As New GRTicketCode
            Config.ReadString("Ticket" & i, "PermissionSerialNumber", "", Ticket.PermissionSerialNumber, False)
            Config.ReadString("Ticket" & i, "PermissionUPID", "", Ticket.PermissionUPID, False)
            Config.ReadString("Ticket" & i, "TicketCode", "", Ticket.TicketCode, False)
            Config.ReadString("Ticket" & i, "ValidTo", "", Ticket.ValidTo, False)
            RTicketsCodes.Add(Ticket)
        Next
        Config.ReadLong("Request", "BackgroundCount", 0, n)
        For i As Integer = 1 To n
            Dim Background As New GRBackground
            Config.ReadString("Background" & i, "BackgroundCode", "", Background.BackgroundCode, False)
            m_Backgrounds.Add(Background)
        Next
        ' A missing key only leaves its default, so a file that holds just a Code still loads as
        ' True.
        Return True
    End Function

    ''' <summary>
    ''' Writes the request to Path; the trace lines go with it only while TraceRequest is set.
    ''' </summary>
    Public Function Save(ByVal Path As String) As Boolean
        ' The whole file is built in memory first, so it is written in a single WriteAllText call.
        Dim Text As New System.Text.StringBuilder
        Text.AppendLine("[Request]")
        Text.AppendLine("Code=" & Code.Value)
        Text.AppendLine("CashDeskCode=" & CashDeskCode.Value)
        Text.AppendLine("CompanyCode=" & CompanyCode.Value)
        Text.AppendLine("LocalPrinterCode=" & LocalPrinterCode)
        Text.AppendLine("DistantPrinterCode=" & DistantPrinterCode)
        ' Enum values are written as their numbers, which the integer reads in Load turn back into
        ' enums.
        Text.AppendLine("Type=" & CInt(RequestType))
        Text.AppendLine("Status=" & CInt(Status))
        Text.AppendLine("StatusText=" & StatusText)
        Text.AppendLine("LogMessage=" & LogMessage)
        Text.AppendLine("MainTicketCode=" & MainTicketCode.Value)
        Text.AppendLine("SerialNumber=" & SerialNumber.Value)
        Text.AppendLine("Quantity=" & Quantity)
        Text.AppendLine("NumberOfPrinted=" & NumberOfPrinted)
        Text.AppendLine("BatchNumOrder=" & BatchNumOrder)
        Text.AppendLine("BatchQuantity=" & BatchQuantity)
        ' Booleans are written in their text form through string concatenation.
        Text.AppendLine("EndBatch=" & EndBatch)
        Text.AppendLine("Specimen=" & m_Specimen)
        Text.AppendLine("PaperSource=" & CInt(PaperSource))
        Text.AppendLine("SupportCode=" & Support.Code)
        Text.AppendLine("SupportCompanyCode=" & Support.CompanyCode)
        Text.AppendLine("PrintingFormatCode=" & PrintingFormatCode.Value)
        Text.AppendLine("SerialNumberToCheck=" & SerialNumberToCheck.Value)
        Text.AppendLine("NumberOfRecycledKeycard=" & NumberOfRecycledKeycard)
        If PersoClient IsNot Nothing Then Text.AppendLine("PersoClient=" & CStr(PersoClient))
        If PermissionsRawData IsNot Nothing Then Text.AppendLine("PermissionsRawData=" & CStr(PermissionsRawData))
        If PermissionRental IsNot Nothing Then Text.AppendLine("PermissionRental=" & CStr(PermissionRental))
        Text.AppendLine("BarcodeData=" & BarcodeData)
        Text.AppendLine("MoneticFunction=" & CInt(MoneticFunction))
        Text.AppendLine("MoneticWithEject=" & MoneticWithEject)
        Text.AppendLine("MoneticData=" & MoneticData)
        Text.AppendLine("FieldCount=" & m_Fields.Count)
        ' RTicketsCodes is a public field that may have been set to Nothing. In that case the
        ' count falls back to 0 and the ticket sections below are skipped.
        Text.AppendLine("TicketCount=" & If(RTicketsCodes Is Nothing, 0, RTicketsCodes.Count))
        Text.AppendLine("BackgroundCount=" & m_Backgrounds.Count)
        ' The list is 0-based while the sections are numbered from 1, hence i - 1.
        For i As Integer = 1 To m_Fields.Count
            With m_Fields(i - 1)
                Text.AppendLine("[Field" & i & "]")
                Text.AppendLine("FieldType=" & CInt(.FieldType))
                Text.AppendLine("Info=" & .Info)
                Text.AppendLine("XPos=" & .XPos)
                Text.AppendLine("YPos=" & .YPos)
                Text.AppendLine("XDim=" & .XDim)
                Text.AppendLine("YDim=" & .YDim)
                Text.AppendLine("WritingDirection=" & .WritingDirection)
                Text.AppendLine("Style=" & .Style)
                Text.AppendLine("Format=" & .Format)
                Text.AppendLine("AutoIncr=" & .AutoIncr)
            End With
        Next
        For i As Integer = 1 To m_Backgrounds.Count
            Text.AppendLine("[Background" & i & "]")
            Text.AppendLine("BackgroundCode=" & m_Backgrounds(i - 1).BackgroundCode)
        Next
        If RTicketsCodes IsNot Nothing Then
            For i As Integer = 1 To RTicketsCodes.Count
                Text.AppendLine("[Ticket" & i & "]")
                ' RTicketsCodes is indexed with i itself, from 1 to Count, unlike the lists above.
                Text.AppendLine("PermissionSerialNumber=" & RTicketsCodes(i).PermissionSerialNumber)
                Text.AppendLine("PermissionUPID=" & RTicketsCodes(i).PermissionUPID)
                Text.AppendLine("TicketCode=" & RTicketsCodes(i).TicketCode)
                Text.AppendLine("ValidTo=" & RTicketsCodes(i).ValidTo)
            Next
        End If
        If TraceRequest Then
            Text.AppendLine("[Trace]")
            For i As Integer = 1 To m_TraceData.Count
                Text.AppendLine("Line" & i & "=" & m_TraceData(i - 1))
            Next
        End If
        ' A failed write, such as a missing folder, a locked file or missing rights, is traced
        ' with the path and reported as False instead of reaching the caller as an exception.
        Try
            File.WriteAllText(Path, Text.ToString())
            Return True
        Catch ex As Exception
            GGDevice.TracePrintEngine.Print(GBasicCS.TraceLevel.Error, "GRequest.Save {0}: {1}", Path, ex.Message)
            Return False
        End Try
    End Function

End Class
