'----------------------------------------------------------------------------------------------
' The media supports of the companies (table Support of the general database) and their types
' (table SupportType), whose kind tells a rewritable thermal card (ThermoRewrite) from others.
'----------------------------------------------------------------------------------------------
Public Class GSupport
    Public Property CompanyCode As New GBString
    Public Property Code As New GBString
    Public Property SupportType_CompanyCode As New GBString
    Public Property SupportType_Code As New GBString
End Class

Public Class MediaKind
    Private ReadOnly mThermoRewrite As Boolean

    Friend Sub New(ByVal bThermoRewrite As Boolean)
        mThermoRewrite = bThermoRewrite
    End Sub

    Public ReadOnly Property IsThermoRewrite() As Boolean
        Get
            Return mThermoRewrite
        End Get
    End Property
End Class

Public Class GSupportType
    Private mKind As MediaKind

    Public ReadOnly Property Kind() As MediaKind
        Get
            Return mKind
        End Get
    End Property

    ' The type of that company and code; Nothing when there is none
    Public Shared Function Find(ByVal CompanyCode As String, ByVal Code As String) As GSupportType
        Dim RS As GMDBResultSet = Nothing
        If Not GDataProxy.Query("SELECT ThermoRewrite FROM SupportType WHERE CompanyCode=? AND Code=?", RS, CompanyCode, Code) Then Return Nothing
        Dim SupportType As New GSupportType
        SupportType.mKind = New MediaKind(CInt(RS.rdoColumns("ThermoRewrite").Value) <> 0)
        RS.Close()
        Return SupportType
    End Function
End Class

Public NotInheritable Class GDataProxy
    Private Sub New()
    End Sub

    ' Runs a query on the general database; False when it fails or finds no row
    Friend Shared Function Query(ByVal SQL As String, ByRef RS As GMDBResultSet, ByVal ParamArray Values() As Object) As Boolean
        Dim GD As GGData = (New GDGlobal).GD
        If Not GD.Init() OrElse Not GD.MDB.ExecuteQueryWithResultNoNbr(SQL, RS, Values) Then Return False
        If Not RS.EOF Then Return True
        RS.Close()
        Return False
    End Function

    ' The support of that code and company; Nothing when there is none
    Public Shared Function GetSupport(ByVal Code As GCodeAndCompany) As GSupport
        Dim RS As GMDBResultSet = Nothing
        If Not Query("SELECT SupportType_CompanyCode, SupportType_Code FROM Support WHERE CompanyCode=? AND Code=?", RS, Code.CompanyCode, Code.Code) Then Return Nothing
        Dim Support As New GSupport
        Support.CompanyCode.Value = Code.CompanyCode
        Support.Code.Value = Code.Code
        Support.SupportType_CompanyCode.Value = Convert.ToString(RS.rdoColumns("SupportType_CompanyCode").Value)
        Support.SupportType_Code.Value = Convert.ToString(RS.rdoColumns("SupportType_Code").Value)
        RS.Close()
        Return Support
    End Function
End Class
