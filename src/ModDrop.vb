' Builds drop-down lists on a MyView. Each list is a MyDrop panel holding a MyDropGrid filled by
' SQL over the AdoNet connection, shown under a MyCombo (DrawDrop) or under a MyGrid's editing
' cell (DrawGridDrop), while LoadDropData prepares a combo's data without showing it. Hovering
' selects a row, and a click, Tab or Enter commits it: DropClick copies the row into same-named
' controls, and GridDropClick saves it to the target grid's table. DropLeave disposes a panel and
' its border once focus leaves it.
Option Compare Text

Imports System.Data
Imports System.Data.SqlClient

Module ModDrop

    ''' <summary>
    ''' Works as a toggle: if a panel named "Drop" plus the combo's name is already on the view it
    ''' is closed, otherwise a new list is opened. Initialising stays True for the whole call and is
    ''' lowered at the end through Panel.Combo, which is this combo in both branches.
    ''' </summary>
    Public Sub DrawDrop(Button As MyButton)

        Dim Combo As MyCombo
        Dim Panel As MyDrop
        Dim myView As MyView
        Dim Sql As String

        Combo = Button.Textbox
        myView = CType(Combo.Parent, MyView)
        Panel = myView.Controls("Drop" & Combo.Name)

        If Not GetConn() Then
            Exit Sub
        End If

        Combo.Focus()
        Combo.Initialising = True

        If IsNothing(Panel) Then

            Dim LastColumn As Integer
            Dim Grid As MyDropGrid
            Dim Border As MyView
            Dim TableData As New DataSet
            Dim DataAdapt As SqlDataAdapter

            Panel = New MyDrop
            Combo.Drop = Panel
            Panel.Combo = Combo

            Sql = Combo.Sql
            ' Every View.KeyId in the query, in any case, becomes the view's KeyId, so "WHERE k =
            ' View.KeyId" with KeyId 42 runs as "WHERE k = 42".
            Sql = Replace(Sql, "View.KeyId", CStr(myView.KeyId), 1, -1, vbTextCompare)

            DataAdapt = New SqlDataAdapter(Sql, AdoNet)
            DataAdapt.Fill(TableData, "Table")
            Dim Data = TableData.Tables.Item("Table")

            ' With no rows the panel is never named, added or shown, so the next call opens
            ' afresh.
            If Data.Rows.Count > 0 Then

                Panel.Name = "Drop" & Combo.Name

                ' Room above and below the combo, each less a 20-pixel margin.
                Dim TabTop = Combo.Location.Y - 20
                Dim TabBottom = myView.Height - (Combo.Location.Y + Combo.Height + 2) - 20
                Dim DropWidth = Combo.Width + 23
                ' One 21-pixel row per record, matching MyDropGrid's RowTemplate.Height, capped at
                ' ten rows: 4 rows give 84, 15 rows give 210.
                Dim DropHeight = Math.Min(21 * Data.Rows.Count, 210)
                Dim DropTop As Integer
                Dim DropLeft As Integer

                DropTop = Combo.Location.Y + Combo.Height + 5
                DropLeft = Combo.Location.X - 2

                ' The list goes below unless it is too tall for that room. It then flips above
                ' when there is more room above, trimmed to the whole rows that fit there, or else
                ' stays below, trimmed to the room below. Example: TabBottom 100, TabTop 150, 15
                ' rows: CInt(150 / 21) is 7, so the height is 147 and the top is Y - 152.
                If DropHeight > TabBottom Then
                    If TabTop > TabBottom Then
                        If DropHeight > TabTop Then
                            DropHeight = CInt(TabTop / 21) * 21
                        End If
                        DropTop = Combo.Location.Y - DropHeight - 5
                    Else
                        DropHeight = CInt(TabBottom / 21) * 21
                    End If
                End If

                Panel.Size = New Size(DropWidth, DropHeight)
                Panel.Location = New Point(DropLeft, DropTop)
                AddHandler Panel.Leave, AddressOf DropLeave

                Grid = New MyDropGrid

                Panel.Controls.Add(Grid)

                Grid.DefaultCellStyle.BackColor = grey1
                Grid.AlternatingRowsDefaultCellStyle.BackColor = grey1
                Grid.DataSource = TableData
                Grid.DataMember = "Table"
                Grid.Size = New Point(Panel.Width, Panel.Height)
                Grid.Location = New Point(0, 0)

                AddHandler Grid.CellClick, New DataGridViewCellEventHandler(AddressOf DropClick)
                AddHandler Grid.CellMouseEnter, New DataGridViewCellEventHandler(AddressOf CellEnter)
                AddHandler Grid.CellMouseLeave, New DataGridViewCellEventHandler(AddressOf CellLeave)

                LastColumn = Data.Columns.Count - 1

                ' AutoGenerateColumns is off, so one bound column is added per query column. Each
                ' column is as wide as the panel and only vertical scrolling exists, so only the
                ' first column is seen; the others still carry values for DropClick.
                For i As Integer = 0 To LastColumn

                    Dim myColumn As New MyDropColumn
                    Dim myCell As New MyDropCell

                    myColumn.DataPropertyName = Data.Columns(i).ColumnName
                    myColumn.CellTemplate = myCell
                    myColumn.Width = Combo.Width + 23
                    Grid.Columns.Add(myColumn)

                Next

                ' The border is a one-pixel grey frame around the panel; the panel is brought in
                ' front of it below, so only its edge shows.
                myView.Controls.Add(Panel)

                Border = New MyView With {
                    .Name = Panel.Name & "Border",
                    .Visible = False,
                    .BackColor = grey5,
                    .Size = New Size(Panel.Width + 2, Panel.Height + 2),
                    .Location = New Point(Panel.Left - 1, Panel.Top - 1)
                }

                myView.Controls.Add(Border)
                Border.BringToFront()

                Panel.Focus()
                Panel.Controls(0).Focus()

                ' Nothing starts selected unless a row matches below; MyDrop then selects the
                ' first or last row on Down or Up.
                Grid.ClearSelection()

                For Each Row As DataGridViewRow In Grid.Rows

                    ' String.Compare is case-sensitive, whatever Option Compare says.
                    If String.Compare(PDBNull(Row.Cells(0).Value, ""), Combo.Text) = 0 Then
                        Row.Cells(0).Selected = True
                        Exit For
                    End If
                Next

                Panel.BringToFront()
                Border.Visible = True
                Panel.Visible = True

            End If

        Else

            ' The border is removed only by DropLeave, which runs when the panel loses focus.
            Panel.Combo.Focus()
            Panel.Visible = False
            Panel.Dispose()

        End If

        Panel.Combo.Initialising = False

    End Sub

    ''' <summary>
    ''' Runs the same substituted query as DrawDrop but keeps the result on the combo: the table,
    ''' the first column as Items, and an unparented MyDropGrid whose handlers expect it to sit
    ''' inside a MyDrop with a Combo.
    ''' </summary>
    Public Sub LoadDropData(Combo As MyCombo)

        If Not GetConn() Then
            Exit Sub
        End If

        Dim Sql As String = Combo.Sql
        Dim Grid As MyDropGrid
        Dim myView As MyView
        Dim Table As DataTable
        Dim LastColumn As Integer

        Dim TableData As New DataSet
        Dim DataAdapt As SqlDataAdapter

        myView = CType(Combo.Parent, MyView)

        Sql = Replace(Sql, "View.KeyId", CStr(myView.KeyId), 1, -1, vbTextCompare)

        DataAdapt = New SqlDataAdapter(Sql, AdoNet)
        DataAdapt.Fill(TableData, "Table")
        Table = TableData.Tables.Item("Table")
        Combo.Table = Table

        If Table.Rows.Count > 0 Then
            ' An empty result leaves the earlier Items in place, and the first column must read as
            ' String.
            Combo.Items = (From myRow In Table Select myRow.Field(Of String)(0)).ToArray
        End If

        Grid = New MyDropGrid
        Grid.DataSource = TableData
        Grid.DataMember = "Table"
        ' Sized as in DrawDrop, so zero rows give a zero-height grid.
        Grid.Size = New Size(Combo.Width + 23, Math.Min(21 * Table.Rows.Count, 210))
        Grid.Location = New Point(0, 0)

        AddHandler Grid.CellClick, New DataGridViewCellEventHandler(AddressOf DropClick)
        AddHandler Grid.CellMouseEnter, New DataGridViewCellEventHandler(AddressOf CellEnter)
        AddHandler Grid.CellMouseLeave, New DataGridViewCellEventHandler(AddressOf CellLeave)

        LastColumn = Table.Columns.Count - 1

        For i As Integer = 0 To LastColumn

            Dim myColumn As New MyDropColumn
            Dim myCell As New MyDropCell

            myColumn.DataPropertyName = Table.Columns(i).ColumnName
            myColumn.CellTemplate = myCell
            myColumn.Width = Combo.Width + 23
            Grid.Columns.Add(myColumn)

        Next

        Combo.DropGrid = Grid

    End Sub

    ''' <summary>
    ''' Hovering selects the whole row, so a later click, Tab or Enter acts on the row under the
    ''' mouse.
    ''' </summary>
    Public Sub CellEnter(sender As Object, e As DataGridViewCellEventArgs)
        Dim myGrid As MyDropGrid = CType(sender, MyDropGrid)
        myGrid.Rows(e.RowIndex).Cells(0).Selected = True
    End Sub

    Public Sub CellLeave(sender As Object, e As DataGridViewCellEventArgs)
    End Sub

    ''' <summary>
    ''' Each column whose DataPropertyName names a control on the view writes the selected row's
    ''' value into it, with initialising raised and modified set. A selected row is required.
    ''' </summary>
    Public Sub DropClick(sender As Object, e As System.EventArgs)

        Dim myGrid = CType(sender, MyDropGrid)
        Dim myPanel = CType(myGrid.Parent, MyDrop)
        Dim myCombo = myPanel.Combo
        Dim myView = CType(myCombo.Parent, MyView)

        Dim myObj As Object
        Dim myValue As String

        myCombo.Initialising = True

        For i As Integer = 0 To myGrid.Columns.Count - 1

            myObj = myPanel.Parent.Controls(myGrid.Columns(i).DataPropertyName)

            If Not IsNothing(myObj) Then

                myValue = PDBNull(myGrid.SelectedRows(0).Cells(i).Value, "")

                Select Case myValue

                    Case "Copy From Client", "Copy From Informant", "Copy From Next Of Kin"

                        ' "Copy From Next Of Kin" gives the source prefix NextOfKin, and a combo
                        ' named InformantStreet1 gives the target prefix Informant, so
                        ' NextOfKinCity is copied into InformantCity.
                        Dim myName = Replace(Replace(myValue, "Copy From ", ""), " ", "")
                        Dim myAddress = Replace(myCombo.Name, "Street1", "")
                        Dim myFields As Object()

                        Select Case myCombo.Name
                            Case "Informant", "NextOfKin"
                                ' The leading comma gives an empty first field, so the bare
                                ' prefixed controls are copied too. Other combos copy only the
                                ' four address parts.
                                myFields = Split(",Relation,Email,Phone,Cell,Other,Street1,City,State,Zip", ",", -1, vbTextCompare)
                            Case Else
                                myFields = Split("Street1,City,State,Zip", ",", -1, vbTextCompare)
                        End Select

                        For j As Integer = 0 To UBound(myFields)
                            Dim myDropBox = myView.Controls.Item(myName & myFields(j))
                            Dim myTargetBox = myView.Controls.Item(myAddress & myFields(j))
                            With myTargetBox
                                .initialising = True
                                .text = myDropBox.text
                                .modified = True
                                .initialising = False
                            End With
                        Next

                    Case Else
                        With myObj
                            .initialising = True
                            .Text = myValue
                            .modified = True
                            .initialising = False

                        End With

                End Select

            End If

        Next

        ' Moving focus to the combo takes it off the panel, whose Leave handler disposes it.
        myCombo.Focus()
        myCombo.Initialising = False

    End Sub

    ''' <summary>
    ''' The parent is read before Dispose takes the panel off the view. Grid-cell lists are named
    ''' GridDrop and have no border, hence the check.
    ''' </summary>
    Public Sub DropLeave(sender As Object, e As System.EventArgs)

        Dim Drop As MyDrop = CType(sender, MyDrop)
        Dim myView As MyView = sender.parent

        Drop.Dispose()
        If Not IsNothing(myView.Controls(Drop.Name & "Border")) Then
            myView.Controls(Drop.Name & "Border").Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Fills the list from the column's DropSql as written, with no View.KeyId substitution. The
    ''' panel has no Combo; TargetGrid and TargetCell tell GridDropClick where the choice goes. The
    ''' cell must be in edit mode with a text box editing control.
    ''' </summary>
    Public Sub DrawGridDrop(Grid As MyGrid)

        Dim myCell = Grid.CurrentCell
        Dim myEdit = CType(Grid.EditingControl, DataGridViewTextBoxEditingControl)
        Dim myColumn = CType(myCell.OwningColumn, MyColumn)
        Dim myView = CType(Grid.Parent, MyView)
        Dim myGridPoints = myEdit.PointToScreen(myEdit.Location)
        Dim myViewPoints = myView.PointToScreen(myView.Location)

        If GetConn() Then

            Dim Table As DataTable
            Dim Panel As MyDrop
            Dim Grid2 As MyDropGrid
            Dim Data As New DataSet
            Dim DataAdapt As SqlDataAdapter

            DataAdapt = New SqlDataAdapter(myColumn.DropSql, AdoNet)
            DataAdapt.Fill(Data, "Table")
            Table = Data.Tables.Item("Table")

            Panel = New MyDrop
            myView.Controls.Add(Panel)
            Panel.Name = "GridDrop"
            Panel.BackColor = grey5
            Panel.Width = myColumn.Width - 10
            ' 21 pixels per row plus 2 for the one-pixel grey5 frame around the inner grid: 3 rows
            ' give 65.
            Panel.Height = Math.Min(21 * Table.Rows.Count + 2, 212)
            Panel.Left = myGridPoints.X - myViewPoints.X - 6

            ' Example: offset 400, height 107, view height 500. Since 400 + 47 + 107 = 554 exceeds
            ' 453, Top is 400 - 107 + 21 = 314, above the cell.
            If myGridPoints.Y - myViewPoints.Y + 47 + Panel.Height > myView.Height - 47 Then
                Panel.Top = myGridPoints.Y - myViewPoints.Y - Panel.Height + 21
            Else
                Panel.Top = myGridPoints.Y - myViewPoints.Y + 48
            End If

            Panel.MinimumSize = New Size(10, 10)

            Panel.TargetGrid = Grid
            Panel.TargetCell = Grid.CurrentCell
            AddHandler Panel.Leave, AddressOf DropLeave

            If Table.Rows.Count > 0 Then

                Grid2 = New MyDropGrid
                Panel.Controls.Add(Grid2)
                Grid2.DefaultCellStyle.Font = Segoe85

                Grid2.DataSource = Data
                Grid2.DataMember = "Table"
                Grid2.AllowUserToAddRows = False
                Grid2.Size = New Size(Panel.Width - 2, Panel.Height - 2)
                Grid2.Location = New Point(1, 1)

                AddHandler Grid2.CellMouseEnter, New DataGridViewCellEventHandler(AddressOf CellEnter)
                AddHandler Grid2.CellMouseLeave, New DataGridViewCellEventHandler(AddressOf CellLeave)
                AddHandler Grid2.Click, New EventHandler(AddressOf GridDropClick)

                For i As Integer = 0 To Table.Columns.Count - 1
                    Dim myColumn2 As New MyDropColumn
                    Dim myCell2 As New MyDropCell
                    myColumn2.DataPropertyName = Table.Columns(i).ColumnName
                    myColumn2.CellTemplate = myCell2
                    myColumn2.Width = Grid2.Width
                    Grid2.Columns.Add(myColumn2)
                Next

                For Each Rw As DataGridViewRow In Grid2.Rows

                    If String.Compare(PDBNull(Rw.Cells(0).Value, ""), myEdit.Text) = 0 Then
                        Rw.Cells(0).Selected = True
                        Exit For
                    End If
                Next

                Panel.BringToFront()

                Panel.Visible = True
                Panel.Focus()
                Grid2.Focus()

            Else
                ' An empty list shows nothing, as in DrawDrop.
                Panel.Dispose()
            End If

        End If

    End Sub

    Public Sub GridDropClick(sender As Object, e As EventArgs)

        Dim myGrid = CType(sender, MyDropGrid)
        Dim myPanel = CType(myGrid.Parent, MyDrop)
        Dim targetGrid = myPanel.TargetGrid
        Dim targetCell = myPanel.TargetCell
        Dim targetRow = targetCell.OwningRow
        Dim Table = CType(myGrid.DataSource, DataSet).Tables("Table")
        Dim CurrentRow = myGrid.CurrentCell.OwningRow.Index

        Dim myFieldsList As String = ""
        Dim myValuesList As String = ""
        Dim myColumnList As String = ""
        Dim mySQL As String = ""

        Dim myId As Int64 = CLng(PDBNull(targetRow.Cells("id").Value, 0))

        Dim myView = CType(targetGrid.Parent, MyView)

        If ModConnection.GetConn() Then

            Cursor.Current = Cursors.WaitCursor

            Dim myCommand As New SqlCommand()
            Dim myIndex As Integer = 0

            For Each cols As DataColumn In Table.Columns

                ' Columns Code and Name build "Code=@p0,Name=@p1", "@p0,@p1," and "Code,Name,".
                myFieldsList = myFieldsList & cols.ColumnName & "=@p" & myIndex & ","
                myValuesList = myValuesList & "@p" & myIndex & ","
                myColumnList = myColumnList & cols.ColumnName & ","
                ' Concatenating "" turns a DBNull field into empty text.
                myCommand.Parameters.AddWithValue("@p" & myIndex, CStr(Table.Rows(CurrentRow).Item(cols.ColumnName) & ""))
                myIndex += 1

            Next

            myFieldsList = Left(myFieldsList, Len(myFieldsList) - 1)
            myColumnList = "(" & myColumnList & "type, keyId)"
            myValuesList = "(" & myValuesList & targetGrid.Type & "," & myView.Id & ")"

            If myId = 0 Then
                mySQL = "INSERT INTO " & targetGrid.Table & myColumnList & " OUTPUT INSERTED.Id" _
                    & " VALUES " & myValuesList

            Else
                mySQL = "UPDATE " & targetGrid.Table & " SET " & myFieldsList & " WHERE Id =" & myId
            End If

            myCommand.CommandText = mySQL
            myCommand.Connection = AdoNet
            myCommand.ExecuteNonQuery()
            ' GridEnter is detached while the grid reloads and re-enters edit, then reattached.
            RemoveHandler targetGrid.Enter, AddressOf GridEnter

            Dim targetRowIndex = targetCell.RowIndex
            Dim targetColumnIndex = targetCell.ColumnIndex
            Dim firstDisplayed = targetGrid.FirstDisplayedScrollingRowIndex

            DataUpdated(CType(targetGrid.Parent, MyView))
            ModGrid.LoadGrid(targetGrid)

            targetGrid.FirstDisplayedScrollingRowIndex = firstDisplayed
            targetGrid.CurrentCell = targetGrid.Rows(targetRowIndex).Cells(targetColumnIndex)
            targetGrid.BeginEdit(True)

            myPanel.Dispose()
            AddHandler targetGrid.Enter, AddressOf GridEnter
            Cursor.Current = Cursors.Default

        End If

    End Sub

End Module
