'----------------------------------------------------------------------------------------------
' GCombo : a drop-down list filled from a query on an ODBC DSN. Once DSN, SQL, BoundColumn and
' ListField are all set, it shows the ListField column of each row; BoundText is the BoundColumn
' value of the selected row (setting it selects that row). The connection stays open until
' GConnectClose.
'----------------------------------------------------------------------------------------------
Public Class GCombo
    Inherits ComboBox
    Implements System.ComponentModel.ISupportInitialize

    Private mDSN As String
    Private mSQL As String
    Private mBoundColumn As String
    Private mListField As String
    ''' <summary>
    ''' Opened by the first Fill that has all four settings, then reused by every later Fill until
    ''' GConnectClose, so a DSN set after that does not open a new connection.
    ''' </summary>
    Private mMDB As GMDB
    ''' <summary>
    ''' BoundColumn values kept in step with Items: entry i belongs to list item i, because Fill
    ''' clears both together and adds to both for each row.
    ''' </summary>
    Private ReadOnly mBound As New List(Of String)

    Public Mask As String
    Public Tabul As Boolean
    Public TextProportion As Double
    Public UpperLower As Boolean
    Public VisibleText As Boolean

    Public Sub New()
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Public Property DSN() As String
        Get
            Return mDSN
        End Get
        Set(ByVal Value As String)
            mDSN = Value
            Fill()
        End Set
    End Property

    Public Property SQL() As String
        Get
            Return mSQL
        End Get
        Set(ByVal Value As String)
            mSQL = Value
            Fill()
        End Set
    End Property

    Public Property BoundColumn() As String
        Get
            Return mBoundColumn
        End Get
        Set(ByVal Value As String)
            mBoundColumn = Value
            Fill()
        End Set
    End Property

    Public Property ListField() As String
        Get
            Return mListField
        End Get
        Set(ByVal Value As String)
            mListField = Value
            Fill()
        End Set
    End Property

    Private Sub Fill()
        ' Each of the four setters calls Fill, so they may be set in any order: the list fills
        ' when the last one is set and refills on each later change of any of them.
        If String.IsNullOrEmpty(mDSN) OrElse String.IsNullOrEmpty(mSQL) OrElse String.IsNullOrEmpty(mBoundColumn) OrElse String.IsNullOrEmpty(mListField) Then Exit Sub
        Items.Clear()
        mBound.Clear()
        If mMDB Is Nothing Then
            mMDB = New GMDB
            If Not mMDB.Init(mDSN) Then
                ' Left Nothing so that the next Fill tries to connect again.
                mMDB = Nothing
                Exit Sub
            End If
        End If
        Dim RS As GMDBResultSet = Nothing
        ' When the query fails, the list stays empty because it was cleared above.
        If Not mMDB.ExecuteQueryWithResultNoNbr(mSQL, RS) Then Exit Sub
        Do Until RS.EOF
            Items.Add(Convert.ToString(RS.rdoColumns(mListField).Value))
            mBound.Add(Convert.ToString(RS.rdoColumns(mBoundColumn).Value))
            RS.MoveNext()
        Loop
    End Sub

    Public Property BoundText() As String
        Get
            If SelectedIndex < 0 Then Return ""
            Return mBound(SelectedIndex)
        End Get
        Set(ByVal Value As String)
            ' IndexOf gives -1 for a value that no row has, which clears the selection; when
            ' several rows share the value, the first of them is selected.
            SelectedIndex = mBound.IndexOf(Value)
        End Set
    End Property

    Public Property GEnabled() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set
    End Property

    Public Property FontSize() As Short
        Get
            Return CShort(Font.Size)
        End Get
        Set(ByVal Value As Short)
            ' The new font keeps the family but takes the regular style.
            Font = New System.Drawing.Font(Font.FontFamily, Value)
        End Set
    End Property

    Public Sub GConnectClose()
        If Not mMDB Is Nothing Then
            mMDB.Dispose()
            mMDB = Nothing
        End If
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
