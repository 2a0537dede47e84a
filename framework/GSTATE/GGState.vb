'----------------------------------------------------------------------------------------------
' GSGLobal / GGState : the state database <GPath>\DB\GState.mdb (DSN "GState") behind the
' journals: the insurance rates per usage duration (ASSU), the insured-day values per price group
' (ValJourAss), and the tables that the journals fill and their reports read (AssTmp,
' InsuredDay, JournalTmp). Each statement commits by itself.
'----------------------------------------------------------------------------------------------
Public Class GSGLobal
    ''' <summary>
    ''' The field is shared, so every GSGLobal hands out one GGState, together with its connection
    ''' and its two row cursors.
    ''' </summary>
    Private Shared mGSTA As New GGState

    Public ReadOnly Property GSTA() As GGState
        Get
            Return mGSTA
        End Get
    End Property
End Class

Public Class GGState

    Public Const DSN_GSTATE As String = "GState"

    ''' <summary>
    ''' MDB stays Nothing until Init or ConnectGState succeeds. Every query method dereferences it,
    ''' so calling one before a successful connection throws NullReferenceException.
    ''' </summary>
    Private MDB As GMDB
    ' Rows read by FindFirstValForInsDay and FindFirstInsuranceRate, for the FindNext calls
    Private mValues As GMDBResultSet
    ''' <summary>
    ''' FindFirstInsuranceRate replaces this cursor, and FindNextInsuranceRate advances it.
    ''' </summary>
    Private mRates As GMDBResultSet

    Public Function Init() As Boolean
        ' Once connected, Init returns at once without registering the DSN again.
        If Not MDB Is Nothing Then Return True
        Dim Dsn As New GDsn
        ' This registers the Access file under GPath, and the DSN must be saved before GMDB can
        ' open it by name.
        Dsn.InitAccess(DSN_GSTATE, (New GBGlobal).GB.GPath & "\DB\GState.mdb")
        If Not Dsn.Save(False) Then Return False
        Return ConnectGState()
    End Function

    Public ReadOnly Property DSN() As String
        Get
            Return DSN_GSTATE
        End Get
    End Property

    Public Function ConnectGState() As Boolean
        MDB = New GMDB
        ConnectGState = MDB.Init(DSN_GSTATE)
        ' On failure MDB is reset to Nothing, so a later Init tries to connect again instead of
        ' returning True.
        If Not ConnectGState Then MDB = Nothing
    End Function

    Public Sub DisconnectGState()
        If Not MDB Is Nothing Then
            ' MDB is set back to Nothing after disposal so that Init reconnects rather than
            ' returning True.
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

    ' Runs SQL; False (the error in GB.Error) when it fails
    Public Function ExecuteQuery(ByVal SQL As String, ByVal ParamArray Values() As Object) As Boolean
        ' Values fill the ? placeholders in the order given.
        Return MDB.ExecuteQuery(SQL, Values)
    End Function

    Private Function FindRows(ByVal SQL As String, ByVal ParamArray Values() As Object) As GMDBResultSet
        Dim RS As GMDBResultSet = Nothing
        ' OrElse skips the EOF test when the query fails. Nothing is returned both on failure and
        ' on an empty result, so callers see either case as "no row".
        If Not MDB.ExecuteQueryWithResultNoNbr(SQL, RS, Values) OrElse RS.EOF Then Return Nothing
        Return RS
    End Function

    '*** Insured days
    Public Function DelAllInsuredDay(ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("DELETE FROM InsuredDay")
    End Function

    Public Function AddnewInsDay(ByRef Day As GinsuredDay, ByVal GCommit As Boolean) As Boolean
        ' The date is passed as text in year-month-day hour:minute:second order, not as a date
        ' value.
        Return ExecuteQuery("INSERT INTO InsuredDay (DateAnalyse, QteAss, QteNonAss, QteTotale, Montant) VALUES (?, ?, ?, ?, ?)", Day.DateAnalyse.Value.ToString("yyyy-MM-dd HH:mm:ss"), Day.QteAss, Day.QteNonAss, Day.QteTotale, Day.Montant.Value)
    End Function

    '*** Insured-day values per price group
    Private Function ReadValForInsDay(ByVal RS As GMDBResultSet, ByRef Value As GValJourAss) As Boolean
        ' When there is no result set or no row is left, this returns False and leaves Value
        ' untouched, which ends the FindFirst/FindNext loops.
        If RS Is Nothing OrElse RS.EOF Then Return False
        Value.PriceGroup_Code.SQLToVB(RS.rdoColumns("PriceGroup_Code"))
        Value.ValAss.Value = Convert.ToDouble(RS.rdoColumns("ValAss").Value)
        Value.ValSansAss.Value = Convert.ToDouble(RS.rdoColumns("ValSansAss").Value)
        Return True
    End Function

    Public Function FindFirstValForInsDay(ByRef Value As GValJourAss) As Boolean
        ' Rows come ordered by PriceGroup_Code and are kept in mValues for FindNextValForInsDay.
        mValues = FindRows("SELECT PriceGroup_Code, ValAss, ValSansAss FROM ValJourAss ORDER BY PriceGroup_Code")
        Return ReadValForInsDay(mValues, Value)
    End Function

    Public Function FindNextValForInsDay(ByRef Value As GValJourAss) As Boolean
        ' Calling this before FindFirstValForInsDay, or after a FindFirst that found nothing,
        ' returns False.
        If mValues Is Nothing Then Return False
        ' The cursor moves before reading. After the last row EOF is reached, and this returns
        ' False.
        mValues.MoveNext()
        Return ReadValForInsDay(mValues, Value)
    End Function

    Public Function FindValForInsDayByPG(ByRef Value As GValJourAss) As Boolean
        ' The key is the PriceGroup_Code already set in Value. This query does not move the
        ' mValues cursor, so an iteration in progress is unaffected.
        Return ReadValForInsDay(FindRows("SELECT PriceGroup_Code, ValAss, ValSansAss FROM ValJourAss WHERE PriceGroup_Code=?", Value.PriceGroup_Code.Value), Value)
    End Function

    Public Function DeleteAllValForInsDay(ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("DELETE FROM ValJourAss")
    End Function

    Public Function AddnewValForInsDay(ByRef Value As GValJourAss, ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("INSERT INTO ValJourAss (PriceGroup_Code, ValAss, ValSansAss) VALUES (?, ?, ?)", Value.PriceGroup_Code.Value, Value.ValAss.Value, Value.ValSansAss.Value)
    End Function

    '*** Insurance rates per usage duration
    Private Function ReadInsuranceRate(ByVal RS As GMDBResultSet, ByRef Rate As GASSU) As Boolean
        If RS Is Nothing OrElse RS.EOF Then Return False
        ' CShort throws if a stored duree is outside the Short range.
        Rate.duree = CShort(RS.rdoColumns("duree").Value)
        Rate.CLUBEnfant.Value = Convert.ToDouble(RS.rdoColumns("CLUBEnfant").Value)
        Rate.STGMEnfant.Value = Convert.ToDouble(RS.rdoColumns("STGMEnfant").Value)
        Rate.SNTFEnfant.Value = Convert.ToDouble(RS.rdoColumns("SNTFEnfant").Value)
        Rate.CLUBAdulte.Value = Convert.ToDouble(RS.rdoColumns("CLUBAdulte").Value)
        Rate.STGMAdulte.Value = Convert.ToDouble(RS.rdoColumns("STGMAdulte").Value)
        Rate.SNTFAdulte.Value = Convert.ToDouble(RS.rdoColumns("SNTFAdulte").Value)
        Return True
    End Function

    Public Function FindInsuranceRate(ByRef Rate As GASSU) As Boolean
        ' Rate.duree is the key; the other fields of Rate are overwritten only when a row exists.
        Return ReadInsuranceRate(FindRows("SELECT * FROM ASSU WHERE duree=?", Rate.duree), Rate)
    End Function

    Public Function FindFirstInsuranceRate(ByRef Rate As GASSU) As Boolean
        ' Rows come ordered by duree, so the next calls walk durations upward.
        mRates = FindRows("SELECT * FROM ASSU ORDER BY duree")
        Return ReadInsuranceRate(mRates, Rate)
    End Function

    Public Function FindNextInsuranceRate(ByRef Rate As GASSU) As Boolean
        ' This returns False until FindFirstInsuranceRate has found at least one row.
        If mRates Is Nothing Then Return False
        mRates.MoveNext()
        Return ReadInsuranceRate(mRates, Rate)
    End Function

    Public Function DeleteAllInsuranceRate(ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("DELETE FROM ASSU")
    End Function

    Public Function AddnewInsuranceRate(ByRef Rate As GASSU, ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("INSERT INTO ASSU (duree, CLUBEnfant, STGMEnfant, SNTFEnfant, CLUBAdulte, STGMAdulte, SNTFAdulte) VALUES (?, ?, ?, ?, ?, ?, ?)", Rate.duree, Rate.CLUBEnfant.Value, Rate.STGMEnfant.Value, Rate.SNTFEnfant.Value, Rate.CLUBAdulte.Value, Rate.STGMAdulte.Value, Rate.SNTFAdulte.Value)
    End Function

    '*** Totals per usage duration of the insurance split
    Public Function DeleteAllTmp(ByVal GCommit As Boolean) As Boolean
        Return ExecuteQuery("DELETE FROM AssTmp")
    End Function

    Public Function FindTmp(ByRef Tmp As AssTmp) As Boolean
        ' Only the first row for this duree is read.
        Dim RS As GMDBResultSet = FindRows("SELECT * FROM AssTmp WHERE duree=?", Tmp.duree)
        ' When no row exists for this duree, Tmp keeps the values it already had.
        If RS Is Nothing Then Return False
        Tmp.QuantiteE = CInt(RS.rdoColumns("QuantiteE").Value)
        Tmp.QuantiteA = CInt(RS.rdoColumns("QuantiteA").Value)
        Tmp.MontantE.Value = Convert.ToDouble(RS.rdoColumns("MontantE").Value)
        Tmp.MontantA.Value = Convert.ToDouble(RS.rdoColumns("MontantA").Value)
        Tmp.PrixCLUBEnfant.Value = Convert.ToDouble(RS.rdoColumns("PrixCLUBEnfant").Value)
        Tmp.PrixSTGMEnfant.Value = Convert.ToDouble(RS.rdoColumns("PrixSTGMEnfant").Value)
        Tmp.PrixSTNFEnfant.Value = Convert.ToDouble(RS.rdoColumns("PrixSTNFEnfant").Value)
        Tmp.PrixCLUBAdulte.Value = Convert.ToDouble(RS.rdoColumns("PrixCLUBAdulte").Value)
        Tmp.PrixSTGMAdulte.Value = Convert.ToDouble(RS.rdoColumns("PrixSTGMAdulte").Value)
        Tmp.PrixSTNFAdulte.Value = Convert.ToDouble(RS.rdoColumns("PrixSTNFAdulte").Value)
        Return True
    End Function

    Private Function TmpValues(ByVal Tmp As AssTmp) As Object()
        ' The array ends with duree so that it fits both statements: the last ? is the WHERE of
        ' UPDATE and the last column of INSERT. Reordering either column list means reordering
        ' this array.
        Return New Object() {Tmp.QuantiteE, Tmp.QuantiteA, Tmp.MontantE.Value, Tmp.MontantA.Value, Tmp.PrixCLUBEnfant.Value, Tmp.PrixSTGMEnfant.Value, Tmp.PrixSTNFEnfant.Value, Tmp.PrixCLUBAdulte.Value, Tmp.PrixSTGMAdulte.Value, Tmp.PrixSTNFAdulte.Value, Tmp.duree}
    End Function

    Public Function UpdateTmp(ByRef Tmp As AssTmp, ByVal GCommit As Boolean) As Boolean
        ' The row is chosen by Tmp.duree, and every other column is overwritten from Tmp.
        Return ExecuteQuery("UPDATE AssTmp SET QuantiteE=?, QuantiteA=?, MontantE=?, MontantA=?, PrixCLUBEnfant=?, PrixSTGMEnfant=?, PrixSTNFEnfant=?, PrixCLUBAdulte=?, PrixSTGMAdulte=?, PrixSTNFAdulte=? WHERE duree=?", TmpValues(Tmp))
    End Function

    Public Function AddnewTmp(ByRef Tmp As AssTmp, ByVal GCommit As Boolean) As Boolean
        ' This uses the same value order as UpdateTmp, so the column list must stay in step with
        ' TmpValues.
        Return ExecuteQuery("INSERT INTO AssTmp (QuantiteE, QuantiteA, MontantE, MontantA, PrixCLUBEnfant, PrixSTGMEnfant, PrixSTNFEnfant, PrixCLUBAdulte, PrixSTGMAdulte, PrixSTNFAdulte, duree) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", TmpValues(Tmp))
    End Function
End Class
