''' <summary>
''' Read-only, single-selection, full-row list with 21-pixel rows and no headers that scrolls only
''' vertically. Users cannot add, delete or resize rows or columns, and columns are not generated
''' automatically, so callers add MyDropColumns themselves. Focus cues are never drawn. Tab or Enter
''' with a selected cell commits it and consumes the key: the grid calls DropClick when the parent
''' MyDrop has a Combo, otherwise GridDropClick. Escape disposes the parent panel and then lets the
''' key pass on. The key handling casts Parent to MyDrop, so the grid must sit inside one.
''' </summary>
Public Class MyDropGrid
    Inherits DataGridView

    Public Sub New()
        Me.ReadOnly = True
        TabStop = True

        MultiSelect = False
        StandardTab = True

        RowTemplate.Height = 21
        RowHeadersVisible = False

        AutoGenerateColumns = False

        AllowUserToDeleteRows = False
        AllowUserToAddRows = False
        AllowUserToResizeRows = False
        AllowUserToResizeColumns = False

        BackColor = Blue4
        GridColor = Blue4
        BackgroundColor = grey5
        BorderStyle = BorderStyle.None
        ScrollBars = ScrollBars.Vertical

        EnableHeadersVisualStyles = False
        CellBorderStyle = DataGridViewCellBorderStyle.None
        SelectionMode = DataGridViewSelectionMode.FullRowSelect

        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        Anchor = AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right + AnchorStyles.Top

        DefaultCellStyle.Font = Segoe8
        DefaultCellStyle.ForeColor = grey9
        DefaultCellStyle.BackColor = grey0
        DefaultCellStyle.SelectionBackColor = Blue2
        DefaultCellStyle.SelectionForeColor = Color.Black

        AlternatingRowsDefaultCellStyle.BackColor = grey0

        ColumnHeadersHeight = 25
        ColumnHeadersVisible = False
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
        ColumnHeadersDefaultCellStyle.ForeColor = grey9
        ColumnHeadersDefaultCellStyle.BackColor = grey4
        ColumnHeadersDefaultCellStyle.Font = Segoe9
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ColumnHeadersDefaultCellStyle.Padding = New Padding(8, 0, 0, 0)

        DoubleBuffered = True

    End Sub

    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim myPanel As MyDrop = CType(Parent, MyDrop)

        Select Case keyData
            Case Keys.Tab, Keys.Enter
                If SelectedCells.Count > 0 Then
                    If Not IsNothing(myPanel.Combo) Then
                        DropClick(Me, Nothing)
                    Else
                        GridDropClick(Me, Nothing)
                    End If
                    Return True
                End If
            Case Keys.Escape
                myPanel.Dispose()
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
