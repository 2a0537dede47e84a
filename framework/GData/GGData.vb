'----------------------------------------------------------------------------------------------
' GDGlobal / GGData : the general data of the installation (company, shared folder), read from
' the general database <GPath>\DB\GData.mdb through the DSN "GData".
'----------------------------------------------------------------------------------------------
Public Class GDGlobal
    Private Shared mGD As New GGData

    Public ReadOnly Property GD() As GGData
        Get
            Return mGD
        End Get
    End Property
End Class

Public Class GGData

    Public Const DSN_GDATA As String = "GData"

    Private MDB As GMDB
    Private mCompanyCode As New GBString
    Private mGDConfig As New GDConfig

    ' Opens the general database and loads the installation's company
    Public Function Init() As Boolean
        If Not MDB Is Nothing Then Return True
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Dsn As New GDsn
        Dsn.InitAccess(DSN_GDATA, GB.GPath & "\DB\GData.mdb")
        If Not Dsn.Save(False) Then Return False

        MDB = New GMDB
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.Init(DSN_GDATA) OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode, NewFontsCodingUnit FROM GDConfig", RS) Then
            MDB = Nothing
            Return False
        End If
        If Not RS.EOF Then
            mCompanyCode.Value = Convert.ToString(RS.rdoColumns("CompanyCode").Value)
            mGDConfig.NewFontsCodingUnit.Value = Convert.ToInt32(RS.rdoColumns("NewFontsCodingUnit").Value) <> 0
        End If
        RS.Close()
        Return True
    End Function

    Public Sub DisconnectDB()
        If Not MDB Is Nothing Then
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

    Public ReadOnly Property CompanyCode() As GBString
        Get
            Return mCompanyCode
        End Get
    End Property

    ' General configuration record (table GDConfig)
    Public ReadOnly Property GDConfig() As GDConfig
        Get
            Return mGDConfig
        End Get
    End Property

    ' The cash desk of the company whose workstation lock key is LockKey (table CashDesk)
    Public Function FindCashDeskWithLockKey(ByVal CompanyCode As GBString, ByVal LockKey As GBString, ByRef CashDesk As GCashDesk) As Boolean
        Dim RS As GMDBResultSet = Nothing
        If MDB Is Nothing OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode, Code FROM CashDesk WHERE CompanyCode=? AND LockKey=?", RS, CompanyCode.Value, LockKey.Value) Then Return False
        FindCashDeskWithLockKey = Not RS.EOF
        If FindCashDeskWithLockKey Then
            CashDesk.CompanyCode.Value = Convert.ToString(RS.rdoColumns("CompanyCode").Value)
            CashDesk.Code.Value = Convert.ToString(RS.rdoColumns("Code").Value)
        End If
        RS.Close()
    End Function

    Public ReadOnly Property GSharedPath() As String
        Get
            Return (New GBGlobal).GB.GSharedPath
        End Get
    End Property
End Class

Public Class GDConfig
    ' True: the coders draw text with the new fonts, sizes in millimetres
    Public ReadOnly NewFontsCodingUnit As New GBBoolean
End Class

Public Class GCashDesk
    Public Property Code As New GBString
    Public Property CompanyCode As New GBString
End Class

' Media support record (a ticket or keycard stock)
Public Class GSupport
    Public Property Code As New GBString
    Public Property CompanyCode As New GBString
End Class
