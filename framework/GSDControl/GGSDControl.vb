'----------------------------------------------------------------------------------------------
' GSDGlobal / GGSDControl : access-control settings, read from <GPath>\DB\GSDControl.mdb through
' the DSN "GSDControl" (table SDCommonConfig, ski companies in SkiCompany).
'----------------------------------------------------------------------------------------------
Public Class GSDGlobal
    ''' <summary>
    ''' Every GSDGlobal shares this one GGSDControl, so Init, DisconnectDB and the settings act on
    ''' the same connection whichever instance is used.
    ''' </summary>
    Private Shared mGSDC As New GGSDControl

    Public ReadOnly Property GGSDC() As GGSDControl
        Get
            Return mGSDC
        End Get
    End Property
End Class

Public Class GGSDControl

    Public Const DSN_GSDCONTROL As String = "GSDControl"

    Friend MDB As GMDB
    Private mUseOcc As Boolean
    Private mCommonConfig As New GSDCommonConfig

    ' Opens the access-control database and loads the common settings
    Public Function Init() As Boolean
        ' An open MDB means Init already succeeded, so later calls return True without reading the
        ' settings again.
        If Not MDB Is Nothing Then Return True
        Dim Dsn As New GDsn
        Dsn.InitAccess(DSN_GSDCONTROL, (New GBGlobal).GB.GPath & "\DB\GSDControl.mdb")
        ' The DSN must be registered before MDB.Init can open it by name; if saving it fails,
        ' nothing is opened.
        If Not Dsn.Save(False) Then Return False

        MDB = New GMDB
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.Init(DSN_GSDCONTROL) OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT UseOcc, RegionId, SqlPassword FROM SDCommonConfig", RS) Then
            ' Dropping MDB on failure lets a later Init try again and makes GACSkiCompany.Find
            ' return False meanwhile.
            MDB = Nothing
            Return False
        End If
        ' An empty SDCommonConfig table leaves the defaults: UseOcc False, RegionId 0 and an empty
        ' password.
        If Not RS.EOF Then
            mUseOcc = CInt(RS.rdoColumns("UseOcc").Value) <> 0
            mCommonConfig.mRegionId = CInt(RS.rdoColumns("RegionId").Value)
            mCommonConfig.mSqlPassword = RS.rdoColumns("SqlPassword").Value.ToString()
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

    Public ReadOnly Property UseOcc() As Boolean
        Get
            Return mUseOcc
        End Get
    End Property

    Public ReadOnly Property CommonConfig() As GSDCommonConfig
        Get
            Return mCommonConfig
        End Get
    End Property

    ' Splits a printed keycard number AAA-BBBBBBK-R (GGBasic.FormatSerialNumberWithLuhnKey) into its
    ' card type AAA and card number BBBBBB and checks its Luhn key K
    Public Shared Function CheckSerialNumber(ByVal SerialNumber As String, ByRef CardType As String, ByRef CardNumber As String, ByRef CardTypeCode As Integer) As Boolean
        Dim Parts() As String = SerialNumber.Trim().Split("-"c)
        ' Example: "012-3456789-1" splits into three parts of 3, 7 and 1 characters, all digits,
        ' and passes this test.
        If Parts.Length <> 3 OrElse Parts(0).Length <> 3 OrElse Parts(1).Length <> 7 OrElse Not System.Text.RegularExpressions.Regex.IsMatch(Parts(0) & Parts(1) & Parts(2), "^[0-9]+$") Then Return False
        CardType = Parts(0)
        ' The seventh character of the middle part is the key, so only the first six are the card
        ' number. The example gives CardType "012", CardNumber "345678" and CardTypeCode 12.
        CardNumber = Parts(1).Substring(0, 6)
        CardTypeCode = CInt(Parts(0))
        ' The key is checked by rebuilding the printed form from type, number and last part, then
        ' comparing it with the trimmed input; any difference gives False.
        Return GGBasic.FormatSerialNumberWithLuhnKey(CardType & CardNumber & Parts(2), True) = SerialNumber.Trim()
    End Function
End Class

Public Class GSDCommonConfig
    Friend mRegionId As Integer
    Friend mSqlPassword As String = ""

    Public ReadOnly Property RegionId() As Integer
        Get
            Return mRegionId
        End Get
    End Property

    Public ReadOnly Property SqlPassword() As String
        Get
            Return mSqlPassword
        End Get
    End Property
End Class

' Ski company record: where its photo database (DAZ) lives
Public Class GACSkiCompany
    Public Property DAZServer As New GBString
    Public Property DAZDatabase As New GBString

    Public Function Find(ByVal CompanyCode As GBString) As Boolean
        Dim GSDC As GGSDControl = (New GSDGlobal).GGSDC
        Dim RS As GMDBResultSet = Nothing
        ' The company code goes in as a query parameter. Without an open database the lookup fails
        ' at once.
        If GSDC.MDB Is Nothing OrElse Not GSDC.MDB.ExecuteQueryWithResultNoNbr("SELECT DAZServer, DAZDatabase FROM SkiCompany WHERE CompanyCode=?", RS, CompanyCode.Value) Then Return False
        ' No row gives False and leaves DAZServer and DAZDatabase as they were. For a null column,
        ' Convert.ToString gives "".
        Find = Not RS.EOF
        If Find Then
            DAZServer.Value = Convert.ToString(RS.rdoColumns("DAZServer").Value)
            DAZDatabase.Value = Convert.ToString(RS.rdoColumns("DAZDatabase").Value)
        End If
        RS.Close()
    End Function
End Class
