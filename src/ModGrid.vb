Option Compare Text
Imports Direct_Launch_Settings.ModApplication
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Drawing
Imports Direct_Launch_Settings.ModUtilities

Module ModGrid

    Dim MouseDown As Boolean

    Public Sub CellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ###################
        ' Set the Current Control for drawing Dialogs
        ' ###################
        Dim ThisGrid As MyGrid = sender

        If Not CType(ThisGrid.Parent, MyView).Initialising And Not IsNothing(ThisGrid.CurrentCell) Then
            ThisGrid.LastCell = ThisGrid.CurrentCell
        End If

    End Sub

    Sub ColumnHeaderClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim thisGrid As MyGrid = sender, thisColumn As MyColumn = thisGrid.Columns(e.ColumnIndex)

        If e.Button = MouseButtons.Left And thisGrid.AllowSort = 1 Then
            ' If we clicked the same column then flip the sort order
            If e.ColumnIndex = thisGrid.SortColumn Then
                If thisGrid.SortDirection = "ASC" Then
                    thisGrid.SortDirection = "DESC"
                Else
                    thisGrid.SortDirection = "ASC"
                End If
            Else
                thisGrid.SortColumn = e.ColumnIndex
                thisGrid.SortDirection = "ASC"
            End If
            LoadGrid(thisGrid)
            SetSortOrder(thisGrid, e.ColumnIndex)
        End If


    End Sub

    Sub OpenGrid(Grid As MyGrid)

        '############################
        '|Open the Children dependant on the Grid Type when double clicked on
        '############################
        Dim Child, Command As Integer

        Child = Views(Grid.View, Grid.Index, 7)
        Command = Views(Grid.View, Grid.Index, 6)

        '############################
        '| only works if the Current Row exists in the database
        '############################
        If Grid.RowCount > 0 And Grid.SelectedCells.Count > 0 Then
            Dim thisRow As DataGridViewRow = Grid.SelectedCells(0).OwningRow
            Select Case Command
                Case 0, 2

                Case 1
                    Dim thisKeyId As Long, thisType As Long
                    thisKeyId = PDBNull(thisRow.Cells(Grid.ColumnCount - 3).Value, 0)
                    thisType = PDBNull(thisRow.Cells(Grid.ColumnCount - 2).Value, 0)
                    '############################
                    '| Child View must have a valid row to open
                    '############################
                    If Not thisKeyId > 0 Then Exit Sub

                    If Views(Child, 0, 0) = "ChildView" Then
                        DrawChildView(Child, thisKeyId, thisType, Grid.Parent)
                    Else '############ a form
                        DrawWorkspace(Child, thisKeyId, thisType)
                    End If

                Case 3 '############################
                    '| Has been dropped on a tree
                    '############################
                    Dim thisView = GetCurrentView()
                    If IsNothing(thisView) Then Exit Sub
                    For Each thisControl As Control In thisView.Controls
                        If thisControl.GetType = GetType(MyGrid) Then
                            Dim otherGrid As MyGrid = thisControl
                            If otherGrid.Type = Child Then
                                InsertDropData(otherGrid, thisRow)
                                LoadGrid(otherGrid)
                            End If
                        End If
                    Next

                Case 4 '############################
                    '| Dropped on a PlusOne Form
                    '############################
                    Dim thisView = GetCurrentView()
                    Dim thisRow2 As DataGridViewRow = Grid.SelectedRows(0)
                    AddProperty(thisView, thisRow2)
            End Select
        End If

    End Sub

    Sub SetSortOrder(Grid As MyGrid, ColumnIndex As Integer)
        '####################
        '| Set the Sort Direction Arrow on the Colum Header
        '####################

        If Grid.AllowSort = 1 AndAlso ColumnIndex <> -1 Then
            Dim NewCol As DataGridViewColumn = Grid.Columns(ColumnIndex)

            Select Case Grid.SortDirection
                Case "Asc"
                    NewCol.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.Ascending
                Case "Desc"
                    NewCol.HeaderCell.SortGlyphDirection = Windows.Forms.SortOrder.Descending
                Case Else
            End Select
        End If

    End Sub

    Sub DrawGrid(Index As Integer, View As MyView)
        ' ###################
        ' Draw the Grid
        ' ###################
        Dim thisColumn As New MyColumn, ColumnTable As String, thisGrid As New MyGrid
        Dim X As Integer, Y As Integer, Width As Integer, Height As Integer

        X = Views(View.Type, Index, 20)
        Y = Views(View.Type, Index, 21)
        Width = Views(View.Type, Index, 22)
        Height = Views(View.Type, Index, 23)

        ' ###################
        ' using 1 as percentage so as not to confuse with using values over 1
        ' If the width is a percentage then change the actual width to an offset from the full width of the form
        ' If the width is a value then make the grid exactly that wide
        ' ###################
        If Width < 1 Then Width = View.Size.Width - X + Width
        If Height < 1 Then Height = View.Size.Height - Y + Height

        ' ###################
        ' need to adjust for fixed size of tabstrip
        ' ###################
        If Views(View.Type, Index, 4) = 1 Then Height -= 22

        ' ###################
        ' Borders have different grid locations
        ' ###################
        If Views(View.Type, Index, 5) = 1 Then
            X += 1 : Y += 1
            Width -= 2 : Height -= 2
        End If

        thisGrid.Size = New Size(Width, Height)
        thisGrid.Location = New Point(X, Y)

        thisGrid.Name = Views(View.Type, Index, 1)
        thisGrid.View = View.Type
        thisGrid.KeyId = View.KeyId
        thisGrid.Index = Index

        thisGrid.Type = Views(View.Type, Index, 12)
        ' ###################
        ' some views such as worksheet may be empty
        ' ###################
        thisGrid.Table = Views(View.Type, Index, 2)

        thisGrid.AllowSort = Views(View.Type, Index, 3)
        thisGrid.SortColumn = Views(View.Type, Index, 13)
        thisGrid.SortDirection = Views(View.Type, Index, 14)
        thisGrid.FilterBy = Views(View.Type, Index, 15)
        thisGrid.Buttons = Views(View.Type, Index, 18)
        thisGrid.Anchor = Views(View.Type, Index, 19)

        thisGrid.AllowDrop = Views(View.Type, Index, 17)
        thisGrid.Drag = Views(View.Type, Index, 16)
        thisGrid.Drop = Views(View.Type, Index, 17)
        thisGrid.Visible = PNZ(Views(View.Type, Index, 24), 1)

        AddHandler thisGrid.Resize, AddressOf GridResize
        AddHandler thisGrid.CellMouseUp, AddressOf CellMouseUp
        AddHandler thisGrid.CellMouseDown, AddressOf CellMouseDown
        AddHandler thisGrid.CellDoubleClick, AddressOf CellDoubleClick
        AddHandler thisGrid.ColumnHeaderMouseClick, AddressOf ColumnHeaderClick
        AddHandler thisGrid.Enter, AddressOf GridEnter
        AddHandler thisGrid.Leave, AddressOf GridLeave
        AddHandler thisGrid.EditingControlShowing, AddressOf GridEditing

        AddHandler thisGrid.MouseMove, AddressOf GridMouseMove
        AddHandler thisGrid.DragDrop, AddressOf GridDragDrop
        AddHandler thisGrid.DragEnter, AddressOf GridDragEnter
        AddHandler thisGrid.GiveFeedback, AddressOf GridDragFeedback

        If Views(thisGrid.View, Index, 6) = 2 Then
            If InStr(thisGrid.Buttons, "~New~", CompareMethod.Text) Then
                thisGrid.AllowUserToAddRows = True
            Else
                thisGrid.AllowUserToAddRows = False
            End If
            thisGrid.SelectionMode = DataGridViewSelectionMode.CellSelect
            thisGrid.EditMode = DataGridViewEditMode.EditOnEnter
            thisGrid.ShowEditingIcon = True
            thisGrid.ReadOnly = False
            thisGrid.StandardTab = False
            AddHandler thisGrid.CellValueChanged, AddressOf SaveGrid
        End If

        ' ###################
        ' Add Columns
        ' ###################
        Dim thisCell As MyCell

        For Tab As Integer = Index + 1 To 40
            Select Case Views(View.Type, Tab, 0)
                Case "Column"
                    thisCell = New MyCell
                    ' Change the Joined table reference
                    ColumnTable = Views(View.Type, Tab, 1)
                    ColumnTable = Mid(ColumnTable, InStr(ColumnTable, ".", CompareMethod.Text) + 1)

                    thisColumn = New MyColumn
                    thisColumn.HeaderText = Views(View.Type, Tab, 3)
                    '###########Name the Columns as the Fields
                    thisColumn.Name = ColumnTable
                    thisColumn.Tag = Views(View.Type, Tab, 1)
                    thisColumn.DataPropertyName = ColumnTable
                    thisColumn.CellTemplate = thisCell

                    thisColumn.Visible = Views(View.Type, Tab, 4)
                    thisColumn.ColumnWidth = Views(View.Type, Tab, 4)
                    '###########Set the tag as the action type to use as a key in determining any custom actions needed
                    thisColumn.DefaultCellStyle.Tag = Views(View.Type, Tab, 5)

                    '###########Both Edit and Display
                    thisColumn.IsReadOnly = PNZ(Views(View.Type, Tab, 25), False)

                    Select Case thisColumn.DefaultCellStyle.Tag
                        Case "password"
                            thisColumn.DataPropertyName = "" ' clear the Field reference so the grid does not display its contents

                        Case "Datebox"
                            thisColumn.DefaultCellStyle.Format = DateFormat

                        Case "Moneybox"
                            thisCell.Style.Padding = New Padding(10, 0, 15, 0)
                            thisColumn.DefaultCellStyle.Format = "#,##0.00"
                            thisColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            thisColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    End Select

                    thisColumn.SortMode = DataGridViewColumnSortMode.Programmatic
                    '###########In a worksheet search for anything in the drop procedure
                    thisColumn.DropSql = PNZ(Views(View.Type, Tab, 6), "")
                    thisGrid.Columns.Add(thisColumn)

                Case "excel"
                Case Else

                    Exit For
            End Select
        Next
        '############################
        '|Get the primary key Id field
        '############################
        Dim InvisibleCell As MyCell = New MyCell
        thisColumn.HeaderCell.Style.Padding = New Padding(0)
        thisColumn = New MyColumn
        thisColumn.Name = "Id"
        thisColumn.DataPropertyName = "Id"
        thisColumn.CellTemplate = InvisibleCell
        thisColumn.Visible = False
        thisGrid.Columns.Add(thisColumn)

        thisColumn = New MyColumn
        thisColumn.Name = "KeyId"
        thisColumn.DataPropertyName = "KeyId"
        thisColumn.CellTemplate = InvisibleCell
        thisColumn.Visible = False
        thisGrid.Columns.Add(thisColumn)

        thisColumn = New MyColumn
        thisColumn.Name = "Type"
        thisColumn.DataPropertyName = "Type"
        thisColumn.CellTemplate = InvisibleCell
        thisColumn.Visible = False
        thisGrid.Columns.Add(thisColumn)

        View.Controls.Add(thisGrid)
        '############################
        '|Draw the Search Bar
        '############################
        DrawSearchBar(thisGrid)
        LoadGrid(thisGrid)
        SetSortOrder(thisGrid, thisGrid.SortColumn)
        thisGrid.BringToFront()
        '############################
        '| Set the initial current cell to Nothing so there are no rows selected
        '############################
        thisGrid.CurrentCell = Nothing
        '############################
        ' Draw the borders
        '############################
        If Views(View.Type, Index, 5) = 1 Then
            DrawGridBorders(thisGrid, grey5, thisGrid.Parent)
        End If
    End Sub

    Sub DrawGridBorders(ByVal Grid As MyGrid, Color As Color, View As MyView)
        '###########################
        '| Draw Left Bottom and Right Borders on a Tab
        '|Pinning the shapes to their controls makes them move with their controls but when resized does not maintain anchory
        ' use a state machine to determin what to do with the widths and locations dependant on the anchor points. Different set of two vaiable in function diretion and
        ' function width location
        ' Left, Top or bothbottom right Add direction to Location  resize to the width
        ' Left  Right or both top bottom Add direction to location  resize to width
        '###########################
        Dim LabelName As String, HeightAdjust As Integer = 0

        LabelName = Grid.Name

        If Grid.SearchBar.Visible Then HeightAdjust = 22

        Dim Left As MyShape = New MyShape
        Left.Name = LabelName & "Left"
        Left.BackColor = Color

        Left.Size = New Size(Grid.Width + 2, Grid.Height + 2 + HeightAdjust)
        ' -1 to 1px right of the control** so it is behind the controls
        Left.Location = New Point(Grid.Location.X - 1, Grid.Location.Y - 1)

        Left.BringToFront()

        Left.Visible = Grid.Visible
        Left.Anchor = Grid.Anchor
        View.Controls.Add(Left)
        '############################
    End Sub

    Sub DrawSearchBar(Grid As MyGrid)
        ' ###################
        ' Draw the Search Bars on the grids
        ' ###################
        Dim Pos As Integer = 0
        ' ###################
        ' Add SearchBar
        ' ###################
        Dim SearchBar As New MyView
        SearchBar.Name = Grid.Name & "SearchBar"
        SearchBar.Tag = Grid.Name
        SearchBar.BackColor = grey4
        SearchBar.AutoSize = False
        SearchBar.AutoScroll = False
        SearchBar.Padding = New Padding(0)
        SearchBar.Size = New Size(Grid.Width - SystemInformation.VerticalScrollBarWidth, 28)
        SearchBar.Location = New Point(Grid.Location.X, Grid.Location.Y + Grid.Size.Height)
        SearchBar.BorderStyle = BorderStyle.None
        SearchBar.Visible = Grid.Visible

        Select Case Grid.Anchor
            Case AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
                SearchBar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            Case AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                SearchBar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        End Select

        Grid.Parent.Controls.Add(SearchBar)
        Grid.SearchBar = SearchBar

        ' ###################
        ' Add Search Boxes
        ' ###################
        Dim Search As MySearchText
        For Each Column As DataGridViewColumn In Grid.Columns
            If Column.Visible Then
                Search = New MySearchText
                SearchBar.Controls.Add(Search)
                Search.Name = Column.Name
                Search.Tag = Column.Tag
                Search.Size = New Size(Column.Width - 10, 17)
                Search.Location = New Point(Pos + 10, 3)
                If Column.DefaultCellStyle.Tag = "Moneybox" Then
                    Search.ReadOnly = True
                Else
                    AddHandler Search.TextChanged, AddressOf SearchChanged
                    AddHandler Search.KeyDown, AddressOf SearchKeyDown
                    AddHandler Search.Enter, AddressOf SearchEnter
                    AddHandler Search.MouseUp, AddressOf SearchMouseUp
                End If
                Search.BringToFront()

                Pos += Column.Width
            End If
        Next

        SearchBar.Visible = True
        If Views(Grid.View, Grid.Index, 4) = 0 Then SearchBar.Visible = False

        SearchBar.BringToFront()
    End Sub

    Sub ClearFilters()
        '########################
        '| Clear all Text in a search bar
        '########################
        Dim thisGrid As MyGrid = Nothing
        Dim thisView As MyView = GetCurrentView()
        For Each thisControl As Control In thisView.Controls
            If thisControl.GetType = GetType(MyGrid) Then
                thisGrid = thisControl
                Dim thisSearchBar As MyView = thisView.Controls(thisGrid.Name & "SearchBar")
                For Each thisBox As MySearchText In thisSearchBar.Controls
                    thisBox.Text = ""
                Next
            End If
        Next
    End Sub

    Sub SetCurrentcell(Grid As MyGrid)

        If Grid.RowCount > 0 Then
            If Grid.SelectedCells.Count = 0 Then
                Try
                    Grid.CurrentCell = Grid.LastCell
                Catch ex As Exception
                    Grid.CurrentCell = Grid.Item(0, 0)
                End Try
            End If
        End If

    End Sub

    Sub LoadGrid(Grid As MyGrid)
        ' ###################
        ' Get SQL for the Grid's Main Data and any drops
        ' ###################
        Dim thisDataSet As New DataSet, SQL As String = ""

        Dim thisView As MyView = Grid.Parent

        ' ###################
        ' Fill DataSet
        ' ###################
        If GetConn() Then
            SQL = GetGridSql(Grid, False, "")
            Dim AdoAdapt = New SqlDataAdapter(SQL, AdoNet)
            If thisView.Id < -1 Or thisView.Id = 0 Or thisView.Id > 1 Then

                RemoveHandler Grid.CurrentCellChanged, AddressOf CellChanged
                RemoveHandler Grid.EditingControlShowing, AddressOf GridEditing

                Dim RowIndex = 0, ColumnIndex = 0
                If Not IsNothing(Grid.CurrentCell) Then
                    RowIndex = Grid.CurrentCell.RowIndex
                    ColumnIndex = Grid.CurrentCell.ColumnIndex
                End If
                Try
                    Grid.LastCell = Grid.CurrentCell
                    AdoAdapt.Fill(thisDataSet, "Table")
                    Grid.DataSource = thisDataSet
                    Grid.DataMember = "Table"

                    GridResize(Grid, Nothing)
                    Grid.Enabled = True

                    Dim Detail As MyLabel = thisView.Parent.Controls("Detail")

                    If Not IsNothing(Detail) And Views(thisView.Type, 0, 5) = 0 Then
                        Dim Count As Integer = Grid.RowCount + (If(Grid.AllowUserToAddRows, -1, 0))
                        If Count = 1 Then
                            Detail.Text = Count & " Record"
                        Else
                            Detail.Text = Count & " Records"
                        End If
                    End If

                    If Not thisView.Parent.Disposing And Grid.RowCount > 0 Then
                        Grid.CurrentCell = Grid.Rows(Math.Min(RowIndex, Grid.RowCount - 1)).Cells(ColumnIndex)
                        Grid.LastCell = Grid.CurrentCell

                    End If
                Catch ex As Exception
                    DrawDialog("OK", "Load", ex.Message, Nothing)
                End Try

                AddHandler Grid.CurrentCellChanged, AddressOf CellChanged
                AddHandler Grid.EditingControlShowing, AddressOf GridEditing
            Else

                GridResize(Grid, Nothing)
                Grid.Enabled = False
            End If
        End If
    End Sub

    Function GetGridSql(Grid As MyGrid, Excel As Boolean, Sum As String) As String
        '###########################
        '| Returns the column joins type specific filter sort and column sql for the main table
        '|For Excel options will return any drop tables as well.
        '###########################
        Dim SelectSql As String = "", JoinTableSql As String = "", FieldSql As String = ""

        Dim Tab As Integer = Grid.View, sql As String, MainTable As String = Views(Tab, Grid.Index, 2)

        Dim thisView As MyView = Grid.Parent

        '####################
        '|Work out the table joins
        '|SELECTsql and a concatenated column string
        '####################
        For TabId As Integer = Grid.Index + 1 To 30
            Dim ColumnType As String = Views(Tab, TabId, 0)
            If ColumnType = "Column" Or ColumnType = "Excel" And Excel Then
                Dim Table As String = Views(Tab, TabId, 1), Type As Integer = Views(Tab, TabId, 2)
                Dim TableRef As String = Left(Table, InStr(1, Table, ".", CompareMethod.Text) - 1)
                Dim TableField As String = Mid(Table, InStr(1, Table, ".", CompareMethod.Text) + 1)
                Dim TableAs As String = TableRef, Join As String = PNZ(Views(Tab, TabId, 8), " LEFT ")

                If Views(Tab, TabId, 5) = "Datebox" Then
                    FieldSql = FieldSql & "CONVERT(VARCHAR," & TableAs & "." & TableField & ",101) AS " & TableField & ","
                Else
                    FieldSql = FieldSql & TableAs & "." & TableField & ","
                End If
                If MainTable = "tblClients" Then
                    JoinTableSql = Join & "OUTER JOIN " & TableRef & " AS " & TableAs & " ON " & MainTable & ".Id=" & TableAs & ".KeyId And " & TableAs & ".type=" & Type & " AND " & TableAs & ".deleted=0"
                Else
                    JoinTableSql = Join & "OUTER JOIN " & TableRef & " AS " & TableAs & " ON " & MainTable & ".KeyId=" & TableAs & ".Id And " & TableAs & ".type=" & Type & " AND " & TableAs & ".deleted=0"
                End If
                '####################
                '|only add a join clause once
                '####################
                If InStr(SelectSql, JoinTableSql, CompareMethod.Text) = 0 And TableRef <> MainTable Then SelectSql = SelectSql & JoinTableSql
            ElseIf ColumnType <> "Excel" Then
                ' The grid's columns end at the first row of another kind, as in DrawGrid.
                Exit For
            End If
        Next
        '####################
        '|Set SQL to SELECT only the specified columns
        '####################
        Dim FieldTable As String = PNZ(Views(Tab, Grid.Index, 8), MainTable)
        FieldSql = FieldSql & FieldTable & ".id," & FieldTable & ".keyid," & FieldTable & ".type FROM " & MainTable

        Dim Filter As String = " WHERE ISNULL(" & MainTable & ".deleted,0)=0"
        Select Case Views(Tab, Grid.Index, 11)
            Case 1 '####################
                '|Filtered for Client Data
                '####################
                If thisView.Id = 1 Then
                    Filter = Filter & " AND " & MainTable & ".KeyId=" & -1
                Else
                    Filter = Filter & " AND " & MainTable & ".KeyId=" & thisView.Id
                End If

            Case 2 '####################
                '| Filtered for Parent Data
                '####################

                Filter = Filter & " AND " & MainTable & ".KeyId=" & thisView.Id
        End Select
        '####################
        '|Add the straight filter for the worksheet where clause
        '####################
        If Views(Tab, Grid.Index, 12) > 0 Then Filter = Filter & " AND ISNULL(" & MainTable & ".type," & Views(thisView.Type, Grid.Index, 12) & ")=" & Views(thisView.Type, Grid.Index, 12)
        '####################

        For Each Search As MySearchText In Grid.SearchBar.Controls

            If Search.Text <> "" And Not Search.ReadOnly Then
                Dim ThisText As String = Replace(Replace(Search.Text, "'", "''", 1, -1, CompareMethod.Text), "?", "%", 1, -1, CompareMethod.Text)

                '####################
                '|If the search ends in a speech mark then do not add the wild card as the user has typed text into the search bar except the speechmark
                '####################
                If Right(ThisText, 1) = Chr(34) Then
                    ThisText = Left(ThisText, Math.Max(Len(ThisText) - 1, 0))
                    Filter = Filter & " And " & Search.Tag & " Like '" & ThisText & "'"
                Else
                    Filter = Filter & " And " & Search.Tag & " Like '" & ThisText & "%'"
                End If

            End If
        Next
        '########################
        '|Get the dafault filter for the grid
        ' ###################
        Filter = Filter & Grid.Filter
        '########################
        '| Add the Dynamic Filtering set in the tables list of wherever clause fields
        '|Youtube search *MasterDetail Cascading DropDownList Showing Value of other DropDownLists*
        ' eg you could have a designation dropdown that only shows certain positions for the designation  etc
        '########################
        Filter = Filter & Views(thisView.Type, Grid.Index, 26)

        Dim SortSql As String = ""
        Select Case Grid.SortColumn
            Case -1
                SortSql = " ORDER BY Id DESC "
            Case Else
                If Grid.SortDirection = "" Then
                    SortSql = " ORDER BY Id ASC "
                Else
                    SortSql = " ORDER BY " & Grid.Columns(Grid.SortColumn).Tag & " " & Grid.SortDirection
                End If
        End Select

        '####################
        '| Generate The SQL for the main table
        '|SUM(price) AS Total,
        '####################
        If Sum = "" Then
            sql = "SELECT " & FieldSql & SelectSql & Filter & SortSql
        Else
            sql = "SELECT SUM(" & Sum & ")" & SelectSql & Filter & SortSql
        End If


        Return sql
    End Function

    Sub SaveGrid(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sql As String = ""
        Dim ThisGrid As MyGrid = sender, thisRow As DataGridViewRow = ThisGrid.CurrentCell.OwningRow
        Dim Table As String = Views(ThisGrid.View, ThisGrid.Index, 2)
        Dim gridColumn As DataGridViewColumn = ThisGrid.CurrentCell.OwningColumn, Field As String = Mid(gridColumn.Tag, InStr(1, gridColumn.Tag, ".", CompareMethod.Text) + 1)
        Dim Data As String = PDBNull(thisRow.Cells(Field).Value, "NULL")

        Dim thisView As MyView = ThisGrid.Parent

        If GetConn() And Not IsNothing(sql) Then
            RemoveHandler ThisGrid.CellValueChanged, AddressOf SaveGrid
            Dim UpdateSql As String, FieldSql As String, ValueSql As String, KeyId As Long
            '############################
            '|Password check
            'KeyId is set dependant on the level and whether it is a client card or a worksheet
            'based on the main table
            '############################

            Select Case gridColumn.DefaultCellStyle.Tag
                Case "phonebox"
                    ' ###################
                    ' remove any spaces, dashes and dots
                    ' ###################
                    Data = Replace(Replace(Replace(Data, " ", "", 1, -1, CompareMethod.Text), "-", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text)

                    Data = Replace(Data, "NULL", "", 1, -1, CompareMethod.Text)
                    Dim Length As Integer = Len(Data)

                    ' Grouped as text, so a leading zero, a plus sign or a letter stays as typed.
                    If Length > 7 Then
                        Data = Left(Data, Length - 7) & "-" & Mid(Data, Length - 6, 3) & "-" & Right(Data, 4)
                    ElseIf Length > 4 Then
                        Data = Left(Data, Length - 4) & "-" & Right(Data, 4)
                    End If

                    If PDBNull(ThisGrid.CurrentCell.Value, "") <> Data Then ThisGrid.CurrentCell.Value = Data
                Case "password"
                    ThisGrid.CurrentCell.Value = ""
                    If DrawDialog("yesno", "Change Password", "Are you sure you want to change the password", Nothing) = DialogResult.Yes Then
                        Data = SHA256(Replace(Data, "'", "''", 1, -1, CompareMethod.Text))
                    Else
                        AddHandler ThisGrid.CellValueChanged, AddressOf SaveGrid

                        Exit Sub
                    End If
            End Select

            UpdateSql = Field & "=@Data"

            ValueSql = "@Data," & Views(ThisGrid.View, ThisGrid.Index, 12) & ",'" & Views(ThisGrid.View, ThisGrid.Index, 1) & "'," & thisView.Id

            FieldSql = Field & ", type, typestring, keyid "
            '############################
            '|Main Table row exists
            '############################
            KeyId = PDBNull(thisRow.Cells(ThisGrid.ColumnCount - 3).Value, 0)
            If KeyId > 0 Then
                sql = "UPDATE " & Table & " SET " & UpdateSql & " OUTPUT INSERTED.id WHERE Id=" & KeyId
            Else
                sql = "INSERT INTO " & Table & " (" & FieldSql & ") OUTPUT INSERTED.id VALUES (" & ValueSql & ")"
            End If
            sql = Replace(sql, "'NULL'", "NULL", 1, -1, CompareMethod.Text)
            Dim AdoCom As SqlCommand = New SqlCommand(sql, AdoNet)
            AdoCom.Parameters.AddWithValue("@Data", If(Data = "NULL", CObj(DBNull.Value), CObj(Data)))

            thisRow.Cells(thisRow.Cells.Count - 3).Value = AdoCom.ExecuteScalar
            DataUpdated(ThisGrid.Parent)
            AddHandler ThisGrid.CellValueChanged, AddressOf SaveGrid
        End If
    End Sub

    Sub GridDelete(Grid As MyGrid)
        '###############################
        '|Soft Delete the current row in the Grid
        '###############################
        Dim Question As String

        Dim thisView As MyView = GetCurrentView()

        If Grid.RowCount > 0 Then
            If Not IsNothing(Grid.CurrentCell) Then
                Dim thisRow As DataGridViewRow = Grid.CurrentCell.OwningRow, KeyId As Integer = PDBNull(thisRow.Cells(thisRow.Cells.Count - 3).Value, 0)
                If KeyId > 0 Then
                    Question = "Delete the current record?"
                    For Column As Integer = 0 To thisRow.Cells.Count - 1
                        Dim thisCell As String = PDBNull(thisRow.Cells(Column).Value, "")
                        If thisCell <> "" And Not IsDate(thisCell) Then
                            Question = "Delete " & thisCell & "?"
                            Exit For
                        End If
                    Next

                    If DrawDialog("YesNo", "Delete", Question, My.Resources.deletfile) = DialogResult.Yes Then

                        Dim DeleteSql As String = "UPDATE " & Views(Grid.View, Grid.Index, 2) & " SET deleted=1 WHERE Id=" & KeyId
                        Dim AdoCom As SqlCommand = New SqlCommand(DeleteSql, AdoNet)
                        AdoCom.ExecuteNonQuery()
                        DataUpdated(thisView)
                        RefreshView(True, thisView)
                    End If
                End If
            End If
        End If

    End Sub

    Sub GridResize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ###################
        ' Resize to the width of the Form if a width percentage is given
        ' ###################
        Dim w As Integer = 0
        Dim Grid As MyGrid = sender, SearchBar As New MySearchText

        ' ###################
        ' I resize the width of this grid proportionally to the width of the form
        ' The height may need scrollbars of itself.
        ' If the vertical scolllbar is visible then take account of it by subtracting the height from
        ' the available width
        ' ###################
        Dim GridWidth As Integer = Grid.Width, vScroll As VScrollBar = Grid.Controls.OfType(Of VScrollBar).SingleOrDefault
        Dim Column As MyColumn = Nothing, LastColumn As MyColumn = Nothing

        ' ###################
        ' Naively deleting the drop down
        ' ###################
        Dim thisDrop As MyDrop = Grid.Parent.Controls("GridDrop")
        If Not IsNothing(thisDrop) Then thisDrop.Dispose()

        If vScroll.Visible Then
            Grid.SearchBar.Size = New Size(Grid.Width, 22)
            GridWidth -= SystemInformation.VerticalScrollBarWidth + 1
        Else
            Grid.SearchBar.Size = New Size(Grid.Width, 22)
        End If

        For Each Column In Grid.Columns
            If Column.Visible Then
                Column.Width = GridWidth * Column.ColumnWidth

                SearchBar = Grid.SearchBar.Controls(Column.Name)
                ' ###################
                ' Some buggy behaviour here so managing this manually
                ' ###################
                SearchBar.Location = New Point(w + 12, SearchBar.Location.Y)
                SearchBar.Size = New Size(Column.Width - 2, SearchBar.Size.Height)
                w += Column.Width

                LastColumn = Column
            End If
        Next
        ' ###################
        ' Fix the rounding error
        ' ###################
        If w > Grid.Width Then LastColumn.Width = LastColumn.Width - (w - Grid.Width)
        ' ###################
        ' Move the searchbar to beside the grid
        ' ###################
        Grid.SearchBar.Location = New Point(Grid.SearchBar.Location.X, Grid.Location.Y + Grid.Height)
        ' ###################
        ' Fix the search box width so it does not extend under the vertical scrollbar
        ' ###################
        SearchBar.Size = New Size(SearchBar.Size.Width - 14, SearchBar.Size.Height)

    End Sub

    Private Sub SearchEnter(sender As Object, e As EventArgs)
        Dim thisView As MyView = GetCurrentView()
        If Not thisView.Initialising Then thisView.DefaultControl = sender

    End Sub

    Private Sub SearchChanged(sender As Object, e As EventArgs)
        Dim Search As MySearchText = sender
        Dim ThisGrid As MyGrid = Search.Parent.Parent.Controls(Search.Parent.Tag)

        LoadGrid(ThisGrid)
        SetSortOrder(ThisGrid, ThisGrid.SortColumn)

        ThisGrid.CurrentCell = Nothing

    End Sub

    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs)
        Dim Search As MySearchText = sender
        Dim ThisGrid As MyGrid = Search.Parent.Parent.Controls(Search.Parent.Tag)
        '###########################
        '| From the searchbox transfer the focus to the grid for the up and down key only
        '###########################
        If e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up Then ThisGrid.Focus()

    End Sub

    Public Sub SearchMouseUp(sender As Object, e As MouseEventArgs)

        Dim Search As MySearchText = sender

        If e.Button = MouseButtons.Right Then
            SearchShortcut.ParentHandle = Search.Handle
        End If

        MouseDown = False

    End Sub

    Sub CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)

        Dim thisGrid As MyGrid = sender
        '##################################
        '| Right click to enter edit mode
        '##################################

        CType(thisGrid.Parent, MyView).DefaultControl = thisGrid

        If e.RowIndex > -1 Then
            Dim thisCell As MyCell = thisGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If e.Button = MouseButtons.Right Then
                thisGrid.CurrentCell = thisCell
                thisGrid.BeginEdit(True)
            Else
                thisGrid.CurrentCell = thisCell
            End If
        End If

        MouseDown = True

    End Sub

    Sub CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim thisGrid As MyGrid = sender
        If e.Button = MouseButtons.Right Then
            If thisGrid.IsCurrentCellInEditMode Then
                ShowEditShortcut(thisGrid)
            Else
                If IsNothing(thisGrid.Shortcut) Then
                    GridShortcut.ParentHandle = thisGrid.Handle
                    GridShortcut.Show(Cursor.Position)
                Else
                    thisGrid.Shortcut.ParentHandle = thisGrid.Handle
                    thisGrid.Shortcut.Show(Cursor.Position)
                End If

            End If
        End If

        MouseDown = False

    End Sub

    Private Sub CellMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim thisGrid As MyGrid = sender
        '###########################
        '|Drag drop from Grid to Tree or other Parents
        '|Does not seem to work on me leaving the datagrid
        '###########################
        If thisGrid.SelectedRows.Count > 0 And thisGrid.Drag = 1 And MouseDown = True Then
            thisGrid.DoDragDrop(thisGrid.SelectedRows(0), DragDropEffects.Copy)
            MouseDown = False
        End If
    End Sub

    Sub GridMouseMove(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim thisGrid As MyGrid = sender
        '###########################
        '|Drag drop from Grid to Tree or other Parents
        '###########################
        If thisGrid.SelectedRows.Count > 0 And thisGrid.Drag = 1 And MouseDown = True Then
            thisGrid.DoDragDrop(thisGrid.SelectedRows(0), DragDropEffects.Copy)
            MouseDown = False
        End If
    End Sub

    Private Sub GridDragEnter(sender As Object, e As DragEventArgs)
        '########################
        '| Check that the data being dragged is the correct type
        '|Permit valid drops
        ' ########################
        If e.Data.GetDataPresent(GetType(DataGridViewRow)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Sub GridDragFeedback(sender As Object, e As GiveFeedbackEventArgs)
        '####################
        '| Change the Icon to a Plus if the drag is a Copy
        '####################
        e.UseDefaultCursors = False

        If e.Effect = DragDropEffects.Copy Then
            Cursor.Current = DropCursor
        End If

    End Sub

    Private Sub GridDragDrop(sender As Object, e As DragEventArgs)
        '##############################
        '| Insert the New Data through the Drop Function into the Table
        '##############################
        Dim ThisGrid As MyGrid = sender
        Dim thisRow As DataGridViewRow

        If e.Data.GetDataPresent(GetType(DataGridViewRow)) Then

            thisRow = e.Data.GetData(GetType(DataGridViewRow))
            InsertDropData(ThisGrid, thisRow)
            LoadGrid(ThisGrid)

        End If
    End Sub

    Private Sub InsertDropData(Grid As MyGrid, Data As DataGridViewRow)

        Dim sql As String = "", Fields As String = "", Values As String = "", selectsql As String = ""

        Dim Type As Integer = Grid.Type, Table As Object = Views(Grid.View, Grid.Index, 2), KeyId As Long = Grid.KeyId
        Dim thisView As MyView = Grid.Parent

        If GetConn() Then
            Dim AdoCom As SqlCommand = New SqlCommand("", AdoNet)
            For Field As Integer = 0 To Data.Cells.Count - 4

                Dim Column As String = Data.Cells(Field).OwningColumn.Name, Entry As Object = PDBNull(Data.Cells(Field).Value, "")

                Entry = CStr(Entry)

                Fields = Fields & Column & ", "

                If Entry = "" Then
                    Values = Values & "NULL, "
                Else
                    Values = Values & "@p" & Field & ","
                    AdoCom.Parameters.AddWithValue("@p" & Field, Entry)
                End If
            Next
            Fields = "(" & Fields & "type, keyId)"
            Values = "(" & Values & Type & "," & thisView.Id & ")"

            sql = "INSERT INTO " & Table & Fields & " VALUES " & Values

            AdoCom.CommandText = sql
            AdoCom.ExecuteNonQuery()
            DataUpdated(thisView)

            RefreshView(True, thisView)
        End If

    End Sub

    Sub GridEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ###################
        ' Set the Current Control for drawing Dialogs
        ' ###################
        Dim ThisGrid As MyGrid = sender, ThisView As MyView = ThisGrid.Parent

        If Not ThisView.Initialising Then
            ThisView.DefaultControl = ThisGrid
            If ThisView.Name <> "Dialog" Then SetRibbon(ThisGrid.Buttons)

            Dim Detail As MyLabel = ThisView.Parent.Controls("Detail")

            If Not IsNothing(Detail) And Views(ThisView.Type, 0, 5) = 0 Then
                Detail.Text = ""
                Dim Count As Integer = ThisGrid.RowCount + (If(ThisGrid.AllowUserToAddRows, -1, 0))

                If Count = 1 Then
                    Detail.Text = Count & " Record"
                Else
                    Detail.Text = Count & " Records"
                End If

            End If

            If ThisGrid.RowCount > 0 Then
                Try
                    If IsNothing(ThisGrid.LastCell) Then
                        ThisGrid.CurrentCell = ThisGrid.Item(0, 0)
                    Else
                        ThisGrid.CurrentCell = ThisGrid.LastCell
                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try

            End If
        End If
    End Sub

    Private Sub GridEditing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        '###############################
        '|Add a drop button programatically to a cell during edit
        '|The grid events pass directly through with the eventargs.
        '###############################
        Dim ThisGrid As MyGrid = sender, ThisView As MyView = sender.Parent, Editor As DataGridViewTextBoxEditingControl = ThisGrid.EditingControl
        Dim Column As MyColumn = ThisGrid.CurrentCell.OwningColumn, Cell As MyCell = ThisGrid.CurrentCell


        ' The drop button of the last edit is disposed, not only removed.
        If Not IsNothing(Editor.Controls("GridDrop")) Then Editor.Controls("GridDrop").Dispose()
        Editor.Controls.Clear()
        Editor.ReadOnly = Column.IsReadOnly

        If Not ThisView.Initialising Then
            If Column.DropSql <> "" Then
                If Not IsNothing(ThisGrid.Controls("GridDrop")) Then ThisGrid.Controls("GridDrop").Dispose()

                Dim thisButton As MyButton = New MyButton
                thisButton.Name = "GridDrop"
                thisButton.Size = New Size(26, 18)
                thisButton.Location = New Point(Column.Width - thisButton.Width - 14, 0)
                thisButton.Image = My.Resources.combobox

                thisButton.Cursor = Cursors.Default

                thisButton.BackColor = Color.Transparent
                thisButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                thisButton.FlatAppearance.MouseOverBackColor = Color.Transparent
                thisButton.ImageAlign = ContentAlignment.MiddleCenter
                thisButton.TextImageRelation = TextImageRelation.Overlay
                thisButton.BringToFront()

                thisButton.Textbox = ThisGrid
                AddHandler thisButton.Click, AddressOf EditingButtonClick

                Editor.Controls.Add(thisButton)
            End If
        End If

    End Sub

    Private Sub EditingButtonClick(sender As Object, e As EventArgs)

        DrawGridDrop(CType(sender, MyButton).Textbox)

    End Sub


    Private Sub GridLeave(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ThisGrid As MyGrid = sender

        '############################
        '| Need to leave a selection in case of a menu option in a Dialog choice that uses the row
        '############################
        If Not CType(ThisGrid.Parent, MyView).Parent.Disposing Then

            ThisGrid.CurrentCell = Nothing

        End If

    End Sub

    Public Sub CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)

        If IsNothing(e) OrElse e.RowIndex > -1 Then

            OpenGrid(sender)

        End If

    End Sub

End Module
