' The photo task on the test tree (G7ROOT, ODBCINI): its start, the decoding of the photo names,
' the insert into UAF, export or delete of the file, the time window and retry of the timer, the
' OCC workstation mapping and the tray menu.
Public Class SD350Tests

    ''' <summary>
    ''' Shared fields are initialised in declaration order, so Start runs before Photo and Root;
    ''' every test constructor asserts Started, so a failed start fails each test and not only the
    ''' first.
    ''' </summary>
    Private Shared ReadOnly Started As Boolean = Start()
    Private Shared ReadOnly Photo As String = GGlobal.GSharedPath & "\Photo\"
    Private Shared ReadOnly Root As String = Environment.GetEnvironmentVariable("G7ROOT")
    ''' <summary>
    ''' The expected row decodes this name as 12, 345, 7, ABC123 and 42 with a date last, giving
    ''' psnr "7-12-345-42" and grnr equal to gsnr equal to 12 when OCC is off.
    ''' </summary>
    Private Const NAME As String = "P_1_12_345_7-ABC123_42_20250131.JPG"

    Private Shared Function Start() As Boolean
        GGlobal.TSK = New GGTSKPhoto
        If Not GGlobal.TSK.Init() Then Return False
        ' the tray menu that DisplayAppState updates, as Run builds it
        CallTask("BuildContextMenu")
        GGlobal.AppState = eState.EStateRun
        Return GGlobal.MIZ.OpenDB()
    End Function

    ' Calls a private method of the task as its timer and Run do
    Private Shared Sub CallTask(ByVal Method As String, ByVal ParamArray Args() As Object)
        ' GetMethod returns Nothing if the method is renamed, so the Invoke then throws
        ' NullReferenceException.
        GetType(GGTSKPhoto).GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(GGlobal.TSK, Args)
    End Sub

    ''' <summary>
    ''' xUnit makes a new instance for each test, so the four photo folders are emptied and the
    ''' database reopened before every test, including after tests that close it.
    ''' </summary>
    Public Sub New()
        Assert.True(Started)
        For Each Folder As String In {"Control", "ControlImport", "ControlExport", "ControlSkip"}
            If Directory.Exists(Photo & Folder) Then Directory.Delete(Photo & Folder, True)
            Directory.CreateDirectory(Photo & Folder)
        Next
        Assert.True(GGlobal.MIZ.OpenDB())
    End Sub

    Private Shared Sub Execute(ByVal DSN As String, ByVal ParamArray SQL() As String)
        Dim MDB As New GBasic.GMDB
        Assert.True(MDB.Init(DSN))
        For Each Query As String In SQL
            Assert.True(MDB.ExecuteQuery(Query))
        Next
        MDB.Dispose()
    End Sub

    Private Shared Function Rows(ByVal Where As String) As List(Of Object())
        Dim MDB As New GBasic.GMDB
        Dim RS As GBasic.GMDBResultSet = Nothing
        Assert.True(MDB.Init(GGlobal.TSK.strDSN))
        ' The columns come back in a fixed order, and tests index into it: the photo bytes are
        ' returned as hex in slot 8, so {1,2,3} reads "010203", and date(vfdt) in slot 7.
        Assert.True(MDB.ExecuteQueryWithResultNoNbr("SELECT grnr, gsnr, kanr, chid, rsnr, esnr, psnr, date(vfdt) AS d, hex(bmps) AS h FROM UAF WHERE " & Where, RS))
        Rows = New List(Of Object())
        Do Until RS.EOF
            Rows.Add({RS.rdoColumns("grnr").Value, RS.rdoColumns("gsnr").Value, RS.rdoColumns("kanr").Value, RS.rdoColumns("chid").Value, RS.rdoColumns("rsnr").Value, RS.rdoColumns("esnr").Value, RS.rdoColumns("psnr").Value, RS.rdoColumns("d").Value, RS.rdoColumns("h").Value})
            RS.MoveNext()
        Loop
        MDB.Dispose()
    End Function

    <Fact>
    Public Sub PhotoOfControlIsInsertedThenExported()
        File.WriteAllBytes(Photo & "Control\" & NAME, {1, 2, 3})

        ' From Control with True, a name that matches the export patterns is moved to
        ' ControlExport after its row is inserted.
        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "Control", True))

        Dim R As List(Of Object()) = Rows("rsnr='ABC123'")
        Assert.Equal(1, R.Count)
        ' ValueComparer compares by text because the driver may return integer columns as a
        ' different type than the Long literals; the stored date is the day after the one in the
        ' name.
        Assert.Equal(New Object() {12L, 12L, 345L, 7L, "ABC123", 42L, "7-12-345-42", "2025-02-01", "010203"}, R(0), New ValueComparer)
        Assert.True(File.Exists(Photo & "ControlExport\" & NAME))
        Assert.False(File.Exists(Photo & "Control\" & NAME))
    End Sub

    <Fact>
    Public Sub SamePhotoAgainReplacesTheRow()
        ' The same name is inserted twice with different bytes; the second insert replaces the
        ' row, so one row with hex "0909" remains.
        File.WriteAllBytes(Photo & "ControlImport\" & NAME.Replace("ABC123", "REP1"), New Byte(299) {})
        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "ControlImport", False))
        File.WriteAllBytes(Photo & "ControlImport\" & NAME.Replace("ABC123", "REP1"), {9, 9})
        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "ControlImport", False))

        Dim R As List(Of Object()) = Rows("rsnr='REP1'")
        Assert.Equal(1, R.Count)
        Assert.Equal("0909", R(0)(8))
    End Sub

    <Fact>
    Public Sub PhotoOutsideExportPatternsOrFromControlImportIsDeleted()
        ' A P_2_ name in Control falls outside the export patterns, and any file in ControlImport
        ' is deleted after its insert; both still get a row.
        Dim Other As String = NAME.Replace("P_1_", "P_2_").Replace("ABC123", "DEL1")
        File.WriteAllBytes(Photo & "Control\" & Other, {5})
        File.WriteAllBytes(Photo & "ControlImport\" & NAME.Replace("ABC123", "DEL2"), {6})

        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "Control", True))
        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "ControlImport", False))

        Assert.Equal(2, Rows("rsnr IN ('DEL1','DEL2')").Count)
        Assert.Empty(Directory.GetFiles(Photo & "Control"))
        Assert.Empty(Directory.GetFiles(Photo & "ControlImport"))
        Assert.Empty(Directory.GetFiles(Photo & "ControlExport"))
    End Sub

    <Fact>
    Public Sub BadNamesGoToControlSkipAndEmptyFilesStay()
        ' A non-numeric field, a short date and a name with no fields each go to ControlSkip; the
        ' empty file is left where it is, and none of these gets a row.
        Dim Bad() As String = {"P_1_X_345_7-BAD1_42_20250131.JPG", "P_1_12_345_7-BAD2_42_2025.JPG", "PHOTO.JPG"}
        For Each N As String In Bad
            File.WriteAllBytes(Photo & "Control\" & N, {1})
        Next
        File.WriteAllBytes(Photo & "Control\" & NAME.Replace("ABC123", "EMPTY"), New Byte() {})

        Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "Control", True))

        For Each N As String In Bad
            Assert.True(File.Exists(Photo & "ControlSkip\" & N), N)
        Next
        Assert.True(File.Exists(Photo & "Control\" & NAME.Replace("ABC123", "EMPTY")))
        Assert.Empty(Rows("rsnr LIKE 'BAD%' OR rsnr='EMPTY'"))
    End Sub

    <Fact>
    Public Sub TimerWorksOnlyInsideTheTimeWindow()
        ' Example at 14:xx: the window 15–16 puts the task off schedule and closes the database;
        ' the window 13–15 contains the current hour, so the tick imports TIME1.
        Dim H As Integer = Now.Hour
        With GGlobal.TSK
            .bUseHour = True
            .HourStart = TimeSerial((H + 1) Mod 24, 0, 0)
            .HourEnd = TimeSerial((H + 2) Mod 24, 0, 0)
            CallTask("MyTimer_Tick", Nothing, EventArgs.Empty)
            Assert.Equal(eState.EStateOffSchedule, GGlobal.AppState)
            Assert.False(GGlobal.MIZ.IsDatabaseOpened)

            .HourStart = TimeSerial((H + 23) Mod 24, 0, 0)
            .HourEnd = TimeSerial((H + 1) Mod 24, 0, 0)
            File.WriteAllBytes(Photo & "Control\" & NAME.Replace("ABC123", "TIME1"), {7})
            CallTask("MyTimer_Tick", Nothing, EventArgs.Empty)
            ' The window is switched off again so that timer ticks in other tests ignore the hour.
            .bUseHour = False
        End With
        Assert.Equal(eState.EStateRun, GGlobal.AppState)
        Assert.Single(Rows("rsnr='TIME1'"))
    End Sub

    <Fact>
    Public Sub StartNeedsEveryUAFKeyAndRegistersTheDSN()
        Dim Ini As String = Root & "/ini/GTSKPhoto.ini"
        Dim Text As String = File.ReadAllText(Ini)
        Try
            ' Renaming the adnr key is enough to make Init fail; the Finally puts the ini back for
            ' the other tests.
            File.WriteAllText(Ini, Text.Replace("adnr=", "x="))
            Assert.False(New GGTSKPhoto().Init())
        Finally
            File.WriteAllText(Ini, Text)
        End Try
        Assert.True(New GGTSKPhoto().Init())
        ' A successful Init registers the SD370 data source in the file named by ODBCINI.
        Assert.Contains("[SD370]", File.ReadAllText(Environment.GetEnvironmentVariable("ODBCINI")))
    End Sub

    <Fact>
    Public Sub FailedOpenWaitsForTheRetryInBatchMode()
        Dim DB As String = Root & "/DB/DAZ.db"
        GGlobal.MIZ.CloseDB()
        ' With the database file moved away, the tick fails to open it and sets EStateErrorDB.
        File.Move(DB, DB & ".away")
        Try
            CallTask("MyTimer_Tick", Nothing, EventArgs.Empty)
            Assert.Equal(eState.EStateErrorDB, GGlobal.AppState)
        Finally
            File.Move(DB & ".away", DB)
        End Try
        CallTask("MyTimer_Tick", Nothing, EventArgs.Empty)
        ' The database is back, but the next tick does not open it because the retry time has not
        ' yet come.
        Assert.False(GGlobal.MIZ.IsDatabaseOpened)
        ' Resetting the retry time lets ticks in later tests open the database at once.
        GetType(GGTSKPhoto).GetField("dtRetryOpenDB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(GGlobal.TSK, Date.MinValue)
    End Sub

    <Fact>
    Public Sub OccPhotoTakesTheWorkstationMapping()
        Execute("GSDControl", "UPDATE SDCommonConfig SET UseOcc=1")
        ' With OCC on, photo field 5 matches the GKI row (345, 5, 5), which gives kanr 345 and
        ' grnr 5; the GGR row (5, 3) and the PPO row (3, 21) then give gsnr 21. Field 6 has no GKI
        ' row.
        Execute(GGlobal.TSK.strDSN, "INSERT INTO GKI VALUES (345, 5, 5)", "INSERT INTO GGR VALUES (5, 3)", "INSERT INTO PPO VALUES (3, 21)")
        Try
            ' A fresh Init and reopen make the task read UseOcc again; the Finally reverts the
            ' setting and the tables and initialises the task once more.
            Assert.True(New GGTSKPhoto().Init())
            GGlobal.MIZ.CloseDB()
            Assert.True(GGlobal.MIZ.OpenDB())
            File.WriteAllBytes(Photo & "ControlImport\P_1_99_5_7-OCC1_42_20250131.JPG", {4})
            File.WriteAllBytes(Photo & "ControlImport\P_1_99_6_7-OCC2_42_20250131.JPG", {4})
            Assert.True(GGlobal.MIZ.InsertPhotos(Photo & "ControlImport", False))
        Finally
            Execute("GSDControl", "UPDATE SDCommonConfig SET UseOcc=0")
            Execute(GGlobal.TSK.strDSN, "DELETE FROM GKI", "DELETE FROM GGR", "DELETE FROM PPO")
            Assert.True(New GGTSKPhoto().Init())
            GGlobal.MIZ.CloseDB()
        End Try
        Assert.Equal(New Object() {5L, 21L, 345L, 7L, "OCC1", 42L, "99-5-42", "2025-02-01", "04"}, Rows("rsnr='OCC1'")(0), New ValueComparer)
        ' OCC2's second field has no mapping, so its file goes to ControlSkip.
        Assert.True(File.Exists(Photo & "ControlSkip\P_1_99_6_7-OCC2_42_20250131.JPG"))
    End Sub

    <Fact>
    Public Sub TrayPausesResumesAndQuits()
        ' The pause item toggles: the first click pauses the task, the second resumes it.
        GGlobal.TSK.mnuPause_Click(Nothing, Nothing)
        Assert.Equal(eState.EStatePause, GGlobal.AppState)
        GGlobal.TSK.mnuPause_Click(Nothing, Nothing)
        Assert.Equal(eState.EStateRun, GGlobal.AppState)

        Dim Task As New GGTSKPhoto
        Assert.True(Task.Init())
        ' With Quit clicked before Run, Run is expected to end at once, leaving the shared
        ' database closed.
        Task.mnuQuit_Click(Nothing, Nothing)
        Task.Run()
        Assert.False(GGlobal.MIZ.IsDatabaseOpened)
    End Sub

    ' Compares numbers by value whatever their integer type
    Private Class ValueComparer
        Implements IEqualityComparer(Of Object)
        Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
            ' Values are compared by their text, so 12L, 12 and "12" are all equal.
            Return CStr(x) = CStr(y)
        End Function
        Public Overloads Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
            ' The hash comes from the same text as Equals, so values that compare equal also hash
            ' alike.
            Return CStr(obj).GetHashCode()
        End Function
    End Class
End Class
