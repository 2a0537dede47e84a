''' <summary>
''' Imports JPG photos from a folder into the UAF table, one row per photo, with the image stored as
''' a blob. InsertPhotos walks the folder, and for each file DecodeName parses the file name into
''' the private fields. InsertRecord then removes any UAF row with the same key through TestRecord
''' and inserts a new row and its image in one transaction. OpenDB must succeed first, because every
''' query goes through MDB, and it also loads the workstation mapping that DecodeName needs when OCC
''' is in use. The decoded fields are shared state, so each InsertRecord must follow its own
''' DecodeName.
''' </summary>
Friend Class SD350
    ''' <summary>
    ''' Holds one row of the OCC mapping query, so DecodeName can take kanr, gsnr and grnr from it
    ''' instead of from the file name.
    ''' </summary>
    Private Class OccMapping
        Public wsid As Integer
        Public kanr As Integer
        Public gsnr As Integer
        Public grnr As Integer

        Public Sub New(wsid As Integer, kanr As Integer, gsnr As Integer, grnr As Integer)
            Me.wsid = wsid
            Me.kanr = kanr
            Me.gsnr = gsnr
            Me.grnr = grnr
        End Sub
    End Class

    ''' <summary>
    ''' Message numbers passed to MMessage.FindMessage for the texts logged when a name cannot be
    ''' decoded, or shown when an insert fails.
    ''' </summary>
    Private Enum ELabel
        EErrDecodeName
        EErrInsertPhoto
    End Enum

    Private MDB As GBasic.GMDB = Nothing
    ''' <summary>
    ''' Filled by DecodeName and read by InsertRecord; they describe only the most recently decoded
    ''' file.
    ''' </summary>
    Private _grnr As Integer
    Private _gsnr As Integer
    Private _kanr As Integer
    Private _psnr As String
    Private _chipID As Short
    Private _SerialNumber As New GBasic.GBString
    Private _NumControl As Integer
    Private _EndValidityDate As New GBasic.GBDate
    ''' <summary>
    ''' OCC mapping keyed by wsid, filled by LoadOccWorkstationMappping; the first row for a key
    ''' wins.
    ''' </summary>
    Private dictOccMappping As New Dictionary(Of Integer, OccMapping)

    Public ReadOnly Property IsDatabaseOpened() As Boolean
        Get
            ' True between a successful OpenDB and the next CloseDB, because a failed Init sets
            ' MDB back to Nothing.
            IsDatabaseOpened = (Not MDB Is Nothing)
        End Get
    End Property

    Public Function OpenDB() As Boolean
        ' The connection and the mapping are created only on the first call or after CloseDB;
        ' later calls only set the run state again.
        If MDB Is Nothing Then
            MDB = New GBasic.GMDB
            If Not MDB.Init(GGlobal.TSK.strDSN, GBasic.GDeclaration.EDBJob.EJOB_SQL, GBasicGBGlobal_definst.GB.SDControlUserName, GGlobal.TSK.SqlPassword, False, False) Then
                ' Dropping the half-built object keeps IsDatabaseOpened false, so the next OpenDB
                ' call retries Init.
                MDB = Nothing
                GGlobal.DisplayErrorAndLog()
                GGlobal.SetAppState(GTSKPhoto.eState.EStateErrorDB)
                Return False
            End If

            Call LoadOccWorkstationMappping()

            GGlobal._Trace.Print(GBasicCS.TraceLevel.Info, "Open Database")
        End If
        GGlobal.SetAppState(GTSKPhoto.eState.EStateRun)
        Return True
    End Function

    Private Function LoadOccWorkstationMappping() As Boolean
        ' Without OCC the mapping is not needed and the dictionary stays empty.
        If Not GGlobal.UseOcc Then Return True

        ' we select the column GGIN.GRNR because WSID column in GKI table
        ' is updated by Checkcontrol application for InOcc cash desk only
        Dim strSQL As String = "SELECT kanr, wsid, gsnr, GGR.grnr FROM GKI, GGR, PPO WHERE GGR.grnr = GKI.grnr AND PPO.ponr = GGR.ponr AND wsid is not null AND kanr IS NOT NULL and gsnr IS NOT NULL"
        Dim RA As GBasic.GMDBResultSet = Nothing
        ' On failure the previous dictionary is kept, because Clear only runs after the query has
        ' succeeded.
        If Not MDB.ExecuteQueryWithResultNoNbr(strSQL, RA) Then
            GGlobal.LogGError("Error LoadOccWorkstationMappping")
            Return False
        End If

        dictOccMappping.Clear()
        Do Until RA.EOF
            ' The query excludes rows with a null wsid, kanr or gsnr before these conversions run.
            Dim wsid As Integer = CType(RA.rdoColumns("wsid").Value, Integer)
            Dim kanr As Integer = CType(RA.rdoColumns("kanr").Value, Integer)
            Dim gsnr As Integer = CType(RA.rdoColumns("gsnr").Value, Integer)
            Dim grnr As Integer = CType(RA.rdoColumns("grnr").Value, Integer)

            Dim scanOcc As OccMapping = Nothing
            ' A workstation that appears twice keeps its first mapping and the later row is only
            ' logged, so the result depends on the order in which the query returns rows.
            If dictOccMappping.TryGetValue(wsid, scanOcc) Then
                ' Deux bureaux de contrôle utilisés pour les tâches de lecture de contrôle et de lecture des données : impossible de déterminer le bureau de contrôle utilisé par le poste
                GGlobal._Trace.Print(GBasicCS.TraceLevel.Warnings, _
                    "Cannot add mapping for OCC  [wsid={0} kanr={1} gsnr={2}] because there is already an existing mapping [wsid={0} kanr={3} gsnr={4}]", _
                    wsid, kanr, gsnr, scanOcc.kanr, scanOcc.gsnr)
            Else
                dictOccMappping.Add(wsid, New OccMapping(wsid, kanr, gsnr, grnr))
            End If
            RA.MoveNext()
        Loop
        RA.Close()

        Return True
    End Function

    Public Sub CloseDB()
        If Not MDB Is Nothing Then
            GGlobal._Trace.Print(GBasicCS.TraceLevel.Info, "Close Database")
            ' Setting MDB to Nothing afterwards lets OpenDB reconnect and reload the mapping.
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns False to stop the caller on errors that cannot be skipped. Empty or unreadable files
    ''' are skipped and the loop goes on, and a folder that does not exist counts as nothing to do.
    ''' </summary>
    Public Function InsertPhotos(ByVal strPath As String, ByVal bExport As Boolean) As Boolean
        'Does Windows path exsist ? (not necessary empty)
        If Not System.IO.Directory.Exists(strPath) Then
            'Terminated with success
            Return True
        End If

        Dim Files() As String

        Try
            'Background search
            Files = System.IO.Directory.GetFiles(strPath, "*.JPG")
        Catch ex As Exception
            ' handles incorrect path or security violation
            GGlobal._Trace.Print(GBasicCS.TraceLevel.Errors, "Invalid Path <{0}> : {1}", strPath, ex.Message)
            Return False
        End Try

        Dim File As String
        For Each File In Files
            Dim Fileinfo As System.IO.FileInfo
            Try
                Fileinfo = New System.IO.FileInfo(File)
            Catch ex As Exception
                GGlobal._Trace.Print(GBasicCS.TraceLevel.Warnings, "Skip file {0} : {1}", File, ex.Message)
                Continue For
            End Try
            ' Empty files stay in the folder untouched, so they are found again on every run.
            If Fileinfo.Length = 0 Then
                GGlobal._Trace.Print(GBasicCS.TraceLevel.Debug, "Skip file {0} : length is zero", File)
            Else
                ' A name that does not decode is moved to the ControlSkip folder; only a failed
                ' move stops the import.
                If Not DecodeName(File) Then
                    If Not SkipPhoto(File) Then Return False
                Else
                    Dim Data() As Byte
                    Try
                        Data = System.IO.File.ReadAllBytes(File)
                    Catch ex As Exception
                        GGlobal._Trace.Print(GBasicCS.TraceLevel.Warnings, "Skip file {0} : {1}", File, ex.Message)
                        Continue For
                    End Try
                    ' In batch mode a database failure ends the run with True after setting the
                    ' error state and closing the connection, and the remaining files stay for a
                    ' later run. Otherwise False stops the caller.
                    If Not InsertRecord(Data) Then
                        If GGlobal.bBatchMode Then
                            Call GGlobal.SetAppState(GDeclaration.eState.EStateErrorDB)
                            Call CloseDB()
                            Return True
                        End If
                        Return False
                    End If

                    ' A file leaves the folder only after its row is stored. If exporting or
                    ' deleting it fails, the import stops and the photo is imported again next
                    ' time, replacing its row through TestRecord.
                    If bExport Then
                        If Not GGlobal.ExportPhoto(File) Then Return False
                    Else
                        If Not GGlobal.KillFile(File) Then Return False
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Stores byteData as the image of a new UAF row built from the decoded fields and replaces any
    ''' row with the same key.
    ''' </summary>
    Private Function InsertRecord(ByVal byteData() As Byte) As Boolean

        Dim ReturnValue As Boolean

        'Get photo reference
        Dim dtAndNow As New GBasic.GBDate(Now)
        Dim sQuery As String
        ' The same WHERE clause finds the old row for TestRecord and the new row for UpdateBlob,
        ' so it must match the values written by the INSERT below.
        Dim strWhere As String = "WHERE chid=" & _chipID & " AND rsnr" & _SerialNumber.VBtoSQLEgal & " AND gsnr=" & _gsnr & " AND kanr=" & _kanr & " AND esnr=" & _NumControl & " AND bect=" & GGlobal.TSK.UAFbect & " AND adnr=" & GGlobal.TSK.UAFadnr & " AND grnr=" & _grnr
        ' Deletes a matching earlier row in its own transaction before the insert, so UpdateBlob,
        ' which uses the same clause, finds just the new row.
        Call TestRecord(strWhere)

        'Begin a transaction
        MDB.BeginTransaction()

        'Insert a new record in the table
        sQuery = "INSERT INTO UAF(chid,rsnr,gsnr,kanr,esnr,vfdt,andt,bect,adnr,grnr,btyp,psnr,bmps) " & _
                 "VALUES (" & _chipID & "," & _SerialNumber.VBtoSQL & "," & _gsnr & "," & _kanr & "," & _NumControl & "," & _EndValidityDate.DateVBtoSQL(MDB.BaseType) & "," & dtAndNow.DateTimeVBtoSQL(MDB.BaseType) & "," & GGlobal.TSK.UAFbect & "," & GGlobal.TSK.UAFadnr & "," & _grnr & "," & GGlobal.TSK.UAFbtyp & "," & GBasic.GBString.VBtoSQL(_psnr) & "," & New GBasic.GBString("").VBtoSQL & ")"
        ' The row is inserted with an empty bmps value; the image bytes are written by UpdateBlob
        ' as a second step inside the same transaction.
        ReturnValue = MDB.ExecuteQuery(sQuery)

        'Insert photo data
        If ReturnValue Then
            ReturnValue = MDB.UpdateBlob("UAF", "bmps", strWhere, byteData)
        End If

        'End transaction by confirmation
        MDB.EndTransaction(ReturnValue)

        'Is there an error ?
        If Not ReturnValue Then
            Dim Message As String
            Message = GGlobal.MMessage.FindMessage(1, ELabel.EErrInsertPhoto) + " (InsertRecord)"
            Message = Message & Chr(13) & Chr(10) & GBasicGBGlobal_definst.GB.Error.System
            ' An error whose number is 3 is turned into success without a message box, so
            ' InsertPhotos goes on to export or delete the file.
            If (GBasicGBGlobal_definst.GB.Error.ErrNumber = 3) Then
                ReturnValue = True
            Else
                Call GGlobal.DisplayMsgBoxAndLog(Message, MsgBoxStyle.OkOnly, "")
            End If
        End If

        InsertRecord = ReturnValue

    End Function

    ''' <summary>
    ''' Returns True when no matching row exists or it was deleted, and False when the query, its
    ''' result or the delete fails.
    ''' </summary>
    Private Function TestRecord(ByVal whereClause As String) As Boolean
        Dim QueryString As String
        Dim RA As GBasic.GMDBResultSet = Nothing
        Dim ReturnValue As Integer

        QueryString = "SELECT * FROM UAF " & whereClause
        If Not MDB.ExecuteQueryWithResult(QueryString, RA, ReturnValue) Then
            GGlobal.LogGError("Error TestRecord")
            Return False
        End If

        If GBasic.GMDB.ERecord.ERecordNone = ReturnValue Then
            Return True
        End If
        If GBasic.GMDB.ERecord.ERecordFind <> ReturnValue Then
            Return False
        End If
        'There is a record, ReturnValue = ERecordFind
        If Not RA Is Nothing Then
            ' The result set is closed before the delete runs on the same connection.
            RA.Close()
        End If
        'BeginTransaction
        MDB.BeginTransaction()

        QueryString = "DELETE FROM UAF " & whereClause
        If Not MDB.ExecuteQuery(QueryString) Then
            ' Erreur durant l'écriture
            MDB.EndTransaction(False)
            GGlobal.LogGError("Error Delete in TestRecord")
            Return False
        End If

        MDB.EndTransaction(True)
        Return True
    End Function

    ''' <summary>
    ''' Parses the short file name into the private fields and returns False for any name that does
    ''' not fit the pattern.
    ''' </summary>
    Private Function DecodeName(ByVal FileName As String) As Boolean
        Dim Pos As Integer
        Dim Chain As String = FileName

        'Test only the short name
        Do
            ' Repeatedly cuts the text after the first backslash: a\b\c.JPG becomes b\c.JPG, then
            ' c.JPG, and the last pass finds Pos 0 and keeps c.JPG.
            Pos = InStr(Chain, "\")
            Chain = Mid(Chain, Pos + 1)
        Loop Until Pos = 0

        'Check pattern ONLY VALID FOR VERSION 1
        On Error GoTo ErrorDecodeName

        ' Skips the first two underscore-separated fields. For A_B_12_34_5-S9_7_YYYYMMDD.JPG the
        ' steps below give grnr 12, kanr 34, chip 5, serial S9 and control number 7.
        Pos = InStr(Chain, "_")
        Pos = InStr(Pos + 1, Chain, "_")

        Chain = Mid(Chain, Pos + 1)
        Pos = InStr(Chain, "_")
        ' A missing separator gives Left a negative length, and a value outside the Short range
        ' makes CShort fail; both raise an error that jumps to ErrorDecodeName.
        Dim grnr As Integer = CShort(Left(Chain, Pos - 1))
        Chain = Mid(Chain, Pos + 1)
        Pos = InStr(Chain, "_")
        Dim kanr As Integer = CInt(Left(Chain, Pos - 1))

        Chain = Mid(Chain, Pos + 1)
        Pos = InStr(Chain, "-")
        _chipID = CShort(Left(Chain, Pos - 1))

        Chain = Mid(Chain, Pos + 1)
        Pos = InStr(Chain, "_") 'Search the end of serial number
        _SerialNumber.Value = Left(Chain, Pos - 1)
        Chain = Mid(Chain, Pos + 1)

        Pos = InStr(Chain, "_")
        _NumControl = CInt(Left(Chain, Pos - 1))
        Chain = Mid(Chain, Pos + 1)
        ' The first eight characters of the last field are read as year, month and day.
        _EndValidityDate.Value = DateSerial(CInt(Left(Chain, 4)), CInt(Mid(Chain, 5, 2)), CInt(Mid(Chain, 7, 2)))
        _EndValidityDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, _EndValidityDate.Value) 'one day more than allowed

        ' if OCC process activated, GRNR could be 99, so we need to find out the cash desk
        If GGlobal.UseOcc AndAlso grnr = GGlobal.OccRegionId Then
            ' Here psnr leaves out the chip ID, giving for example 99-34-7.
            _psnr = CStr(grnr) & "-" & CStr(kanr) & "-" & CStr(_NumControl)
            Dim scanOcc As OccMapping = Nothing
            If Not dictOccMappping.TryGetValue(kanr, scanOcc) Then
                ' problem mapping kanr -> gsnr / grnr
                GGlobal._Trace.Print(GBasicCS.TraceLevel.Warnings, "Cannot load photo <{0}> because OCC mapping is missing for Cash desk {1}", FileName, kanr)
                Return False
            End If

            _kanr = scanOcc.kanr
            _gsnr = scanOcc.gsnr
            _grnr = scanOcc.grnr
        Else
            ' Otherwise the group number from the name goes into gsnr, grnr comes from the
            ' configuration, and psnr starts with the chip ID, giving 5-12-34-7 for the example
            ' above.
            _kanr = kanr
            _gsnr = grnr
            _grnr = GGlobal.TSK.UAFgrnr

            _psnr = CStr(_chipID) & "-" & CStr(_gsnr) & "-" & CStr(_kanr) & "-" & CStr(_NumControl)
        End If

        DecodeName = True
        Exit Function

ErrorDecodeName:
        GGlobal._Trace.Print(GBasicCS.TraceLevel.Warnings, GGlobal.MMessage.FindMessage(1, ELabel.EErrDecodeName) & " <" & FileName & ">")

        DecodeName = False
    End Function

    ''' <summary>
    ''' Moves the file under its own name into Photo\ControlSkip below GSharedPath and returns
    ''' whether MoveFile succeeded.
    ''' </summary>
    Public Function SkipPhoto(ByVal path As String) As Boolean
        Dim f As String, fn As String
        GBasicGBGlobal_definst.GB.AnalyzePath(path, f, fn)

        Dim destPath As String = GGlobal.GSharedPath + "\Photo\ControlSkip\" + fn
        SkipPhoto = GGlobal.MoveFile(path, destPath)
    End Function
End Class
