Option Compare Text
Imports System.Data.SqlClient
Module ModDialogs
    Public CurrentDialog As MyDialog

    ''' <summary>
    ''' Opens a folder browser owned by FormWorkspaces and writes the chosen path into the textbox
    ''' linked to the button. On OK the textbox is flagged Modified; SaveDialog only writes a data
    ''' control whose Modified is True, so this flag lets a picked path be saved. Focus returns to
    ''' the textbox whether the user confirms or cancels.
    ''' </summary>
    Public Sub DrawFolderDialog(ByVal Button As MyButton)
        Dim Textbox As MyText = Button.Textbox
        Dim fd As New FolderBrowserDialog

        If (fd.ShowDialog(FormWorkspaces) = DialogResult.OK) Then
            ' Return the file path the user selected.
            Button.Textbox.Text = fd.SelectedPath
            ' The selection is collapsed before SelectionStart is moved to Len(Text), which leaves
            ' the caret after the last character; a 12-character path puts it at 12.
            Textbox.SelectionLength = 0
            Textbox.SelectionStart = Len(Textbox.Text)
            Textbox.Modified = True
        Else
            ' On cancel the text is left as it was. A textbox that did not already hold focus gets
            ' its caret put at the start before Focus below; one that already held focus keeps its
            ' selection.
            If Not Textbox.ContainsFocus Then
                Textbox.SelectionLength = 0
                Textbox.SelectionStart = 0
            End If
        End If

        Textbox.Focus()

    End Sub
    ''' <summary>
    ''' Follows the same flow as DrawFolderDialog, but with a file picker, and it writes the full
    ''' FileName of the chosen file.
    ''' </summary>
    Public Sub DrawFileDialog(ByVal Button As MyButton)
        Dim Textbox As MyText = Button.Textbox
        Dim fd As New OpenFileDialog

        If (fd.ShowDialog(FormWorkspaces) = DialogResult.OK) Then
            Button.Textbox.Text = fd.FileName
            Textbox.SelectionLength = 0
            Textbox.SelectionStart = Len(Textbox.Text)
            Textbox.Modified = True
        Else
            If Not Textbox.ContainsFocus Then
                Textbox.SelectionLength = 0
                Textbox.SelectionStart = 0
            End If
        End If

        Textbox.Focus()

    End Sub
    ''' <summary>
    ''' Builds and shows a modal message box with a centred message, a footer strip and a button set
    ''' picked by Type, then returns the DialogResult from ShowDialog. The Select Case below
    ''' compares under Option Compare Text, so "ok" matches "OK". Any other Type gives a dialog with
    ''' no buttons. The buttons are named Ok, Yes, No and Cancel, which are the names DialogClick
    ''' maps to their Result.
    ''' </summary>
    Public Function DrawDialog(ByVal Type As String, ByVal Title As String, ByVal Text As String, ByVal Image As Image) As DialogResult
        Dim ImageHeight As Integer = 0, GreyImage As Bitmap, IconHandle As IntPtr

        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton

        ' A missing image falls back to the blank-page resource, so GreyscaleImage and GetHicon
        ' always get a bitmap.
        If IsNothing(Image) Then
            Image = My.Resources.blankpage16
        End If
        If Image.Height > 16 Then
            ImageHeight = 5

        End If

        GreyImage = GreyscaleImage(Image, False, 1, ImageHeight)
        IconHandle = GreyImage.GetHicon()
        ' The title gets a leading space, as in most of the dialogs below.
        Dialog.Text = " " & Title
        Dialog.Icon = Icon.FromHandle(IconHandle)

        ' The lookup by name expects the new MyDialog to already hold a control called Workspace.
        ' If it does not, Workspace is Nothing and the Add below fails.
        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As New MyView

        Workspace.Controls.Add(View)
        View.Name = "Default"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)


        Dim Message As New MyLabel
        View.Controls.Add(Message)
        Message.Text = Text
        Message.Font = Segoe105
        ' The label covers rows 0 to 130, and the footer added below starts at row 131 with a
        ' height of 46. The buttons at y 142 therefore sit inside the footer band.
        Message.Size = New Size(416, 131)
        Message.Location = New Point(0, 0)
        Message.BackColor = View.BackColor
        Message.TextAlign = ContentAlignment.MiddleCenter
        Message.BorderStyle = BorderStyle.None
        Message.BringToFront()

        ' The buttons are spaced 100 pixels apart, and the rightmost always sits at x 310.
        ' YesNoCancel fills x 110, 210 and 310, and YesNo uses only the right two slots.
        Select Case Type
            Case "OK"
                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "Ok"
                Button.Name = "Ok"
                Button.Location = New Point(310, 142)
                Button.Result = DialogResult.OK
            Case "YesNo"
                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "Yes"
                Button.Name = "Yes"
                Button.Location = New Point(210, 142)
                Button.Result = DialogResult.Yes

                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "No"
                Button.Name = "No"
                Button.Location = New Point(310, 142)
                Button.Result = DialogResult.No
            Case "YesNoCancel"
                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "Yes"
                Button.Name = "Yes"
                Button.Location = New Point(110, 142)
                Button.Result = DialogResult.Yes

                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "No"
                Button.Name = "No"
                Button.Location = New Point(210, 142)
                Button.Result = DialogResult.No

                Button = New MyDialogButton
                View.Controls.Add(Button)
                Button.Text = "Cancel"
                Button.Name = "Cancel"
                Button.Location = New Point(310, 142)
                Button.Result = DialogResult.Cancel
        End Select

        Dim Footer As New MyShape
        View.Controls.Add(Footer)
        Footer.Name = "Footer"
        ' SendToBack keeps the label and the buttons drawn above the footer strip.
        Footer.SendToBack()
        Footer.BackColor = grey3
        Footer.Size = New Size(416, 46)
        Footer.Location = New Point(0, 131)

        DrawDialog = Dialog.ShowDialog(FormWorkspaces)

    End Function
    ''' <summary>
    ''' Adds a 46-pixel strip across the bottom of the view, with a label named Message at its left.
    ''' Login and ChangePassword write their status into View.Controls("Message"), so any dialog
    ''' that uses them must call this first. For a view 177 pixels tall, the footer starts at y 131
    ''' and the message at y 142, the same row as the dialog buttons.
    ''' </summary>
    Public Sub DrawFooter(ByVal View As MyView)

        Dim Footer As New MyShape
        View.Controls.Add(Footer)
        Footer.Name = "Footer"
        Footer.SendToBack()
        Footer.BackColor = grey3
        Footer.Size = New Size(View.Width, 46)
        Footer.Location = New Point(0, View.Height - 46)


        Dim Message As New MyLabel
        View.Controls.Add(Message)
        Message.BringToFront()
        Message.Name = "Message"
        Message.BackColor = grey3
        Message.Size = New Size(190, 25)
        Message.Location = New Point(10, View.Height - 35)
        Message.TextAlign = ContentAlignment.MiddleLeft

    End Sub
    ''' <summary>
    ''' Opens the price list as a modeless window, so the caller is not blocked. It does nothing
    ''' while CurrentDialog is set, which keeps a second copy from opening. The window is placed 20
    ''' pixels in from the owner's bottom-right corner. With an owner at Left 100 and Width 1200,
    ''' Left becomes 100 + 1200 - 800 - 20 = 480 and OffsetX becomes 380. OffsetX and OffsetY hold
    ''' the position relative to the owner.
    ''' </summary>
    Public Sub DrawPriceDialog(ByVal Owner As Form)

        If IsNothing(CurrentDialog) Then
            Dim Dialog As New MyDialog
            Dim Button As New MyDialogButton
            Dim Image As Bitmap, IconHandle As IntPtr

            Image = My.Resources.pricetag16
            ' Images taller than 16 pixels are trimmed before being turned into an icon handle.
            ' The same step appears in DrawDatesDialog and DrawColorDialog.
            If Image.Height > 16 Then
                Image = TrimImage(Image, 2, 0, 2, 8)
            End If
            IconHandle = Image.GetHicon()

            Dialog.Width = 800
            Dialog.Height = 400
            Dialog.Text = " Price List"
            Dialog.Icon = Icon.FromHandle(IconHandle)
            Dialog.Left = Owner.Left + Owner.Width - Dialog.Width - 20
            Dialog.Top = Owner.Top + Owner.Height - Dialog.Height - 20
            Dialog.OffsetX = Dialog.Left - Owner.Left
            Dialog.OffsetY = Dialog.Top - Owner.Top
            Dialog.FormBorderStyle = FormBorderStyle.Sizable

            Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
            Dim View As MyView = DrawView(32, 0, 0, Workspace)
            ' The code relies on DrawView with 32 producing a grid named "pricing". If it does
            ' not, Grid is Nothing and the Shortcut assignment fails.
            Dim Grid As MyGrid = View.Controls("pricing")

            View.Name = "Dialog"
            View.BackColor = grey2
            ' CurrentDialog is set before Show, so a repeated call made while the window is open
            ' returns at the first check.
            CurrentDialog = Dialog

            Grid.Shortcut = DragShortcut
            Dialog.Show(Owner)
            ' The grid is resized only after Show, once the dialog has its final size.
            GridResize(Grid, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Shows a modal prompt with a status line, a progress bar and Update and Close buttons. The
    ''' result of ShowDialog is discarded. Because this also sets CurrentDialog, DrawPriceDialog
    ''' will not open a window until that field is cleared.
    ''' </summary>
    Public Sub DrawUpdateDialog()


        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr
        Dim Bar As ProgressBar

        Image = GreyscaleImage(My.Resources.update, False, 1, 5)
        IconHandle = Image.GetHicon()

        Dialog.Text = " Update"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(15, 0, 0, Workspace)

        View.Name = "Dialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)

        ' The code expects view type 15 to contain a LabelStatus control.
        View.Controls("LabelStatus").Text = "A newer version of the software is available, would you like to update now?"

        Bar = New ProgressBar
        View.Controls.Add(Bar)
        ' The name lets the bar be found later through View.Controls("ProgressBar").
        Bar.Name = "ProgressBar"
        Bar.Location = New Point(50, 75)
        Bar.Size = New Size(316, 21)

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Update"
        Button.Name = "Update"
        Button.Location = New Point(210, 142)
        ' DialogClick routes the button by its name "Update" to UpdateApplication, so this Result
        ' is not what closes the dialog.
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        ' The footer is added after the buttons but sent to the back inside DrawFooter, so the
        ' buttons stay visible.
        DrawFooter(View)
        CurrentDialog = Dialog
        Dialog.ShowDialog()
    End Sub

    Public Sub DrawPropertyDialog(ByVal Owner As Form)

    End Sub
    ''' <summary>
    ''' Shows a modal dialog built from view type 11, with Activate and Close buttons and an emptied
    ''' LabelStatus. Close sets a Cancel result through DialogClick.
    ''' </summary>
    Public Sub DrawActivateDialog()


        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr

        Image = GreyscaleImage(My.Resources.activate, False, 1, 5)
        IconHandle = Image.GetHicon()

        Dialog.Text = " Activate"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(11, 0, 0, Workspace)

        View.Name = "Dialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Activate"
        Button.Name = "Activate"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        View.Controls("LabelStatus").Text = ""
        DrawFooter(View)

        Dialog.ShowDialog()
    End Sub
    ''' <summary>
    ''' Shows a modal connection dialog from view type 12 and returns its DialogResult. The Connect
    ''' button is dispatched by name to SetConnection, and Close returns Cancel.
    ''' </summary>
    Public Function DrawConnectDialog() As DialogResult


        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr

        Image = GreyscaleImage(My.Resources.connect, False, 1, 4)
        IconHandle = Image.GetHicon()

        Dialog.Text = " Connect"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(12, 0, 0, Workspace)

        View.Name = "Dialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Connect"
        Button.Name = "Connect"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawConnectDialog = Dialog.ShowDialog()

    End Function
    ''' <summary>
    ''' Shows a modal date-range dialog from view type 18. Its Set Range button reaches SetRange,
    ''' which closes the dialog once either date field parses. The returned DialogResult is whatever
    ''' ShowDialog gives back.
    ''' </summary>
    Public Function DrawDatesDialog() As DialogResult

        Dim IconHandle As IntPtr
        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap

        ' The icon resource name is built from today's day of the month, so on the 7th it loads
        ' "calendar7".
        Image = My.Resources.ResourceManager.GetObject("calendar" & DateAndTime.Day(Now))
        If Image.Height > 16 Then
            Image = TrimImage(Image, 2, 0, 2, 8)
        End If
        IconHandle = Image.GetHicon()
        Dialog.Text = "Select Date Range"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(18, 0, 0, Workspace)

        View.Name = "Dialog"
        View.BackColor = grey2

        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)
        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Set Range"
        Button.Name = "Set Range"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawDatesDialog = Dialog.ShowDialog()

    End Function
    ''' <summary>
    ''' Shows the modal login dialog from view type 13 and returns its DialogResult. On success
    ''' Login sets OK, not the button's Yes, so callers should test for OK.
    ''' </summary>
    Public Function DrawLoginDialog() As DialogResult


        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr

        Image = GreyscaleImage(My.Resources.login, False, 1, 4)
        IconHandle = Image.GetHicon()
        Dialog.Text = "Login"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(13, 0, 0, Workspace)

        View.Name = "Dialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)

        ' The username is prefilled from the "Last User" key, which Login writes on success. When
        ' it is present, focus starts in the Password field.
        View.Controls("Username").Text = GetKey("Last User", "")
        If View.Controls("Username").Text <> "" Then
            View.Controls("Password").Select()
        End If

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Login"
        Button.Name = "Login"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawLoginDialog = Dialog.ShowDialog()
    End Function
    ''' <summary>
    ''' Shows a modal dialog from view type 14 with fields named current, new and verify. Its Change
    ''' button is dispatched by name to ChangePassword, which reports the outcome in the footer
    ''' Message label.
    ''' </summary>
    Public Function DrawChangePasswordDialog() As DialogResult
        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr

        Image = GreyscaleImage(My.Resources.login, False, 1, 4)
        IconHandle = Image.GetHicon()
        Dialog.Text = "Change Password"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(14, 0, 0, Workspace)
        View.Name = "Dialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)


        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Change"
        Button.Name = "Change"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawChangePasswordDialog = Dialog.ShowDialog()
    End Function
    Public Function DrawSharedFoldersDialog() As DialogResult


        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap, IconHandle As IntPtr

        Image = GreyscaleImage(My.Resources.sharedfolder, False, 1, 4)
        IconHandle = Image.GetHicon()
        Dialog.Text = "Shared Folders"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(16, 0, 0, Workspace)
        ' The view name "SaveDialog" matters in two places. SaveDialog disables this view's Save
        ' button after writing, and the CloseSave path in DialogClick finds the record view by
        ' this name.
        View.Name = "SaveDialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)


        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Save"
        Button.Name = "Save"
        Button.Location = New Point(210, 142)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(310, 142)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawSharedFoldersDialog = Dialog.ShowDialog()
    End Function
    ''' <summary>
    ''' Shows a fixed 432 by 255 colour dialog from view type 17 and returns its DialogResult. Save
    ''' is dispatched to SaveDialog with Prompt True.
    ''' </summary>
    Public Function DrawColorDialog() As DialogResult
        Dim Dialog As New MyDialog
        Dim Button As New MyDialogButton
        Dim Image As Bitmap = My.Resources.colors, IconHandle As IntPtr

        If Image.Height > 16 Then
            Image = TrimImage(Image, 2, 0, 2, 8)
        End If
        IconHandle = Image.GetHicon()
        Dialog.Width = 432
        Dialog.Height = 255

        Dialog.Text = " Set Color"
        Dialog.Icon = Icon.FromHandle(IconHandle)

        Dim Workspace As MyWorkspace = Dialog.Controls("Workspace")
        Dim View As MyView = DrawView(17, 0, 0, Workspace)
        View.Name = "SaveDialog"
        View.BackColor = grey2
        View.Location = New Point(0, 0)
        View.Size = New Size(Dialog.ClientSize.Width, Dialog.ClientSize.Height)


        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Save"
        Button.Name = "Save"
        ' The buttons are placed from the view's right edge using the button's own width. For a
        ' view 416 wide and buttons 90 wide, Close lands at 316 and Save at 216.
        Button.Location = New Point(View.Width - 110 - Button.Width, View.Height - 35)
        Button.Result = DialogResult.Yes

        Button = New MyDialogButton
        View.Controls.Add(Button)
        Button.Text = "Close"
        Button.Name = "Close"
        Button.Location = New Point(View.Width - 10 - Button.Width, View.Height - 35)
        Button.Result = DialogResult.Cancel

        DrawFooter(View)
        DrawColorDialog = Dialog.ShowDialog()
    End Function
    ''' <summary>
    ''' Draws a Yes/No/Cancel "Save the record?" panel over the given workspace instead of opening a
    ''' new window. If a view named YesNoCancel already exists, nothing is rebuilt. The panel is
    ''' anchored on all four sides, so it follows the workspace size.
    ''' </summary>
    Public Sub DrawSaveDialog(ByVal Workspace As MyWorkspace)

        Dim View As MyView = Workspace.Controls("YesNoCancel")
        Dim Button As MyDialogButton, Text As MyLabel

        If IsNothing(View) Then
            View = New MyView
            Workspace.Controls.Add(View)
            View.Name = "YesNoCancel"
            View.Size = Workspace.Size
            View.Location = New Point(0, 0)
            View.Anchor = AnchorStyles.Top + AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right

            Text = New MyLabel
            View.Controls.Add(Text)
            Text.Text = "Save the record?"
            Text.Font = Segoe105
            ' The label stops 46 pixels above the bottom to leave room for the footer drawn next.
            Text.Size = New Size(View.Width, View.Height - 46)
            Text.Location = New Point(0, 0)
            Text.BackColor = View.BackColor
            Text.TextAlign = ContentAlignment.MiddleCenter
            Text.BorderStyle = BorderStyle.None
            Text.BringToFront()

            DrawFooter(View)

            Button = New MyDialogButton
            View.Controls.Add(Button)
            Button.Text = "Yes"
            Button.Name = "CloseSave"
            ' The buttons are placed 306, 206 and 106 pixels from the right edge. In a 416-wide
            ' view this gives x 110, 210 and 310, the same layout as YesNoCancel in DrawDialog.
            Button.Location = New Point(View.Width - 306, View.Height - 35)
            Button.Result = DialogResult.Yes
            Button.BringToFront()

            Button = New MyDialogButton
            View.Controls.Add(Button)
            Button.Text = "No"
            Button.Name = "CloseNoSave"
            Button.Location = New Point(View.Width - 206, View.Height - 35)
            Button.Result = DialogResult.No
            Button.BringToFront()

            Button = New MyDialogButton
            View.Controls.Add(Button)
            Button.Text = "Cancel"
            Button.Name = "CloseCancel"
            Button.Location = New Point(View.Width - 106, View.Height - 35)
            Button.Result = DialogResult.Cancel
            Button.BringToFront()

            ' BringToFront puts the panel above the other views in the workspace.
            View.BringToFront()
        End If

    End Sub
    ''' <summary>
    ''' Handles dialog button clicks by walking up from the button to its view, then the workspace,
    ''' then the MyDialog. Each button must therefore sit directly in a view, inside a workspace,
    ''' inside a dialog form. The handler dispatches on the button Name, compared without regard to
    ''' case under Option Compare Text; a name not listed here does nothing. A wait cursor is shown
    ''' while the action runs and is reset at the end.
    ''' </summary>
    Public Sub DialogClick(sender As Object, e As EventArgs)
        Dim ClickButton As MyDialogButton = sender
        Dim Dialogview As MyView = ClickButton.Parent
        Dim Dialog As MyDialog = Dialogview.Parent.Parent
        Cursor.Current = Cursors.WaitCursor

        Select Case ClickButton.Name
            Case "Ok", "Cancel", "Close", "Yes", "No"
                ' Setting DialogResult on a form shown with ShowDialog closes it, and ShowDialog
                ' returns this value.
                Dialog.DialogResult = ClickButton.Result
            Case "Connect"
                SetConnection(Dialogview)
            Case "Login"
                Login(Dialogview)
            Case "Change"
                ChangePassword(Dialogview)
            Case "Update"
                UpdateApplication(Dialogview)
            Case "Save"
                SaveDialog(Dialogview, True)
            Case "CloseSave"
                ' CloseSave saves the sibling view named SaveDialog with Prompt False and then
                ' disposes the whole dialog.
                SaveDialog(Dialogview.Parent.Controls("SaveDialog"), False)
                Dialog.Dispose()
            Case "CloseNoSave"
                Dialogview.Changed = False
                Dialog.Dispose()
            Case "CloseCancel"
                ' Only the overlay panel is disposed, so the record stays open. The next
                ' DrawSaveDialog call builds a new panel because the name is free again.
                Dialogview.Dispose()
            Case "Restart"
                Application.Restart()
                ' Under Mono, Restart from a modal dialog starts the new process but leaves this one
                ' running; End finishes the exit as Restart does on Windows.
                End
            Case "Set Range"
                SetRange(Dialogview)

        End Select
        Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' Reads the begin and end fields and closes the dialog when at least one of them parses as a
    ''' date. With begin "1/2" and end empty, the dialog closes. Neither value is stored here.
    ''' </summary>
    Public Sub SetRange(View As MyView)

        Dim strbegin As String = View.Controls("begin").Text
        Dim strend As String = View.Controls("end").Text
        Dim Dialog As MyDialog = View.Parent.Parent
        If IsDate(strbegin) Or IsDate(strend) Then
            Dialog.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Checks the typed username and the SHA256 of the password against tblPeople through bound
    ''' parameters, taking the first match. On success it sets AppUser, stores "Last User", picks
    ''' the button set from UserType, opens the DefaultView workspace when that key is above 0,
    ''' refreshes the ribbon, and closes the dialog with OK. On failure it writes "Login Failed" to
    ''' the footer. When GetConn fails, nothing is shown.
    ''' </summary>
    Public Sub Login(ByVal View As MyView)

        Dim Dialog As MyDialog = View.Parent.Parent
        Dim Username As String = View.Controls("Username").Text
        Dim Password As String = View.Controls("Password").Text
        Dim strCriteria As String, cmdLogin As SqlCommand, Reader As SqlDataReader

        View.Controls("Message").Text = ""
        View.Controls("Message").ForeColor = Color.Maroon


        Cursor.Current = Cursors.WaitCursor

        If GetConn() Then
            strCriteria = "SELECT TOP 1 * FROM tblPeople WHERE username like @username AND password like @password"
            cmdLogin = New SqlCommand(strCriteria, AdoNet)
            ' Appending "" turns a Nothing value into an empty string, so AddWithValue always gets
            ' a string.
            cmdLogin.Parameters.AddWithValue("@username", Username & "")
            cmdLogin.Parameters.AddWithValue("@password", SHA256(Password) & "")
            Reader = cmdLogin.ExecuteReader
            Reader.Read()
            ' HasRows reports whether the query returned any row, whether or not Read found one.
            If Reader.HasRows Then
                Dim WorkSpace As Integer = GetKey("DefaultView", 0)
                AppUser = Username
                SetKey("Last User", Username)

                ' Under Option Compare Text this comparison ignores case.
                If PDBNull(Reader!UserType, "") = "Administrator" Then
                    EnabledButtons = LoggedInAdmin
                Else
                    EnabledButtons = LoggedIn
                End If

                If WorkSpace > 0 Then
                    DrawWorkspace(WorkSpace, 0, 0)
                End If
                SetRibbon("")
                Dialog.DialogResult = DialogResult.OK

            Else
                View.Controls("Message").Text = "Login Failed"
            End If
            Reader.Close()
        End If

    End Sub
    ''' <summary>
    ''' Runs its checks in this order: a connection exists, the new password is not blank, it equals
    ''' the verify field, and the current password matches for AppUser. Only then does it hash and
    ''' store the new one. Each outcome is reported in the footer Message label, and success turns
    ''' the text green.
    ''' </summary>
    Public Sub ChangePassword(ByVal View As MyView)

        Dim Current As String = View.Controls("current").Text
        Dim NewPassword As String = View.Controls("new").Text
        Dim Verify As String = View.Controls("verify").Text
        Dim strCriteria As String
        Dim cmdPassword As SqlCommand
        Dim Reader As SqlDataReader

        View.Controls("Message").Text = ""
        View.Controls("Message").ForeColor = Color.Maroon

        If GetConn() Then
            If NewPassword <> "" Then
                ' Under Option Compare Text this comparison ignores case, so "Secret" and "secret"
                ' count as matching. The stored hash is taken from NewPassword.
                If NewPassword = Verify Then
                    strCriteria = "SELECT TOP 1 * FROM tblPeople WHERE username like @username AND password like @password"
                    cmdPassword = New SqlCommand(strCriteria, AdoNet)
                    cmdPassword.Parameters.AddWithValue("@username", AppUser & "")
                    cmdPassword.Parameters.AddWithValue("@password", SHA256(Current) & "")
                    Reader = cmdPassword.ExecuteReader
                    Reader.Read()
                    If Reader.HasRows Then
                        ' The reader is closed before the UPDATE runs, because SqlClient refuses a
                        ' new command on a connection that still has an open reader.
                        Reader.Close()
                        strCriteria = "UPDATE tblPeople set password = @newpassword WHERE username like @username AND password like @password"
                        Dim cmd As New SqlCommand(strCriteria, AdoNet)
                        cmd.Parameters.AddWithValue("@newpassword", SHA256(NewPassword) & "")
                        cmd.Parameters.AddWithValue("@username", AppUser & "")
                        cmd.Parameters.AddWithValue("@password", SHA256(Current) & "")
                        cmd.ExecuteNonQuery()
                        View.Controls("Message").Text = "Password Changed"
                        View.Controls("Message").ForeColor = Color.DarkGreen
                    Else
                        Reader.Close()
                        View.Controls("Message").Text = "Login Failed"
                    End If
                Else
                    View.Controls("Message").Text = "Passwords do not match"
                End If

            Else
                View.Controls("Message").Text = "Password cannot be blank"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Logs out only when CloseWorkspaces returns Ok. Otherwise the buttons and ribbon stay in
    ''' their logged-in state. AppUser is not cleared here.
    ''' </summary>
    Public Sub Logout()
        If CloseWorkspaces() = MsgBoxResult.Ok Then
            EnabledButtons = LoggedOut
            SetRibbon("")
        End If
    End Sub
    ''' <summary>
    ''' Writes each modified data control of the view to the table given by Views(View.Type, 0, 3),
    ''' using an INSERT when View.Id is 1 and an UPDATE otherwise. It returns Yes whenever a
    ''' connection is available and Cancel when it is not. Controls with an empty name, a name
    ''' starting with "@", or Modified False are skipped.
    ''' </summary>
    Public Function SaveDialog(View As MyView, Prompt As Boolean) As MsgBoxResult


        Dim strValue As String = "", strName As String = "", strCriteria As String = "", strFields As String = "", strValueFields As String = "", strDescFields As String = ""

        Dim strtable As String = Views(View.Type, 0, 3)
        Dim intTypeId As Integer = Views(View.Type, 0, 12)
        Dim Workspace As MyWorkspace = View.Parent

        Dim Response As MsgBoxResult = MsgBoxResult.Yes
        If GetConn() Then
            Dim cmdSave As New SqlCommand("", AdoNet)

            SaveSettings(View)
            For Each c As Object In View.DataControls
                strName = c.Name
                If strName <> "" And Left(strName, 1) <> "@" And c.Modified = True Then
                    strValue = c.Text
                    If c.Tag = "password" Then strValue = SHA256(strValue)
                    ' Parameters are numbered from the current count, so they come out as @p0, @p1
                    ' and so on. Empty values are stored as DBNull, and controls tagged "password"
                    ' are stored as their SHA256 hash.
                    Dim strParam As String = "@p" & cmdSave.Parameters.Count
                    If String.IsNullOrEmpty(strValue) Then
                        cmdSave.Parameters.AddWithValue(strParam, DBNull.Value)
                    Else
                        cmdSave.Parameters.AddWithValue(strParam, strValue)
                    End If
                    strValueFields += strParam & ","
                    strDescFields += strName & ", "
                    strFields += (strName & "=" & strParam & ",")
                    c.modified = False

                End If
            Next
            If strFields <> "" Then
                ' This drops the trailing comma. For controls name and phone,
                ' "name=@p0,phone=@p1," becomes "name=@p0,phone=@p1".
                strFields = Left(strFields, Len(strFields) - 1)
                If View.Id = 1 Then
                    ' Only the INSERT wraps the lists and appends the type and keyId columns. With
                    ' a type id of 5 and a KeyId of 12 this gives (name, phone, type, keyId)
                    ' VALUES (@p0,@p1,5,12). OUTPUT INSERTED.Id returns the new row's id into
                    ' View.Id.
                    strDescFields = "(" & strDescFields & "type, keyId)"
                    strValueFields = "(" & strValueFields & intTypeId & "," & View.KeyId & ")"

                    strCriteria = "INSERT INTO " & Views(View.Type, 0, 3) & strDescFields & " OUTPUT INSERTED.Id VALUES " & strValueFields
                    cmdSave.CommandText = strCriteria
                    View.Id = CLng(cmdSave.ExecuteScalar())
                    View.Changed = False
                    ' The workspace name is rebuilt as Type.Id, for example "3.42".
                    Workspace.Name = Workspace.Type & "." & Workspace.Id

                    For Each Ctl As Object In View.Controls
                        If Ctl.GetType() Is GetType(MyGrid) Then
                            Dim Grid As MyGrid = Ctl
                            ' Grids in the view whose KeyId is 1 take the view's KeyId after the
                            ' insert.
                            If Grid.KeyId = 1 Then
                                Grid.KeyId = CInt(View.KeyId)
                            End If
                        End If
                    Next

                Else
                    strCriteria = "UPDATE " & strtable & " SET " & strFields & " WHERE id=" & View.Id
                    cmdSave.CommandText = strCriteria
                    cmdSave.ExecuteNonQuery()
                    View.Changed = False
                End If
                ' DataUpdated and RefreshView run only when at least one field was written.
                DataUpdated(View)

                RefreshView(True, Nothing)
            End If

            ' Changed is cleared even when nothing was modified. On views named SaveDialog, the
            ' Save button is disabled and greyed, so re-enabling it must happen elsewhere.
            View.Changed = False
            If View.Name = "SaveDialog" Then
                View.Controls("Save").Enabled = False
                View.Controls("Save").BackColor = grey4
            End If
            SaveDialog = Response
        Else
            SaveDialog = MsgBoxResult.Cancel
        End If

    End Function

End Module
