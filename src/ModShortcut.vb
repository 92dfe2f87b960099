' Builds and drives the right-click menus: each Draw routine creates one shared MyShortcut in a
' module field and wires its items to a click handler. Each Show routine enables items for the
' control under the cursor and opens the menu at the mouse. Each click handler finds its target
' control and runs the matching action. A Draw routine must run before its Show routine or
' handler, because the fields stay Nothing until then. Show routines store the target's window
' handle in ParentHandle, and most handlers turn it back into a control with Control.FromHandle.
' Option Compare Text makes the Select Case and InStr string matches here case-insensitive.
Option Compare Text

Imports System.Data.SqlClient

Module ModShortcut

    ''' <summary>
    ''' Each field holds one shared menu for a kind of control; it stays Nothing until its Draw
    ''' routine runs and is then reused on every showing.
    ''' </summary>
    Public GridShortcut, TextShortcut, CalendarShortcut, FloatingShortcut, EditShortcut, SearchShortcut, EventShortcut, DragShortcut As MyShortcut, TimeShortcut As MyShortcut
    Public ComboShortcut As MyShortcut

    ''' <summary>
    ''' Item order fixes the indexes that ShowComboShortcut relies on: 0 Undo, 1 Cut, 2 Copy, 3
    ''' Paste.
    ''' </summary>
    Public Sub DrawComboShortcut()

        ComboShortcut = New MyShortcut With {
            .Name = "Text",
            .ImageScalingSize = New Size(24, 24)
        }

        ComboShortcut.Items.Add("Undo", My.Resources.undo, AddressOf ComboShortcutClick)
        ComboShortcut.Items.Add("Cut", My.Resources.cutsmall, AddressOf ComboShortcutClick)
        ComboShortcut.Items.Add("Copy", My.Resources.copysmall, AddressOf ComboShortcutClick)
        ComboShortcut.Items.Add("Paste", My.Resources.pastesmall, AddressOf ComboShortcutClick)

    End Sub

    ''' <summary>
    ''' Sets each item's enabled state from the combo's undo history, its selection and the
    ''' clipboard, then shows the menu at the mouse position.
    ''' </summary>
    Public Sub ShowComboShortcut(Combo As MyCombo)

        ComboShortcut.ParentHandle = Combo.Handle
        ' Paste starts enabled so the tag checks below can only switch it off; a tag that is not
        ' listed leaves Paste on, whatever the clipboard holds.
        ComboShortcut.Items.Item(3).Enabled = True

        ComboShortcut.Items.Item(0).Enabled = Combo.CanUndo
        ' Cut and Copy need highlighted text, so a combo with an empty selection disables both.
        ComboShortcut.Items.Item(1).Enabled = Not Combo.SelectedText.Length = 0
        ComboShortcut.Items.Item(2).Enabled = Not Combo.SelectedText.Length = 0
        Dim ClipText As String = Clipboard.GetText
        ' Typed boxes allow pasting only text their type can parse: clipboard "42" keeps Paste on
        ' for a MoneyBox, while "abc" turns it off. DateBox and TimeBox test with IsDate instead.
        Select Case Combo.Tag
            Case "NumberBox"
                If Not IsNumeric(ClipText) Then ComboShortcut.Items.Item(3).Enabled = False
            Case "MoneyBox"
                If Not IsNumeric(ClipText) Then ComboShortcut.Items.Item(3).Enabled = False
            Case "DecimalBox"
                If Not IsNumeric(ClipText) Then ComboShortcut.Items.Item(3).Enabled = False
            Case "DateBox"
                If Not IsDate(ClipText) Then ComboShortcut.Items.Item(3).Enabled = False
            Case "TimeBox"
                If Not IsDate(ClipText) Then ComboShortcut.Items.Item(3).Enabled = False
        End Select

        ComboShortcut.Show(Cursor.Position)

    End Sub

    ''' <summary>
    ''' Finds the combo through the menu's SourceControl rather than ParentHandle, then runs the
    ''' clicked edit command on it.
    ''' </summary>
    Public Sub ComboShortcutClick(sender As Object, e As EventArgs)

        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim sourceMenu As ContextMenuStrip = CType(item.GetCurrentParent(), ContextMenuStrip)
        Dim Combo As MyCombo = CType(sourceMenu.SourceControl, MyCombo)
        ' CType of a missing SourceControl gives Nothing, so the click does nothing when no source
        ' control was recorded.
        If Not IsNothing(Combo) Then
            Select Case item.Text
                Case "Cut" : Combo.Cut()
                Case "Copy" : Combo.Copy()
                Case "Paste" : Combo.Paste()
                Case "Undo" : Combo.Undo()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Has the same four items in the same order as the combo menu, so ShowTextShortcut uses
    ''' indexes 0 to 3 the same way.
    ''' </summary>
    Public Sub DrawTextShortcut()

        TextShortcut = New MyShortcut With {
            .Name = "Text",
            .ImageScalingSize = New Size(24, 24)
        }

        TextShortcut.Items.Add("Undo", My.Resources.undo, AddressOf TextShortcutClick)
        TextShortcut.Items.Add("Cut", My.Resources.cutsmall, AddressOf TextShortcutClick)
        TextShortcut.Items.Add("Copy", My.Resources.copysmall, AddressOf TextShortcutClick)
        TextShortcut.Items.Add("Paste", My.Resources.pastesmall, AddressOf TextShortcutClick)

    End Sub

    Public Sub ShowTextShortcut(Text As MyText)

        TextShortcut.ParentHandle = Text.Handle
        TextShortcut.Items.Item(0).Enabled = Text.CanUndo
        TextShortcut.Items.Item(1).Enabled = Not Text.SelectedText.Length = 0
        TextShortcut.Items.Item(2).Enabled = Not Text.SelectedText.Length = 0
        Dim ClipText As String = Clipboard.GetText
        Select Case Text.Tag
            Case "TextBox"
                ' Len returns a character count that converts to Boolean, so any non-empty
                ' clipboard text enables Paste: "ab" gives 2, which is True, and empty text gives
                ' 0, which is False.
                TextShortcut.Items.Item(3).Enabled = Len(ClipText)
            Case "NumberBox", "MoneyBox", "DecimalBox"
                ' Numeric boxes allow Paste only for text IsNumeric accepts, e.g. "42" passes and
                ' "12a" fails.
                TextShortcut.Items.Item(3).Enabled = IsNumeric(ClipText)
            Case "DateBox", "TimeBox"
                TextShortcut.Items.Item(3).Enabled = IsDate(ClipText)
        End Select

        TextShortcut.Show(Cursor.Position)

    End Sub

    Public Sub TextShortcutClick(sender As Object, e As EventArgs)

        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim sourceMenu As ContextMenuStrip = CType(item.GetCurrentParent(), ContextMenuStrip)
        ' Declared as Object so that Cut, Copy, Paste and Undo bind late on either text type.
        ' Unlike the other handlers, this target comes from SourceControl, not ParentHandle.
        Dim Text As Object = sourceMenu.SourceControl

        Select Case item.Text
            Case "Cut" : Text.Cut()
            Case "Copy" : Text.Copy()
            Case "Paste" : Text.Paste()
            Case "Undo" : Text.Undo()
        End Select

    End Sub

    ''' <summary>
    ''' Menu for a grid shown inside a pop-up dialog: Select reuses the grid's double-click action
    ''' and Close disposes the dialog.
    ''' </summary>
    Public Sub DrawDragShortcut()

        DragShortcut = New MyShortcut With {
            .Name = "Drag",
            .Font = Segoe9,
            .ImageScalingSize = New Size(24, 24)
        }

        DragShortcut.Items.Add("Select", My.Resources.openfilesmall, AddressOf DragShortcutClick)
        DragShortcut.Items.Add("Close", My.Resources.closefilesmall, AddressOf DragShortcutClick)

    End Sub

    ''' <summary>
    ''' Relaxed delegate binding lets this handler take the clicked ToolStripMenuItem directly
    ''' instead of Object.
    ''' </summary>
    Public Sub DragShortcutClick(Button As ToolStripMenuItem, e As EventArgs)

        Dim Shortcut As MyShortcut = CType(Button.GetCurrentParent(), MyShortcut)
        ' CellDoubleClick always receives column 0, row 0 arguments, whichever cell is under the
        ' mouse.
        Dim Cell As DataGridViewCellEventArgs = New DataGridViewCellEventArgs(0, 0)
        Dim Grid As MyGrid = CType(Control.FromHandle(Shortcut.ParentHandle), MyGrid)
        ' Walks up from the grid through the view and the workspace to the dialog. This runs
        ' before the Select, so even a Select click needs this exact parent chain, or the cast
        ' throws.
        Dim Popup As MyDialog = CType(CType(CType(Grid.Parent, MyView).Parent, MyWorkspace).Parent, MyDialog)

        Select Case Button.Text
            Case "Select" : CellDoubleClick(Grid, Cell)
            Case "Close" : Popup.Dispose()
        End Select

    End Sub

    ''' <summary>
    ''' Builds a three-level cascade: 12 hour items, each with minute items for 00, 15, 30 and 45,
    ''' and each minute item ending in AM and PM leaves, 96 clickable times in all.
    ''' </summary>
    Public Sub DrawTimeShortcut()

        TimeShortcut = New MyShortcut With {
            .Name = "Time",
            .ShowImageMargin = False
        }
        For Hour As Integer = 1 To 12
            Dim ddTime As ToolStripMenuItem = New ToolStripMenuItem()
            ddTime.DropDown.DropShadowEnabled = False
            CType(ddTime.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
            ' Right pads single-digit hours to two characters so the labels line up: hour 7 gives
            ' " 7:00" and hour 12 gives "12:00".
            ddTime.Text = Right(" " & Hour, 2) & ":00"
            ddTime.Image = My.Resources.timebox
            For Minutes As Integer = 0 To 45 Step 15
                Dim ddMin As ToolStripMenuItem = New ToolStripMenuItem()
                ' An alpha of 10 makes the minute rows an almost transparent white.
                ddMin.BackColor = Color.FromArgb(10, 255, 255, 255)
                ddMin.DropDown.DropShadowEnabled = False
                CType(ddMin.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
                ddMin.ForeColor = grey9
                ' Minutes are zero-padded: 0 becomes "00" and 15 stays "15", so a leaf reads like
                ' "7:00 AM".
                ddMin.Text = Hour & ":" & Right("0" & Minutes, 2)
                ' Only the AM and PM leaves get the click handler; hour and minute items just open
                ' their submenus.
                Dim AM As ToolStripDropDownItem = ddMin.DropDownItems.Add(Hour & ":" & Right("0" & Minutes, 2) & " AM", Nothing, AddressOf TimeShortcutClick)
                AM.BackColor = grey0
                AM.ForeColor = grey9
                Dim PM As ToolStripDropDownItem = ddMin.DropDownItems.Add(Hour & ":" & Right("0" & Minutes, 2) & " PM", Nothing, AddressOf TimeShortcutClick)
                PM.BackColor = grey0
                PM.ForeColor = grey9
                ddTime.DropDownItems.Add(ddMin)
            Next
            TimeShortcut.Items.Add(ddTime)
        Next

    End Sub

    ''' <summary>
    ''' Writes the clicked time into the text box whose handle is in the time menu's ParentHandle,
    ''' so that handle must be set before the menu is shown.
    ''' </summary>
    Private Sub TimeShortcutClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim Text As MyText = Control.FromHandle(TimeShortcut.ParentHandle)
        ' A leaf's text is at most 8 characters, so Right keeps it whole: "12:45 PM" has 8
        ' characters and "7:15 AM" has 7.
        Text.Text = Right(Item.Text, 8)
        ' Clears any selection and puts the caret after the inserted time, then marks the box as
        ' modified and gives it focus.
        Text.SelectionLength = 0
        Text.SelectionStart = Len(Text.Text)
        Text.Modified = True
        Text.Focus()

    End Sub

    ''' <summary>
    ''' The item texts are also the commands GridShortcutClick switches on, so renaming an item
    ''' changes what it does.
    ''' </summary>
    Public Sub DrawGridShortcut()

        GridShortcut = New MyShortcut With {
            .Name = "List",
            .Font = Segoe9,
            .ImageScalingSize = New Size(24, 24)
        }

        GridShortcut.Items.Add("Open", My.Resources.openfilesmall, AddressOf GridShortcutClick)
        GridShortcut.Items.Add("New", My.Resources.newfilesmall, AddressOf GridShortcutClick)
        GridShortcut.Items.Add("Delete", My.Resources.deletfilesmall, AddressOf GridShortcutClick)
        GridShortcut.Items.Add("Close", My.Resources.closefilesmall, AddressOf GridShortcutClick)

    End Sub

    ''' <summary>
    ''' Only Open acts on the grid under the menu; New, Delete and Close call module routines that
    ''' take no grid argument.
    ''' </summary>
    Public Sub GridShortcutClick(Button As ToolStripMenuItem, e As EventArgs)

        Dim Shortcut As MyShortcut = CType(Button.GetCurrentParent(), MyShortcut)
        Dim Cell As DataGridViewCellEventArgs = New DataGridViewCellEventArgs(0, 0)
        Dim Grid As MyGrid = CType(Control.FromHandle(Shortcut.ParentHandle), MyGrid)

        Select Case Button.Text
            Case "New" : NewRecord()
            Case "Open" : CellDoubleClick(Grid, Cell)
            Case "Delete" : DeleteRecord()
            ' Passes Nothing for both event arguments because CloseWorkspace is called directly
            ' rather than raised by an event.
            Case "Close" : CloseWorkspace(Nothing, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' Indexes 0 to 3 match the text menu, followed by 4 New and 5 Delete, and ShowEditShortcut
    ''' addresses all six by position.
    ''' </summary>
    Public Sub DrawEditShortcut()

        EditShortcut = New MyShortcut With {
            .Name = "Edit",
            .ImageScalingSize = New Size(24, 24)
        }
        EditShortcut.Items.Add("Undo", My.Resources.undosmall, AddressOf EditShortcutClick)
        EditShortcut.Items.Add("Cut", My.Resources.cutsmall, AddressOf EditShortcutClick)
        EditShortcut.Items.Add("Copy", My.Resources.copysmall, AddressOf EditShortcutClick)
        EditShortcut.Items.Add("Paste", My.Resources.pastesmall, AddressOf EditShortcutClick)
        EditShortcut.Items.Add("New", My.Resources.newfilesmall, AddressOf EditShortcutClick)
        EditShortcut.Items.Add("Delete", My.Resources.deletfilesmall, AddressOf EditShortcutClick)

    End Sub

    ''' <summary>
    ''' Call this only while a grid cell is in edit mode with a text-box editor, since the editing
    ''' control is converted to DataGridViewTextBoxEditingControl and its handle is read.
    ''' </summary>
    Public Sub ShowEditShortcut(Grid As MyGrid)

        Dim Text As DataGridViewTextBoxEditingControl = Grid.EditingControl

        EditShortcut.ParentHandle = Text.Handle
        EditShortcut.Items.Item(0).Enabled = Text.CanUndo
        EditShortcut.Items.Item(1).Enabled = Not Text.SelectedText.Length = 0
        EditShortcut.Items.Item(2).Enabled = Not Text.SelectedText.Length = 0
        ' Len converts to Boolean, so any clipboard text enables Paste before the tag check below
        ' can switch it off for typed cells.
        EditShortcut.Items.Item(3).Enabled = Len(Clipboard.GetText)
        ' Searches Grid.Buttons for names wrapped in tildes, so "~New~Delete~" enables both items;
        ' the tildes stop one name from matching inside a longer one.
        EditShortcut.Items.Item(4).Enabled = InStr(Grid.Buttons, "~New~") <> 0
        EditShortcut.Items.Item(5).Enabled = InStr(Grid.Buttons, "~Delete~") <> 0

        Dim ClipText As String = Clipboard.GetText
        Select Case Text.Tag
            Case "NumberBox"
                If Not IsNumeric(ClipText) Then EditShortcut.Items.Item(3).Enabled = False
            Case "MoneyBox"
                If Not IsNumeric(ClipText) Then EditShortcut.Items.Item(3).Enabled = False
            Case "DecimalBox"
                If Not IsNumeric(ClipText) Then EditShortcut.Items.Item(3).Enabled = False
            Case "DateBox"
                If Not IsDate(ClipText) Then EditShortcut.Items.Item(3).Enabled = False
            Case "TimeBox"
                If Not IsDate(ClipText) Then EditShortcut.Items.Item(3).Enabled = False
        End Select

        EditShortcut.Show(Cursor.Position)

    End Sub

    ''' <summary>
    ''' Gets the grid's editing control back from the ParentHandle set by ShowEditShortcut and
    ''' applies edit commands to it; New and Delete go to the record routines.
    ''' </summary>
    Public Sub EditShortcutClick(sender As Object, e As EventArgs)

        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim Shortcut As MyShortcut = CType(item.GetCurrentParent(), MyShortcut)
        Dim Text As DataGridViewTextBoxEditingControl = Control.FromHandle(Shortcut.ParentHandle)
        Select Case item.Text
            Case "Cut" : Text.Cut()
            Case "Copy" : Text.Copy()
            Case "Paste" : Text.Paste()
            Case "Undo" : Text.Undo()
            Case "New" : NewRecord()
            Case "Delete" : DeleteRecord()
            Case "Close" : CloseWorkspace(Nothing, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' SearchShortcutClick expects this menu's ParentHandle to hold a MySearchText's handle by the
    ''' time an item is clicked.
    ''' </summary>
    Public Sub DrawSearchShortcut()

        SearchShortcut = New MyShortcut With {
            .Name = "Search",
            .ImageScalingSize = New Size(24, 24)
        }

        SearchShortcut.Items.Add("Undo", My.Resources.undo, AddressOf SearchShortcutClick)
        SearchShortcut.Items.Add("Cut", My.Resources.cutsmall, AddressOf SearchShortcutClick)
        SearchShortcut.Items.Add("Copy", My.Resources.copysmall, AddressOf SearchShortcutClick)
        SearchShortcut.Items.Add("Paste", My.Resources.pastesmall, AddressOf SearchShortcutClick)

    End Sub

    ''' <summary>
    ''' Converts ParentHandle back into the search box with Control.FromHandle and runs the clicked
    ''' edit command on it.
    ''' </summary>
    Public Sub SearchShortcutClick(sender As Object, e As EventArgs)

        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim Shortcut As MyShortcut = CType(item.GetCurrentParent(), MyShortcut)
        Dim Search As MySearchText = Control.FromHandle(Shortcut.ParentHandle)
        Select Case item.Text
            Case "Cut" : Search.Cut()
            Case "Copy" : Search.Copy()
            Case "Paste" : Search.Paste()
            Case "Undo" : Search.Undo()
        End Select

    End Sub

    ''' <summary>
    ''' Open, Delete and Close share one handler, which switches on the item text.
    ''' </summary>
    Public Sub DrawEventShortcut()

        EventShortcut = New MyShortcut With {
            .Name = "Event",
            .ImageScalingSize = New Size(24, 24)
        }
        EventShortcut.Items.Add("Open", My.Resources.openfilesmall, AddressOf EventShortcutClick)
        EventShortcut.Items.Add("Delete", My.Resources.deletfilesmall, AddressOf EventShortcutClick)
        EventShortcut.Items.Add("Close", My.Resources.closefilesmall, AddressOf EventShortcutClick)

    End Sub

    Public Sub EventShortcutClick(Button As ToolStripMenuItem, e As EventArgs)

        Select Case Button.Text
            Case "Close" : CloseWorkspace(Nothing, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' Creates a calendar menu with no items, then runs a query only when GetConn returns True.
    ''' </summary>
    Public Sub DrawCalendarShortcut()

        CalendarShortcut = New MyShortcut With {
            .Name = "Calendar",
            .ImageScalingSize = New Size(24, 24)
        }

        If GetConn() Then
            Try
                Dim Sql As String = "SELECT Value1 FROM tblGeneral WHERE deleted = 0 AND type = 8"
                Dim SqlCommand As SqlCommand = New SqlCommand(Sql, AdoNet)
                ' The reader is closed without reading any rows, and any exception is caught and
                ' ignored, so the menu is still created when the query fails.
                SqlCommand.ExecuteReader().Close()
            Catch ex As Exception
            End Try
        End If

    End Sub

End Module
