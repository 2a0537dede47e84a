'----------------------------------------------------------------------------------------------
' GAGlobal / GGAccount : the accounting data of a company (cash states, sale and payment
' operations), read from <GPath>\DB\GAccount<company code>.mdb through the DSN "GAccount".
'----------------------------------------------------------------------------------------------
Public Class GAGlobal
    Private Shared mGA As New GGAccount

    Public ReadOnly Property GA() As GGAccount
        Get
            Return mGA
        End Get
    End Property
End Class

Public Class GGAccount

    Public Const DSN_GACCOUNT As String = "GAccount"

    Private MDB As GMDB

    ''' <summary>
    ''' Opens the accounting database of the company; False when the company has none.
    ''' </summary>
    Public Function Init(ByVal CompanyCode As GBString) As Boolean
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim FileName As String = GB.ConcatDirectoryFile(GB.GPath, "DB\GAccount" & CompanyCode.Value & ".mdb")
        If Not IO.File.Exists(FileName) Then
            GB.Error.InitWithString("No accounting database for the company", GDeclaration.EErrorLevel.Error, "GGAccount", "Init", FileName, "", 0)
            Return False
        End If
        Dim Dsn As New GDsn
        Dsn.InitAccess(DSN_GACCOUNT, FileName)
        If Not Dsn.Save(False) Then Return False
        If Not MDB Is Nothing Then MDB.Dispose()
        MDB = New GMDB
        Return MDB.Init(DSN_GACCOUNT)
    End Function

    Public ReadOnly Property BaseType() As GDeclaration.EDBJob
        Get
            Return MDB.BaseType
        End Get
    End Property

    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef Result As GMDBResultSet, ByRef nbr As Integer) As Boolean
        Return MDB.ExecuteQueryWithResult(SQL, Result, nbr)
    End Function
End Class
