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

    Friend MDB As GMDB
    Private mCompanyCode As New GBString

    ' Opens the general database and loads the installation's company
    Public Function Init() As Boolean
        If Not MDB Is Nothing Then Return True
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Dsn As New GDsn
        Dsn.InitAccess(DSN_GDATA, GB.GPath & "\DB\GData.mdb")
        If Not Dsn.Save(False) Then Return False

        MDB = New GMDB
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.Init(DSN_GDATA) OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode FROM GDConfig", RS) Then
            MDB = Nothing
            Return False
        End If
        If Not RS.EOF Then mCompanyCode.Value = Convert.ToString(RS.rdoColumns("CompanyCode").Value)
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

    Public ReadOnly Property GSharedPath() As String
        Get
            Return (New GBGlobal).GB.GSharedPath
        End Get
    End Property
End Class
