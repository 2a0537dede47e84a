Partial Public Module GDeclaration
    ' Kind of database behind a DSN; GMDB.BaseType hands it to the GBDate SQL literals.
    Public Enum EDBJob
        EJOB_ACCESS = 0
        EJOB_SQL = 1
    End Enum
End Module

'----------------------------------------------------------------------------------------------
' GMDB : database session over an ODBC DSN (System.Data.Odbc)
'----------------------------------------------------------------------------------------------
Public Class GMDB
    Implements IDisposable

    Public Enum ERecord
        ERecordNone = 0
        ERecordFind = 1
    End Enum

    Private mConnection As OdbcConnection
    Private mTransaction As OdbcTransaction
    ''' <summary>
    ''' Stays EJOB_ACCESS until an Init succeeds; a failed Init leaves the earlier value in place.
    ''' </summary>
    Private mBaseType As EDBJob = EDBJob.EJOB_ACCESS

    Public ReadOnly Property BaseType() As EDBJob
        Get
            Return mBaseType
        End Get
    End Property

    ''' <summary>
    ''' Builds the ODBC connection string from the DSN and adds UID and PWD only when they are not
    ''' empty, so DSN "GData" with no user gives "DSN=GData". On any failure the connection is
    ''' dropped, the error goes to the framework's error object through SetError, and False is
    ''' returned.
    ''' </summary>
    Public Function Init(ByVal DSN As String, Optional ByVal Job As EDBJob = EDBJob.EJOB_ACCESS, Optional ByVal User As String = "", Optional ByVal Password As String = "", Optional ByVal bReadOnly As Boolean = False, Optional ByVal bExclusive As Boolean = False) As Boolean
        Dim Connect As String = "DSN=" & DSN
        If User <> "" Then Connect = Connect & ";UID=" & User
        If Password <> "" Then Connect = Connect & ";PWD=" & Password
        Try
            mConnection = New OdbcConnection(Connect)
            mConnection.Open()
            ' The base type is recorded only once the connection has opened.
            mBaseType = Job
            Return True
        Catch ex As Exception
            mConnection = Nothing
            SetError(ex, "Init", DSN)
            Return False
        End Try
    End Function

    Public Function BeginTransaction() As Boolean
        Try
            ' A second call while a transaction is open keeps the existing one, so nested begins
            ' share a single transaction and the first EndTransaction ends it.
            If mTransaction Is Nothing Then mTransaction = mConnection.BeginTransaction()
            Return True
        Catch ex As Exception
            SetError(ex, "BeginTransaction", "")
            Return False
        End Try
    End Function

    Public Function EndTransaction(ByVal bCommit As Boolean) As Boolean
        ' With no open transaction there is nothing to end, and that counts as success; Dispose
        ' relies on this.
        If mTransaction Is Nothing Then Return True
        Try
            If bCommit Then mTransaction.Commit() Else mTransaction.Rollback()
            Return True
        Catch ex As Exception
            SetError(ex, "EndTransaction", "")
            Return False
        Finally
            ' Cleared even when Commit or Rollback throws, so later commands run outside any
            ' transaction and the next BeginTransaction starts a new one.
            mTransaction = Nothing
        End Try
    End Function

    ' Values fill the ? markers of SQL in order.
    Public Function ExecuteQuery(ByVal SQL As String, ByVal ParamArray Values() As Object) As Boolean
        Try
            NewCommand(SQL, Values).ExecuteNonQuery()
            Return True
        Catch ex As Exception
            SetError(ex, "ExecuteQuery", SQL)
            Return False
        End Try
    End Function

    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef Result As GMDBResultSet, ByRef nbr As Integer) As Boolean
        If Not ExecuteQueryWithResultNoNbr(SQL, Result) Then Return False
        ' The count comes from the fully loaded table, so nbr is the exact number of rows.
        nbr = Result.RowCount
        Return True
    End Function

    ' Values fill the ? markers of SQL in order.
    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef Result As GMDBResultSet, ByVal ParamArray Values() As Object) As Boolean
        Try
            Dim Table As New DataTable
            Using Adapter As New OdbcDataAdapter(NewCommand(SQL, Values))
                ' Fill reads every row into memory at once, and the result set walks this
                ' disconnected table, not a live cursor.
                Adapter.Fill(Table)
            End Using
            Result = New GMDBResultSet(Table)
            Return True
        Catch ex As Exception
            SetError(ex, "ExecuteQueryWithResult", SQL)
            Return False
        End Try
    End Function

    ' Writes Data into Column of the rows of Table that WhereClause selects.
    Public Function UpdateBlob(ByVal Table As String, ByVal Column As String, ByVal WhereClause As String, ByVal Data() As Byte) As Boolean
        Try
            Dim Command As OdbcCommand = NewCommand("UPDATE " & Table & " SET " & Column & "=? " & WhereClause)
            ' The bytes go in as one VarBinary parameter sized to the array and fill the single ?
            ' marker; Data must not be Nothing, because its Length is read.
            Command.Parameters.Add("p1", OdbcType.VarBinary, Data.Length).Value = Data
            Command.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            SetError(ex, "UpdateBlob", Table & "." & Column)
            Return False
        End Try
    End Function

    Private Function NewCommand(ByVal SQL As String, ByVal ParamArray Values() As Object) As OdbcCommand
        Dim Command As New OdbcCommand(SQL, mConnection)
        Command.Transaction = mTransaction
        For Each Value As Object In Values
            ' ODBC binds parameters by position, not by name, so the names p0, p1 only have to be
            ' distinct and Values must follow the order of the ? markers.
            Command.Parameters.AddWithValue("p" & Command.Parameters.Count, Value)
        Next
        Return Command
    End Function

    Private Sub SetError(ByVal ex As Exception, ByVal Method As String, ByVal Info As String)
        Dim Number As Integer = 0
        ' Reports the native error number of the first ODBC error; any other exception reports 0.
        If TypeOf ex Is OdbcException AndAlso CType(ex, OdbcException).Errors.Count > 0 Then Number = CType(ex, OdbcException).Errors(0).NativeError
        Call (New GBGlobal).GB.Error.InitWithString("Database error", EErrorLevel.Error, "GMDB", Method, Info, ex.Message, Number)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rolls back any open transaction before closing, so uncommitted work is discarded.
        EndTransaction(False)
        If Not mConnection Is Nothing Then
            mConnection.Close()
            mConnection = Nothing
        End If
    End Sub
End Class
