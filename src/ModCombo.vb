' Creates combo boxes on a MyView from the Views layout table and handles their typing, entry,
' right-click and validation. Visible combos get the four handlers below. ComboChanged
' autocompletes from Combo.Items and sets Modified. ComboValidated acts only when Modified is set:
' it matches the text against column 0 of Combo.Table and fills sibling controls named after its
' columns. Option Compare Text makes these string comparisons case-insensitive.
Option Compare Text

Module ModCombo

    Public Sub DrawComboBox(Index As Integer, View As MyView)
        Dim Label As MyLabel = DrawLabel(Index, View)
        Label.BringToFront()
        Dim Combo As New MyCombo
        View.Controls.Add(Combo)
        View.DataControls.Add(Combo)
        Label.ParentControl = Combo
        Combo.Tag = Views(View.Type, Index, Cols.Tag)
        Combo.Sql = CStr(Views(View.Type, Index, 14))
        Combo.Name = "" & Views(View.Type, Index, Cols.Reference)
        Combo.LimitToList = Views(View.Type, Index, 12)
        Combo.MaxLength = Views(View.Type, Index, 13)
        Combo.Visible = PNZ(Views(View.Type, Index, Cols.Visible), True) 'rare case
        Combo.Size = New Size(Views(View.Type, Index, Cols.Width) - 25, Views(View.Type, Index, Cols.Height) - 6)
        ' The combo is inset in its layout box: Width 200 and X 10 give a 175-wide combo at X 13.
        Combo.Location = New Point(Views(View.Type, Index, Cols.X) + 3, Views(View.Type, Index, Cols.Y) + 3)
        Combo.BringToFront()
        ' Hidden combos are only sized, named and added to DataControls; they get no handlers,
        ' borders or drop data.
        If PNZ(Views(View.Type, Index, Cols.Visible), True) = True Then 'TYPE=COMBOS
            AddHandler Combo.TextChanged, AddressOf ComboChanged
            AddHandler Combo.Enter, AddressOf ComboEnter
            AddHandler Combo.Validated, AddressOf ComboValidated
            AddHandler Combo.MouseUp, AddressOf ComboMouseup

            'Border
            Dim Border As New MyView
            ' Later Controls.Add calls place controls further back, so Border2, one pixel larger
            ' per side, shows as a grey5 outline behind a two-pixel band of the combo colour.
            Border.BackColor = Combo.BackColor
            Border.Size = New Size(Combo.Width + 4, Combo.Height + 4)
            Border.Location = New Point(Combo.Left - 2, Combo.Top - 2)
            View.Controls.Add(Border)

            Dim Border2 As New MyView
            Border2.BackColor = grey5
            Border2.Size = New Size(Combo.Width + 6, Combo.Height + 6)
            Border2.Location = New Point(Combo.Left - 3, Combo.Top - 3)
            View.Controls.Add(Border2)

            DrawOptionButton(Combo, View)
            LoadDropData(Combo)
        End If
    End Sub


    ''' <summary>
    ''' A match copies every column, column 0 included, into same-named controls on the combo's
    ''' parent and marks them modified. As a Validated handler its Boolean is discarded; False only
    ''' reaches direct callers.
    ''' </summary>
    Public Function ComboValidated(sender As Object, e As System.EventArgs) As Boolean
        If sender.GetType = GetType(MyCombo) Then
            Dim Combo As MyCombo = CType(sender, MyCombo)
            If Combo.Modified = True And Combo.Initialising = False Then
                ' Unmatched text, or any text when Table has no rows, refocuses the combo and
                ' shows a dialog instead of clearing fields.
                If Combo.LimitToList = 1 Then
                    For Each Row As DataRow In Combo.Table.Rows
                        If Combo.Text = PDBNull(Row(0), "") Then
                            For Each Column As DataColumn In Combo.Table.Columns
                                Dim x As Object = Combo.Parent.Controls(Column.ColumnName)
                                If IsNothing(x) = False Then
                                    x.Text = PDBNull(Row(Column), "")
                                    x.modified = True
                                End If
                            Next
                            Return True
                        End If
                    Next
                    'Real Value wasn't selected
                    Combo.Focus()
                    DrawDialog("Ok", "List", "Please choose something from the list.", My.Resources.list)
                    Return False
                Else
                    For Each Row As DataRow In Combo.Table.Rows
                        If Combo.Text = PDBNull(Row(0), "") Then
                            For Each Column As DataColumn In Combo.Table.Columns
                                Dim x As Object = Combo.Parent.Controls(Column.ColumnName)
                                If IsNothing(x) = False Then
                                    x.Text = PDBNull(Row(Column), "")
                                    x.modified = True
                                End If
                            Next
                            Return True
                        End If
                    Next
                    ' Free text is allowed here: dependent fields from column 1 on are blanked,
                    ' leaving column 0, the lookup key.
                    For I As Integer = 1 To Combo.Table.Columns.Count - 1
                        Dim x As Object = Combo.Parent.Controls(Combo.Table.Columns(I).ColumnName)
                        If IsNothing(x) = False Then
                            x.Text = ""
                            x.modified = True
                        End If
                    Next
                End If
            End If
        End If
        Return True
    End Function

    Private Sub ComboEnter(ByVal Combo As MyCombo, ByVal e As System.EventArgs)
        Dim View As MyView = Combo.Parent
        ' Skipped during view setup. Item 2 of TextShortcut is enabled only when the clipboard
        ' holds text.
        If View.Initialising = False Then
            SetRibbon(View.Buttons)
            View.DefaultControl = Combo
            If Clipboard.GetText() <> "" Then
                TextShortcut.Items(2).Enabled = True
            Else
                TextShortcut.Items(2).Enabled = False
            End If
        End If
    End Sub

    Private Sub ComboMouseup(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'MouseDown follows anything else
        'MouseUp follows only this
        Dim Combo As MyCombo = CType(sender, MyCombo)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowComboShortcut(Combo)
        End If
    End Sub

    Private Sub ComboChanged(ByVal Combo As MyCombo, ByVal e As System.EventArgs)
        Dim View As MyView = Combo.Parent
        ' Runs on every change, even during initialisation; only the autocomplete below is
        ' guarded.
        ViewChanged(View)

        If View.Initialising = False And Combo.Initialising = False Then
            ' Setting Combo.Text below raises TextChanged again; this flag makes that call skip
            ' the block.
            Combo.Initialising = True

            Dim I As Integer, X As String, Y As String
            Dim Start As Integer = Combo.SelectionStart
            ' Example: items Apple and Banana, caret at 1 after typing "b". Apple fails and the
            ' text is cut to "b"; Banana matches and the text becomes "Banana" with the caret back
            ' at 1. Without a match the text ends cut at the caret.
            For I = 0 To UBound(Combo.Items)
                X = Left(Combo.Items(I), Start)
                Y = Left(Combo.Text, Start)
                If Y = X And Combo.Text <> "" And Y <> "" Then
                    Combo.Text = Combo.Items(I)
                    Exit For
                Else
                    Combo.Text = Left(Combo.Text, Start)
                End If
            Next
            Combo.SelectionStart = Start
            Combo.Initialising = False
            Combo.Modified = True
        End If
    End Sub

End Module
