' Stand-in for the Infragistics WinForms controls: the grid (Infragistics.Win.UltraWinGrid), shown as
' one DataGridView per band; each band fills its grid from the DataTable and writes edits back itself.
Namespace Infragistics.Win.UltraWinGrid

    Public Enum AllowAddNew
        [Default]
        Yes
        FixedAddRowOnTop
    End Enum

    Public Enum ColumnStyle
        [Default]
        DropDownValidate
    End Enum

    Public Enum PropertyCategories
        All
    End Enum

    Public Enum UltraGridAction
        ExpandAllRows
    End Enum

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Private Const BandGap As Integer = 4
        Private _DataSource As Object
        Private _Expanded As Boolean
        Private _ActiveView As DataGridView

        Public ReadOnly Property DisplayLayout As UltraGridLayout

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
        End Sub

        ' A DataTable: band 0 shows it, and each band's first child relation gives the next band.
        ' Column widths are kept when a new table is set, and the focus, if a band grid had it.
        Public Property DataSource As Object
            Get
                Return _DataSource
            End Get
            Set(ByVal value As Object)
                Dim Widths As Dictionary(Of String, Integer) = DisplayLayout.GetWidths()
                Dim HadFocus As Boolean = ContainsFocus
                For Each Band As UltraGridBand In DisplayLayout.BandList
                    Band.Detach()
                Next
                DisplayLayout.BandList.Clear()
                _DataSource = value
                _Expanded = False
                _ActiveView = Nothing
                Dim Table As DataTable = TryCast(value, DataTable)
                Dim Parent As UltraGridBand = Nothing
                Dim Relation As DataRelation = Nothing
                Do While Table IsNot Nothing
                    Dim Band As New UltraGridBand(Table, Parent, Relation, DisplayLayout.Override)
                    AddHandler Band.View.Enter, AddressOf ViewEnter
                    AddHandler Band.View.MouseDownDone, AddressOf ViewMouseDown
                    DisplayLayout.BandList.Add(Band)
                    Controls.Add(Band.View)
                    If Table.ChildRelations.Count = 0 Then Exit Do
                    Relation = Table.ChildRelations(0)
                    If DisplayLayout.BandList.Exists(Function(B As UltraGridBand) B.Table Is Relation.ChildTable) Then Exit Do
                    Table = Relation.ChildTable
                    Parent = Band
                Loop
                DisplayLayout.SetWidths(Widths)
                PerformLayout()
                If HadFocus AndAlso DisplayLayout.BandList.Count > 0 Then DisplayLayout.BandList(0).View.Focus()
            End Set
        End Property

        ' The current row of the band grid that last had focus (band 0 before any had).
        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                Dim View As DataGridView = _ActiveView
                If View Is Nothing AndAlso DisplayLayout.BandList.Count > 0 Then View = DisplayLayout.BandList(0).View
                If View Is Nothing OrElse View.CurrentRow Is Nothing Then Return Nothing
                Return New UltraGridRow(View.CurrentRow)
            End Get
        End Property

        ' The selected band-0 rows in display order; the empty add row is never among them.
        Public ReadOnly Property Selected As Selected
            Get
                Dim Rows As New List(Of DataGridViewRow)
                If DisplayLayout.BandList.Count > 0 Then
                    For Each Row As DataGridViewRow In DisplayLayout.BandList(0).View.SelectedRows
                        If Not Row.IsNewRow Then Rows.Add(Row)
                    Next
                End If
                Rows.Sort(Function(A As DataGridViewRow, B As DataGridViewRow) A.Index.CompareTo(B.Index))
                Return New Selected(Rows.ConvertAll(Function(Row As DataGridViewRow) New UltraGridRow(Row)))
            End Get
        End Property

        ' Commits the cell being edited and the current row of every band to the data.
        Public Sub UpdateData()
            For Each Band As UltraGridBand In DisplayLayout.BandList
                Band.View.EndEdit()
                If Band.View.CurrentRow IsNot Nothing Then Band.Commit(Band.View.CurrentRow)
            Next
        End Sub

        Public Sub PerformAction(ByVal Action As UltraGridAction)
            If Action = UltraGridAction.ExpandAllRows Then
                _Expanded = True
                PerformLayout()
            End If
        End Sub

        ' Stacks the shown band grids top to bottom in equal parts; child bands show once expanded.
        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim Bands As List(Of UltraGridBand) = DisplayLayout.BandList
            Dim Shown As Integer = If(_Expanded, Bands.Count, Math.Min(1, Bands.Count))
            Dim Top As Integer = 0
            For i As Integer = 0 To Bands.Count - 1
                Bands(i).View.Visible = i < Shown
                If i < Shown Then
                    Dim Height As Integer = (ClientSize.Height - Top - BandGap * (Shown - 1 - i)) \ (Shown - i)
                    Bands(i).View.SetBounds(0, Top, ClientSize.Width, Math.Max(0, Height))
                    Top += Height + BandGap
                End If
            Next
        End Sub

        Private Sub ViewEnter(ByVal sender As Object, ByVal e As EventArgs)
            _ActiveView = DirectCast(sender, DataGridView)
        End Sub

        ' Raises this grid's MouseDown in its own coordinates, once the band grid made the clicked row current.
        Private Sub ViewMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim View As DataGridView = DirectCast(sender, DataGridView)
            _ActiveView = View
            OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, e.X + View.Left, e.Y + View.Top, e.Delta))
        End Sub

        ' Offers a key to the window's key preview (through the containers above the grid).
        Friend Function PreviewKey(ByRef m As Message) As Boolean
            Return ProcessKeyPreview(m)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub
    End Class

    ' A band's grid; it reports a mouse press once the clicked row is the current row (a click on a
    ' row selector makes that row current too, keeping the selection).
    Friend Class BandView
        Inherits DataGridView

        Friend Band As UltraGridBand
        Friend Event MouseDownDone As MouseEventHandler

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim Hit As HitTestInfo = HitTest(e.X, e.Y)
            If Hit.Type = DataGridViewHitTestType.RowHeader AndAlso Hit.RowIndex <> CurrentCellAddress.Y AndAlso ColumnCount > 0 Then
                SetCurrentCellAddressCore(Math.Max(CurrentCellAddress.X, 0), Hit.RowIndex, True, False, False)
            End If
            RaiseEvent MouseDownDone(Me, e)
        End Sub

        ' A key pressed in a cell editor reaches the window's key preview first, as in the grid's own
        ' editor (a DataGridView keeps it from the window while a cell is edited).
        Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
            If (m.Msg = &H100 OrElse m.Msg = &H104) AndAlso IsCurrentCellInEditMode AndAlso DirectCast(Parent, UltraGrid).PreviewKey(m) Then Return True
            Return MyBase.ProcessKeyPreview(m)
        End Function

        ' Escape ends the edit and leaves the keyboard with the grid (Mono's editor takes it away with it).
        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            Dim Done As Boolean = MyBase.ProcessDataGridViewKey(e)
            If e.KeyCode = Keys.Escape AndAlso Not Focused Then Focus()
            Return Done
        End Function
    End Class

    Public Class UltraGridLayout
        Private ReadOnly _Grid As UltraGrid
        Friend ReadOnly BandList As New List(Of UltraGridBand)

        Public ReadOnly Property Bands As ReadOnlyCollection(Of UltraGridBand)
        Public ReadOnly Property Override As UltraGridOverride
        Public ReadOnly Property ValueLists As New ValueListsCollection

        Friend Sub New(ByVal Grid As UltraGrid)
            _Grid = Grid
            Bands = BandList.AsReadOnly()
            Override = New UltraGridOverride(Me)
        End Sub

        ' The band-0 rows of the data (the add row is not one of them).
        Public ReadOnly Property Rows As ReadOnlyCollection(Of UltraGridRow)
            Get
                Dim Result As New List(Of UltraGridRow)
                If BandList.Count > 0 Then
                    For Each Row As DataGridViewRow In BandList(0).View.Rows
                        If TypeOf Row.Tag Is DataRow Then Result.Add(New UltraGridRow(Row))
                    Next
                End If
                Return Result.AsReadOnly()
            End Get
        End Property

        ' The element of the whole grid, in the grid's client coordinates.
        Public ReadOnly Property UIElement As UIElement
            Get
                Return New GridUIElement(_Grid.ClientRectangle, BandList)
            End Get
        End Property

        ' The layout file keeps each band's column widths by column key (PropertyCategories.All is all there is).
        Public Sub SaveAsXml(ByVal File As String, ByVal Categories As PropertyCategories)
            Dim Doc As New XmlDocument
            Dim Root As XmlElement = AddElement(Doc, "GridLayout")
            For i As Integer = 0 To BandList.Count - 1
                For Each Column As DataGridViewColumn In BandList(i).View.Columns
                    AddElement(Root, "Column", "Band", i, "Key", Column.Name, "Width", Column.Width)
                Next
            Next
            Doc.Save(File)
        End Sub

        Public Sub LoadFromXml(ByVal File As String, ByVal Categories As PropertyCategories)
            Dim Doc As New XmlDocument
            Doc.Load(File)
            Dim Widths As New Dictionary(Of String, Integer)
            For Each Element As XmlElement In Doc.SelectNodes("/GridLayout/Column")
                Widths(Element.GetAttribute("Band") & "|" & Element.GetAttribute("Key")) = IntAttribute(Element, "Width")
            Next
            SetWidths(Widths)
        End Sub

        ' Column widths keyed "band index|column key".
        Friend Function GetWidths() As Dictionary(Of String, Integer)
            Dim Widths As New Dictionary(Of String, Integer)
            For i As Integer = 0 To BandList.Count - 1
                For Each Column As DataGridViewColumn In BandList(i).View.Columns
                    Widths(i & "|" & Column.Name) = Column.Width
                Next
            Next
            Return Widths
        End Function

        Friend Sub SetWidths(ByVal Widths As Dictionary(Of String, Integer))
            For i As Integer = 0 To BandList.Count - 1
                For Each Column As DataGridViewColumn In BandList(i).View.Columns
                    Dim Width As Integer
                    If Widths.TryGetValue(i & "|" & Column.Name, Width) Then Column.Width = Math.Max(Width, Column.MinimumWidth)
                Next
            Next
        End Sub
    End Class

    Public Class UltraGridOverride
        Private ReadOnly _Layout As UltraGridLayout
        Private _AllowAddNew As AllowAddNew = AllowAddNew.Default

        Friend Sub New(ByVal Layout As UltraGridLayout)
            _Layout = Layout
        End Sub

        ' Yes and FixedAddRowOnTop both give every band an add row (DataGridView keeps it at the bottom).
        Public Property AllowAddNew As AllowAddNew
            Get
                Return _AllowAddNew
            End Get
            Set(ByVal value As AllowAddNew)
                _AllowAddNew = value
                For Each Band As UltraGridBand In _Layout.BandList
                    Band.Fill()
                Next
            End Set
        End Property

        Friend ReadOnly Property AddsRows As Boolean
            Get
                Return _AllowAddNew = AllowAddNew.Yes OrElse _AllowAddNew = AllowAddNew.FixedAddRowOnTop
            End Get
        End Property
    End Class

    ' A band: its grid shows the table's rows (band 0) or the children of the parent band's current
    ' row. Edits go into the DataRow at once (as proposed values) and are committed when the row is
    ' left; a typed add row becomes a new DataRow then. Changes made to the table elsewhere refill it.
    Public Class UltraGridBand
        Friend ReadOnly Table As DataTable
        Friend ReadOnly View As New BandView
        Private ReadOnly _Parent As UltraGridBand
        Private ReadOnly _Relation As DataRelation
        Private ReadOnly _Override As UltraGridOverride
        Private _ParentRow As DataRow
        Private _LastRow As DataGridViewRow
        Private _Busy As Boolean

        Public ReadOnly Property Columns As New ColumnsCollection
        Friend Event CurrentRowChanged As EventHandler

        Friend Sub New(ByVal Table As DataTable, ByVal Parent As UltraGridBand, ByVal Relation As DataRelation, ByVal Override As UltraGridOverride)
            Me.Table = Table
            _Parent = Parent
            _Relation = Relation
            _Override = Override
            View.Band = Me
            View.AllowUserToDeleteRows = False
            ' A context of its own from the start: a later first look-up (a pick-list cell asks for it)
            ' would otherwise rebind the grid and reset its current cell in the middle of an edit.
            View.BindingContext = New BindingContext
            For Each Column As DataColumn In Table.Columns
                View.Columns.Add(New DataGridViewTextBoxColumn With {.Name = Column.ColumnName, .HeaderText = Column.Caption, .ValueType = Column.DataType})
                Columns.Add(New UltraGridColumn(Me, Column.ColumnName))
            Next
            AddHandler View.DataError, AddressOf ViewDataError
            AddHandler View.CellValueChanged, AddressOf ViewCellValueChanged
            AddHandler View.CurrentCellChanged, AddressOf ViewCurrentCellChanged
            AddHandler Table.RowChanged, AddressOf TableChanged
            AddHandler Table.RowDeleted, AddressOf TableChanged
            AddHandler Table.TableCleared, AddressOf TableChanged
            If Parent IsNot Nothing Then
                AddHandler Parent.CurrentRowChanged, AddressOf ParentCurrentRowChanged
                _ParentRow = Parent.CurrentDataRow()
            End If
            Fill()
        End Sub

        Friend Sub Detach()
            RemoveHandler Table.RowChanged, AddressOf TableChanged
            RemoveHandler Table.RowDeleted, AddressOf TableChanged
            RemoveHandler Table.TableCleared, AddressOf TableChanged
            View.Dispose()
        End Sub

        Friend Function CurrentDataRow() As DataRow
            If View.CurrentRow Is Nothing Then Return Nothing
            Return TryCast(View.CurrentRow.Tag, DataRow)
        End Function

        ' The rows this band shows (deleted rows are left out).
        Private Function DataRows() As List(Of DataRow)
            Dim Result As New List(Of DataRow)
            Dim Source As IEnumerable = Table.Rows
            If _Parent IsNot Nothing Then
                If _ParentRow Is Nothing OrElse _ParentRow.RowState = DataRowState.Deleted OrElse _ParentRow.RowState = DataRowState.Detached Then Return Result
                Source = _ParentRow.GetChildRows(_Relation)
            End If
            For Each Row As DataRow In Source
                If Row.RowState <> DataRowState.Deleted Then Result.Add(Row)
            Next
            Return Result
        End Function

        ' Shows the rows again, keeping the current cell where it was (or on the first row).
        Friend Sub Fill()
            View.EndEdit()
            _Busy = True
            Try
                Dim Address As Point = View.CurrentCellAddress
                View.CurrentCell = Nothing
                View.Rows.Clear()
                Dim Rows As List(Of DataRow) = DataRows()
                For Each Row As DataRow In Rows
                    View.Rows(View.Rows.Add(Row.ItemArray)).Tag = Row
                Next
                ' A child band adds rows only below a parent row.
                View.AllowUserToAddRows = _Override.AddsRows AndAlso (_Parent Is Nothing OrElse _ParentRow IsNot Nothing)
                If Rows.Count > 0 AndAlso View.Columns.Count > 0 Then
                    View.CurrentCell = View.Rows(Math.Min(Math.Max(Address.Y, 0), Rows.Count - 1)).Cells(Math.Max(Address.X, 0))
                End If
                _LastRow = View.CurrentRow
            Finally
                _Busy = False
            End Try
            RaiseEvent CurrentRowChanged(Me, EventArgs.Empty)
        End Sub

        ' Writes a row's edits to its DataRow, or turns a typed add row into a new DataRow; throws on failure.
        Friend Sub Commit(ByVal Row As DataGridViewRow)
            If Row.IsNewRow OrElse Row.DataGridView IsNot View Then Return
            Dim Data As DataRow = TryCast(Row.Tag, DataRow)
            _Busy = True
            Try
                If Data IsNot Nothing Then
                    If Data.HasVersion(DataRowVersion.Proposed) Then Data.EndEdit()
                ElseIf HasValues(Row) Then
                    Data = Table.NewRow()
                    For Each Cell As DataGridViewCell In Row.Cells
                        If Cell.Value IsNot Nothing Then Data(Cell.ColumnIndex) = Cell.Value
                    Next
                    If _Parent IsNot Nothing Then
                        For i As Integer = 0 To _Relation.ChildColumns.Length - 1
                            Data(_Relation.ChildColumns(i)) = _ParentRow(_Relation.ParentColumns(i))
                        Next
                    End If
                    Table.Rows.Add(Data)
                    Row.Tag = Data
                    For Each Cell As DataGridViewCell In Row.Cells
                        Cell.Value = Data(Cell.ColumnIndex)
                    Next
                End If
                Row.ErrorText = ""
            Finally
                _Busy = False
            End Try
        End Sub

        Friend Shared Function HasValues(ByVal Row As DataGridViewRow) As Boolean
            For Each Cell As DataGridViewCell In Row.Cells
                If Convert.ToString(Cell.Value) <> "" Then Return True
            Next
            Return False
        End Function

        Private Sub ViewCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If _Busy OrElse e.RowIndex < 0 Then Return
            Dim Row As DataGridViewRow = View.Rows(e.RowIndex)
            Dim Data As DataRow = TryCast(Row.Tag, DataRow)
            If Data Is Nothing Then Return
            Try
                Data.BeginEdit()
                Data(e.ColumnIndex) = If(Row.Cells(e.ColumnIndex).Value, DBNull.Value)
                Row.ErrorText = ""
            Catch ex As Exception
                Row.ErrorText = ex.Message
            End Try
        End Sub

        ' Leaving a row commits it; a failure is shown on the row, which keeps its edits.
        Private Sub ViewCurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _Busy OrElse View.CurrentRow Is _LastRow Then Return
            Dim Left As DataGridViewRow = _LastRow
            _LastRow = View.CurrentRow
            If Left IsNot Nothing Then
                Try
                    Commit(Left)
                Catch ex As Exception
                    Left.ErrorText = ex.Message
                End Try
            End If
            RaiseEvent CurrentRowChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub ParentCurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim Row As DataRow = _Parent.CurrentDataRow()
            If Row Is _ParentRow Then Return
            _ParentRow = Row
            Fill()
        End Sub

        Private Sub TableChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not _Busy Then Fill()
        End Sub

        ' Values outside a pick list, or input of the wrong type, must not throw or pop up a dialog.
        Private Sub ViewDataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub
    End Class

    Public Class ColumnsCollection
        Inherits KeyedCollection(Of String, UltraGridColumn)

        Protected Overrides Function GetKeyForItem(ByVal Item As UltraGridColumn) As String
            Return Item.Key
        End Function
    End Class

    Public Class UltraGridColumn
        Private ReadOnly _Band As UltraGridBand
        Private _Style As ColumnStyle = ColumnStyle.Default
        Private _ValueList As ValueList

        Public ReadOnly Property Key As String

        Friend Sub New(ByVal Band As UltraGridBand, ByVal Key As String)
            _Band = Band
            Me.Key = Key
        End Sub

        Public Property Style As ColumnStyle
            Get
                Return _Style
            End Get
            Set(ByVal value As ColumnStyle)
                _Style = value
                ApplyEditor()
            End Set
        End Property

        Public Property ValueList As ValueList
            Get
                Return _ValueList
            End Get
            Set(ByVal value As ValueList)
                _ValueList = value
                ApplyEditor()
            End Set
        End Property

        Public Property Format As String
            Get
                Return _Band.View.Columns(Key).DefaultCellStyle.Format
            End Get
            Set(ByVal value As String)
                _Band.View.Columns(Key).DefaultCellStyle.Format = value
            End Set
        End Property

        ' DropDownValidate with a value list makes the cells a pick list of the list's items.
        Private Sub ApplyEditor()
            If _Style <> ColumnStyle.DropDownValidate OrElse _ValueList Is Nothing Then Return
            Dim Old As DataGridViewColumn = _Band.View.Columns(Key)
            Dim Combo As New DataGridViewComboBoxColumn With {.Name = Old.Name, .ValueType = Old.ValueType, .HeaderText = Old.HeaderText, .Width = Old.Width, .DefaultCellStyle = Old.DefaultCellStyle}
            For Each Item As String In _ValueList.ValueListItems
                Combo.Items.Add(Item)
            Next
            Dim Index As Integer = Old.Index
            _Band.View.Columns.RemoveAt(Index)
            _Band.View.Columns.Insert(Index, Combo)
            _Band.Fill()
        End Sub
    End Class

    ' A row of any band: a DataRow's row, or an add row (the empty one or one being typed).
    Public Class UltraGridRow
        Private ReadOnly _Row As DataGridViewRow

        Friend Sub New(ByVal Row As DataGridViewRow)
            _Row = Row
        End Sub

        Public Function GetCellValue(ByVal Key As String) As Object
            Return If(_Row.Cells(Key).Value, DBNull.Value)
        End Function

        ' The row has edits not yet committed to its DataTable (including a cell still being edited).
        Public ReadOnly Property DataChanged As Boolean
            Get
                Dim View As DataGridView = _Row.DataGridView
                If View.IsCurrentCellDirty AndAlso View.CurrentCellAddress.Y = _Row.Index Then Return True
                Dim Data As DataRow = TryCast(_Row.Tag, DataRow)
                Return Data IsNot Nothing AndAlso Data.HasVersion(DataRowVersion.Proposed)
            End Get
        End Property

        Public ReadOnly Property IsAddRow As Boolean
            Get
                Return _Row.Tag Is Nothing
            End Get
        End Property

        ' The add row while nobody has typed in it.
        Public ReadOnly Property IsUnmodifiedTemplateAddRow As Boolean
            Get
                Return IsAddRow AndAlso Not DataChanged AndAlso Not UltraGridBand.HasValues(_Row)
            End Get
        End Property

        ' Commits the row's edits (or the typed add row) to its DataTable.
        Public Sub Update()
            Dim View As BandView = DirectCast(_Row.DataGridView, BandView)
            If View.CurrentCellAddress.Y = _Row.Index Then View.EndEdit()
            View.Band.Commit(_Row)
        End Sub
    End Class

    Public Class Selected
        Public ReadOnly Property Rows As ReadOnlyCollection(Of UltraGridRow)

        Friend Sub New(ByVal Rows As List(Of UltraGridRow))
            Me.Rows = Rows.AsReadOnly()
        End Sub
    End Class

    ' The row selector (row header) of a row in any band.
    Public Class RowSelectorUIElement
        Inherits UIElement

        Friend Sub New(ByVal Rect As Rectangle)
            MyBase.New(Rect)
        End Sub
    End Class

    ' The whole grid: a point over a band grid's row header gives a RowSelectorUIElement.
    Friend Class GridUIElement
        Inherits UIElement
        Private ReadOnly _Bands As List(Of UltraGridBand)

        Friend Sub New(ByVal Rect As Rectangle, ByVal Bands As List(Of UltraGridBand))
            MyBase.New(Rect)
            _Bands = Bands
        End Sub

        Public Overrides Function ElementFromPoint(ByVal Point As Point) As UIElement
            If Not Rect.Contains(Point) Then Return Nothing
            For Each Band As UltraGridBand In _Bands
                Dim View As DataGridView = Band.View
                If View.Visible AndAlso View.Bounds.Contains(Point) Then
                    Dim Hit As DataGridView.HitTestInfo = View.HitTest(Point.X - View.Left, Point.Y - View.Top)
                    If Hit.Type <> DataGridViewHitTestType.RowHeader Then Return New UIElement(View.Bounds)
                    Dim Header As Rectangle = View.GetCellDisplayRectangle(-1, Hit.RowIndex, False)
                    Header.Offset(View.Location)
                    Return New RowSelectorUIElement(Header)
                End If
            Next
            Return Me
        End Function
    End Class

End Namespace
