''' <summary>
''' How a support is printed and erased on a coder: metamorphosis, strobe times, head pressure
''' and the length erased in millimetres, and whether the support is thermo-rewrite.
''' </summary>
Public Class PrintParameters

    Private ReadOnly m_UseMetamorphosis As Boolean
    Private ReadOnly m_HeatingTime As Integer
    Private ReadOnly m_EraseTime As Integer
    Private ReadOnly m_FastEraseTime As Integer
    Private ReadOnly m_Pressure As Integer
    Private ReadOnly m_EraseLength As Integer
    ''' <summary>
    ''' This is the only field that is not ReadOnly, because GetFromSupportAndCoder sets it after
    ''' construction. The constructor has no parameter for it, so an instance built directly with
    ''' New reports IsThermoRewrite as False.
    ''' </summary>
    Private m_IsThermoRewrite As Boolean

    ''' <summary>
    ''' The arguments are stored as given; nothing here checks them against the family's
    ''' CoderSetting ranges.
    ''' </summary>
    Public Sub New(ByVal UseMetamorphosis As Boolean, ByVal HeatingTime As Integer, ByVal EraseTime As Integer, ByVal FastEraseTime As Integer, ByVal Pressure As Integer, ByVal EraseLength As Integer)
        m_UseMetamorphosis = UseMetamorphosis
        m_HeatingTime = HeatingTime
        m_EraseTime = EraseTime
        m_FastEraseTime = FastEraseTime
        m_Pressure = Pressure
        m_EraseLength = EraseLength
    End Sub

    ''' <summary>
    ''' The parameters of the support on this coder family from the general database (table
    ''' SupportPrintParameters): the row of the cash desk, else the row for all cash desks
    ''' (CashDeskCode ''), else the family's defaults; thermo-rewrite comes from the support's type
    ''' (tables Support, SupportType).
    ''' </summary>
    Public Shared Function GetFromSupportAndCoder(ByVal Support As GCodeAndCompany, ByVal Family As CoderFamily, ByVal CashDesk As GCodeAndCompany) As PrintParameters
        ' This starts from the family defaults, with metamorphosis off and pressure and erase
        ' length at 0. For Coder370TX that gives heating 50, erase 60 and fast erase 25, the
        ' defaults of the print, erase and fast-erase strobes. The fast-print strobe is not used.
        Dim Result As New PrintParameters(False, Family.PrintStrobe.DefaultValue, Family.EraseStrobe.DefaultValue, Family.FastEraseStrobe.DefaultValue, 0, 0)
        Dim RS As GMDBResultSet = Nothing
        Using MDB As New GMDB
            ' If the general database cannot be opened, the defaults are returned with
            ' thermo-rewrite False, and the caller gets no sign of the failure.
            If Not MDB.Init(GData.GGData.DSN_GDATA) Then Return Result
            ' A row of this cash desk has a non-empty CashDeskCode, which sorts after '' and so
            ' comes first in descending order. Only the first row is read, so the cash desk's own
            ' row takes priority over the row for all cash desks.
            If MDB.ExecuteQueryWithResultNoNbr("SELECT UseMetamorphosis, HeatingTime, EraseTime, FastEraseTime, Pressure, EraseLength FROM SupportPrintParameters WHERE SupportCompanyCode=? AND SupportCode=? AND CoderFamily=? AND ((CashDeskCompanyCode=? AND CashDeskCode=?) OR CashDeskCode='') ORDER BY CashDeskCode DESC", RS, Support.CompanyCode, Support.Code, Family.Name, CashDesk.CompanyCode, CashDesk.Code) Then
                ' Flags are stored as numbers, and any non-zero value means True. If no row
                ' matches, the family defaults built above are kept.
                If Not RS.EOF Then Result = New PrintParameters(CInt(RS.rdoColumns("UseMetamorphosis").Value) <> 0, CInt(RS.rdoColumns("HeatingTime").Value), CInt(RS.rdoColumns("EraseTime").Value), CInt(RS.rdoColumns("FastEraseTime").Value), CInt(RS.rdoColumns("Pressure").Value), CInt(RS.rdoColumns("EraseLength").Value))
                ' The result set is closed because the same RS variable receives the second query.
                RS.Close()
            End If
            ' This query runs whether or not a parameters row was found, so a result made of
            ' defaults can still be marked thermo-rewrite. The support's type is reached through
            ' its SupportType_CompanyCode and SupportType_Code.
            If MDB.ExecuteQueryWithResultNoNbr("SELECT t.ThermoRewrite FROM Support s JOIN SupportType t ON t.CompanyCode=s.SupportType_CompanyCode AND t.Code=s.SupportType_Code WHERE s.CompanyCode=? AND s.Code=?", RS, Support.CompanyCode, Support.Code) Then
                ' A support with no row, or no matching type, stays not thermo-rewrite.
                If Not RS.EOF Then Result.m_IsThermoRewrite = CInt(RS.rdoColumns("ThermoRewrite").Value) <> 0
                RS.Close()
            End If
        End Using
        Return Result
    End Function

    Public ReadOnly Property UseMetamorphosis() As Boolean
        Get
            Return m_UseMetamorphosis
        End Get
    End Property

    Public ReadOnly Property IsThermoRewrite() As Boolean
        Get
            Return m_IsThermoRewrite
        End Get
    End Property

    Public ReadOnly Property HeatingTime() As Integer
        Get
            Return m_HeatingTime
        End Get
    End Property

    Public ReadOnly Property EraseTime() As Integer
        Get
            Return m_EraseTime
        End Get
    End Property

    Public ReadOnly Property FastEraseTime() As Integer
        Get
            Return m_FastEraseTime
        End Get
    End Property

    Public ReadOnly Property Pressure() As Integer
        Get
            Return m_Pressure
        End Get
    End Property

    Public ReadOnly Property EraseLength() As Integer
        Get
            Return m_EraseLength
        End Get
    End Property

End Class

''' <summary>
''' A kind of coder (Name in the database) and the ranges of its strobe settings.
''' </summary>
Public Class CoderFamily

    ''' <summary>
    ''' Each CoderSetting is (default, min, max), given in the order print, fast print, erase, fast
    ''' erase. For example, Unlimited prints at 40 within 10 to 90.
    ''' </summary>
    Public Shared ReadOnly Coder370TX As New CoderFamily("370TX", New CoderSetting(50, 10, 90), New CoderSetting(30, 5, 60), New CoderSetting(60, 10, 90), New CoderSetting(25, 5, 60))
    Public Shared ReadOnly CoderUnlimited As New CoderFamily("Unlimited", New CoderSetting(40, 10, 90), New CoderSetting(25, 5, 60), New CoderSetting(60, 10, 90), New CoderSetting(30, 5, 60))

    Public ReadOnly Name As String
    ''' <summary>
    ''' Name must equal the CoderFamily column of SupportPrintParameters, because the query matches
    ''' on it.
    ''' </summary>
    Private ReadOnly m_PrintStrobe, m_FastPrintStrobe, m_EraseStrobe, m_FastEraseStrobe As CoderSetting

    ''' <summary>
    ''' The constructor is private, so the two shared fields above are the only families that exist.
    ''' </summary>
    Private Sub New(ByVal Name As String, ByVal PrintStrobe As CoderSetting, ByVal FastPrintStrobe As CoderSetting, ByVal EraseStrobe As CoderSetting, ByVal FastEraseStrobe As CoderSetting)
        Me.Name = Name
        m_PrintStrobe = PrintStrobe
        m_FastPrintStrobe = FastPrintStrobe
        m_EraseStrobe = EraseStrobe
        m_FastEraseStrobe = FastEraseStrobe
    End Sub

    Public ReadOnly Property PrintStrobe() As CoderSetting
        Get
            Return m_PrintStrobe
        End Get
    End Property

    Public ReadOnly Property FastPrintStrobe() As CoderSetting
        Get
            Return m_FastPrintStrobe
        End Get
    End Property

    Public ReadOnly Property EraseStrobe() As CoderSetting
        Get
            Return m_EraseStrobe
        End Get
    End Property

    Public ReadOnly Property FastEraseStrobe() As CoderSetting
        Get
            Return m_FastEraseStrobe
        End Get
    End Property

End Class

''' <summary>
''' A coder setting: its default value and its range.
''' </summary>
Public Class CoderSetting

    ''' <summary>
    ''' Nothing in this class enforces MinValue &lt;= DefaultValue &lt;= MaxValue; the values are
    ''' stored as passed.
    ''' </summary>
    Public ReadOnly DefaultValue As Integer
    Public ReadOnly MinValue As Integer
    Public ReadOnly MaxValue As Integer

    Public Sub New(ByVal DefaultValue As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer)
        Me.DefaultValue = DefaultValue
        Me.MinValue = MinValue
        Me.MaxValue = MaxValue
    End Sub

End Class
