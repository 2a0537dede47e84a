'----------------------------------------------------------------------------------------------
' Stand-in for the ComponentOne True DBGrid (C1.Win.C1TrueDBGrid), a third-party grid that cannot
' be had here: the members the contract window calls, over a DataGridView. Its columns come from
' PropBag (<Grid><Column Caption="..." Locked="True"/>...</Grid>); a DataTable set as DataSource
' fills them column by column; a column shows its values as text, check boxes, or a drop-down of
' its value items. A change made in a cell raises AfterColUpdate.
'----------------------------------------------------------------------------------------------
Public Enum PresentationEnum
    Normal
    CheckBox
    ComboBox
End Enum

Public Enum AlignHorzEnum
    General
    Near
    Center
    Far
End Enum

Public Class C1TrueDBGrid
    Inherits Control
    Implements System.ComponentModel.ISupportInitialize

    Friend ReadOnly Grid As New DataGridView
    Private ReadOnly m_Columns As New C1DataColumnCollection
    Private ReadOnly m_Split As New Split(Me)
    Private m_PropBag As String = ""
    Private m_DataSource As Object
    Private m_Updating As Boolean

    Public Property CaptionHeight As Integer
    ' The last visible column takes the width left
    Public Property ExtendRightColumn As Boolean
    Public Property GroupByCaption As String = ""
    Public ReadOnly Property Images As New List(Of Image)
    Public ReadOnly Property PreviewInfo As New PreviewInfo
    Public ReadOnly Property PrintInfo As New PrintInfo

    Public Event AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs)

    Public Sub New()
        Grid.Dock = DockStyle.Fill
        Grid.AutoGenerateColumns = False
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = False
        Grid.RowHeadersWidth = 24
        Controls.Add(Grid)
        AddHandler Grid.CellValueChanged, AddressOf Grid_CellValueChanged
        AddHandler Grid.CellFormatting, AddressOf Grid_CellFormatting
        AddHandler Grid.Resize, Sub() ExtendRight()
    End Sub

    Public ReadOnly Property Columns() As C1DataColumnCollection
        Get
            Return m_Columns
        End Get
    End Property

    ''' <summary>
    ''' Any Index gives the one split in this stub; in C1 True DBGrid, Splits holds one split for
    ''' each split of the grid.
    ''' </summary>
    Public ReadOnly Property Splits(ByVal Index As Integer) As Split
        Get
            Return m_Split
        End Get
    End Property

    ' Rows are at least as high as a line of the grid's font
    Public Property RowHeight As Integer

    ''' <summary>
    ''' The design-time columns: one Column element each, with its Caption and whether it is
    ''' Locked (read-only).
    ''' </summary>
    Public Property PropBag() As String
        Get
            Return m_PropBag
        End Get
        Set(ByVal Value As String)
            m_PropBag = Value
            Grid.Columns.Clear()
            m_Columns.Clear()
            Dim Doc As New System.Xml.XmlDocument
            Doc.LoadXml(Value)
            For Each Node As System.Xml.XmlElement In Doc.SelectNodes("/Grid/Column")
                Dim Column As New C1DataColumn(Me, New DataGridViewTextBoxColumn)
                Column.GridColumn.HeaderText = Node.GetAttribute("Caption")
                Column.GridColumn.ReadOnly = (Node.GetAttribute("Locked") = "True")
                m_Columns.Add(Column)
                Grid.Columns.Add(Column.GridColumn)
            Next
        End Set
    End Property

    ''' <summary>
    ''' A DataTable: grid column i shows table column i.
    ''' </summary>
    Public Property DataSource() As Object
        Get
            Return m_DataSource
        End Get
        Set(ByVal Value As Object)
            m_DataSource = Value
            Dim Table As DataTable = TryCast(Value, DataTable)
            For i As Integer = 0 To m_Columns.Count - 1
                ' In this stub, columns bind to the table by position; in C1 True DBGrid, each
                ' column binds by its DataField name.
                m_Columns(i).GridColumn.DataPropertyName = If(Table IsNot Nothing AndAlso i < Table.Columns.Count, Table.Columns(i).ColumnName, "")
            Next
            ' In this stub, RowHeight takes effect only here, when DataSource is set; C1 True
            ' DBGrid applies it as soon as it is set.
            Grid.RowTemplate.Height = Math.Max(RowHeight, Grid.Font.Height + 6)
            Grid.DataSource = Value
        End Set
    End Property

    ' The current row
    Public ReadOnly Property Bookmark() As Integer
        Get
            Return If(Grid.CurrentCell Is Nothing, -1, Grid.CurrentCell.RowIndex)
        End Get
    End Property

    Public Overrides Sub Refresh()
        Grid.Refresh()
        MyBase.Refresh()
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub

    ' Puts Replacement in the place of the grid column of Column
    Friend Sub ReplaceColumn(ByVal Column As C1DataColumn, ByVal Replacement As DataGridViewColumn)
        Dim Old As DataGridViewColumn = Column.GridColumn
        Replacement.HeaderText = Old.HeaderText
        Replacement.ReadOnly = Old.ReadOnly
        Replacement.Width = Old.Width
        Replacement.Visible = Old.Visible
        Replacement.DataPropertyName = Old.DataPropertyName
        Replacement.DefaultCellStyle = Old.DefaultCellStyle
        Dim Index As Integer = Old.Index
        Grid.Columns.RemoveAt(Index)
        Grid.Columns.Insert(Index, Replacement)
        Column.GridColumn = Replacement
    End Sub

    Friend Sub ExtendRight()
        Dim Last As DataGridViewColumn = Nothing
        Dim Width As Integer = Grid.ClientSize.Width - Grid.RowHeadersWidth - 20
        For Each Column As DataGridViewColumn In Grid.Columns
            If Column.Visible Then
                If Last IsNot Nothing Then Width -= Last.Width
                Last = Column
            End If
        Next
        If ExtendRightColumn AndAlso Last IsNot Nothing Then Last.Width = Math.Max(Width, Last.MinimumWidth)
    End Sub

    Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If m_Updating OrElse e.RowIndex < 0 OrElse e.RowIndex <> Bookmark Then Exit Sub
        m_Updating = True
        Try
            RaiseEvent AfterColUpdate(Me, New ColEventArgs(e.ColumnIndex))
        Finally
            m_Updating = False
        End Try
    End Sub

    ' A translated column shows the display value of the value item of its value
    Private Sub Grid_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        Dim Items As ValueItems = m_Columns(e.ColumnIndex).ValueItems
        If Not Items.Translate Then Exit Sub
        For Each Item As ValueItem In Items.Values
            If Object.Equals(Item.Value, e.Value) Then
                e.Value = Item.DisplayValue
                e.FormattingApplied = True
            End If
        Next
    End Sub

End Class

Public Class ColEventArgs
    Inherits EventArgs

    Public ReadOnly Property ColIndex As Integer

    Public Sub New(ByVal ColIndex As Integer)
        Me.ColIndex = ColIndex
    End Sub
End Class

Public Class C1DataColumnCollection
    Inherits List(Of C1DataColumn)

    Public Shadows ReadOnly Property Item(ByVal Index As Integer) As C1DataColumn
        Get
            Return MyBase.Item(Index)
        End Get
    End Property
End Class

Public Class C1DataColumn

    Friend GridColumn As DataGridViewColumn
    Private ReadOnly m_Owner As C1TrueDBGrid
    Private ReadOnly m_ValueItems As ValueItems

    Friend Sub New(ByVal Owner As C1TrueDBGrid, ByVal Column As DataGridViewColumn)
        m_Owner = Owner
        GridColumn = Column
        m_ValueItems = New ValueItems(Me)
    End Sub

    Friend ReadOnly Property Owner() As C1TrueDBGrid
        Get
            Return m_Owner
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return GridColumn.HeaderText
        End Get
        Set(ByVal Value As String)
            GridColumn.HeaderText = Value
        End Set
    End Property

    ' The value of this column in the current row
    Public ReadOnly Property Value() As Object
        Get
            Dim Cell As DataGridViewCell = m_Owner.Grid.CurrentCell
            If Cell Is Nothing Then Return DBNull.Value
            Return m_Owner.Grid.Rows(Cell.RowIndex).Cells(GridColumn.Index).Value
        End Get
    End Property

    Public ReadOnly Property ValueItems() As ValueItems
        Get
            Return m_ValueItems
        End Get
    End Property
End Class

''' <summary>
''' How a column shows its values: as they are, as check boxes, or chosen from a drop-down of its
''' value items, showing their display values (Translate).
''' </summary>
Public Class ValueItems

    Private ReadOnly m_Column As C1DataColumn
    Private m_Presentation As PresentationEnum

    Public ReadOnly Property Values As New List(Of ValueItem)
    Public Property Translate As Boolean
    ''' <summary>
    ''' Kept but not used here, since the drop-down lists every value item; C1 True DBGrid shows at
    ''' most this many items before it scrolls.
    ''' </summary>
    Public Property MaxComboItems As Integer = 8

    Friend Sub New(ByVal Column As C1DataColumn)
        m_Column = Column
    End Sub

    Public Property Presentation() As PresentationEnum
        Get
            Return m_Presentation
        End Get
        Set(ByVal Value As PresentationEnum)
            m_Presentation = Value
            Select Case Value
                Case PresentationEnum.CheckBox
                    m_Column.Owner.ReplaceColumn(m_Column, New DataGridViewTextBoxColumn With {.CellTemplate = New CheckBoxCell})
                Case PresentationEnum.ComboBox
                    m_Column.Owner.ReplaceColumn(m_Column, New DataGridViewTextBoxColumn With {.CellTemplate = New ComboBoxCell})
            End Select
            ' In this stub, every Presentation, Normal included, makes the column read-only, so
            ' its cells change only through the clicks of CheckBoxCell and ComboBoxCell; C1 True
            ' DBGrid leaves the column editable.
            m_Column.GridColumn.ReadOnly = True
        End Set
    End Property
End Class

' A check box over a number (as read from a database): other than 0 is checked; a click sets 1
' or 0
Friend Class CheckBoxCell
    Inherits DataGridViewTextBoxCell

    Private Shared Function IsChecked(ByVal Value As Object) As Boolean
        Return Not (Value Is Nothing OrElse IsDBNull(Value)) AndAlso CBool(Value)
    End Function

    Protected Overrides Sub Paint(ByVal Graphics As Graphics, ByVal ClipBounds As Rectangle, ByVal CellBounds As Rectangle, ByVal RowIndex As Integer, ByVal ElementState As DataGridViewElementStates, ByVal Value As Object, ByVal FormattedValue As Object, ByVal ErrorText As String, ByVal CellStyle As DataGridViewCellStyle, ByVal AdvancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal PaintParts As DataGridViewPaintParts)
        MyBase.Paint(Graphics, ClipBounds, CellBounds, RowIndex, ElementState, Value, "", ErrorText, CellStyle, AdvancedBorderStyle, PaintParts)
        Dim Box As New Rectangle(CellBounds.X + (CellBounds.Width - 13) \ 2, CellBounds.Y + (CellBounds.Height - 13) \ 2, 13, 13)
        ControlPaint.DrawCheckBox(Graphics, Box, If(IsChecked(Value), ButtonState.Checked, ButtonState.Normal))
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        Value = If(IsChecked(Value), 0, 1)
    End Sub
End Class

' A drop-down of the value items of its column: a click lists their display values, the one
' chosen sets the cell's value
Friend Class ComboBoxCell
    Inherits DataGridViewTextBoxCell

    Protected Overrides Sub Paint(ByVal Graphics As Graphics, ByVal ClipBounds As Rectangle, ByVal CellBounds As Rectangle, ByVal RowIndex As Integer, ByVal ElementState As DataGridViewElementStates, ByVal Value As Object, ByVal FormattedValue As Object, ByVal ErrorText As String, ByVal CellStyle As DataGridViewCellStyle, ByVal AdvancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal PaintParts As DataGridViewPaintParts)
        MyBase.Paint(Graphics, ClipBounds, CellBounds, RowIndex, ElementState, Value, FormattedValue, ErrorText, CellStyle, AdvancedBorderStyle, PaintParts)
        ControlPaint.DrawComboButton(Graphics, New Rectangle(CellBounds.Right - 18, CellBounds.Y + 1, 17, CellBounds.Height - 3), ButtonState.Normal)
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        Dim Items As ValueItems = CType(DataGridView.Parent, C1TrueDBGrid).Columns(ColumnIndex).ValueItems
        Dim Menu As New ContextMenuStrip
        For Each Item As ValueItem In Items.Values
            Dim Choice As ValueItem = Item
            Menu.Items.Add(CStr(If(Items.Translate, Item.DisplayValue, Item.Value)), Nothing, Sub() Value = Choice.Value)
        Next
        Dim Bounds As Rectangle = DataGridView.GetCellDisplayRectangle(ColumnIndex, RowIndex, False)
        Menu.Show(DataGridView, New Point(Bounds.Left, Bounds.Bottom))
    End Sub
End Class

Public Class ValueItem
    Public Property Value As Object
    Public Property DisplayValue As Object
End Class

Public Class Split

    Private ReadOnly m_Owner As C1TrueDBGrid

    Friend Sub New(ByVal Owner As C1TrueDBGrid)
        m_Owner = Owner
    End Sub

    Public ReadOnly Property DisplayColumns() As C1DisplayColumnCollection
        Get
            Return New C1DisplayColumnCollection(m_Owner)
        End Get
    End Property
End Class

Public Class C1DisplayColumnCollection

    Private ReadOnly m_Owner As C1TrueDBGrid

    Friend Sub New(ByVal Owner As C1TrueDBGrid)
        m_Owner = Owner
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As C1DisplayColumn
        Get
            Return New C1DisplayColumn(m_Owner.Columns(Index))
        End Get
    End Property
End Class

''' <summary>
''' How a column is laid out: width, visibility and alignment.
''' </summary>
Public Class C1DisplayColumn

    Private ReadOnly m_Column As C1DataColumn

    Friend Sub New(ByVal Column As C1DataColumn)
        m_Column = Column
    End Sub

    Public Property Width() As Integer
        Get
            Return m_Column.GridColumn.Width
        End Get
        Set(ByVal Value As Integer)
            m_Column.GridColumn.Width = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_Column.GridColumn.Visible
        End Get
        Set(ByVal Value As Boolean)
            m_Column.GridColumn.Visible = Value
            m_Column.Owner.ExtendRight()
        End Set
    End Property

    Public ReadOnly Property Style() As Style
        Get
            Return New Style(m_Column.GridColumn.DefaultCellStyle)
        End Get
    End Property
End Class

Public Class Style

    Private ReadOnly m_Style As DataGridViewCellStyle

    Friend Sub New(ByVal CellStyle As DataGridViewCellStyle)
        m_Style = CellStyle
    End Sub

    Public WriteOnly Property HorizontalAlignment() As AlignHorzEnum
        Set(ByVal Value As AlignHorzEnum)
            Select Case Value
                Case AlignHorzEnum.Center : m_Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case AlignHorzEnum.Far : m_Style.Alignment = DataGridViewContentAlignment.MiddleRight
                ' In this stub, General aligns left, as Near does; in C1 True DBGrid, General
                ' aligns text left and numbers right.
                Case Else : m_Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            End Select
        End Set
    End Property
End Class

' Print preview window settings (kept, no preview here)
Public Class PreviewInfo
    Public Property Location As Point
    Public Property Size As Size
    Public Property ZoomFactor As Double
End Class

' Page settings for printing the grid (kept, no printing here)
Public Class PrintInfo
    Public Property PageSettings As System.Drawing.Printing.PageSettings
End Class
