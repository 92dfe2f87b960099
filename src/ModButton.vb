Option Compare Text
Imports System.Drawing.Drawing2D

Module ModButton

    ''' <summary>
    ''' Create a button and load its properties from a row of Views
    ''' </summary>
    Sub DrawButton(ByVal Index As Integer, View As MyView)
        ' Negative values in the row count from the far edge. A width or height below 1 stretches
        ' the button to the view's far edge, and the number says how far short of it to stop.
        Dim Button As New MyButton
        View.Controls.Add(Button) '--------Add the button to the form
        Dim Width = CInt(Views(View.Type, Index, Cols.Width)) '----Load the button's properties
        Dim Height = CInt(Views(View.Type, Index, Cols.Height))
        Dim X = CInt(Views(View.Type, Index, Cols.X))
        Dim Y = CInt(Views(View.Type, Index, Cols.Y))
        ' With a view 400 high, a button 30 high and Y = -10, Y becomes 360, so the button's
        ' bottom sits 10 px above the view's bottom. X and Y are worked out first because the
        ' stretch sums below use them.
        If Y < 0 Then Y = View.Height - Height + Y '--Bottom to top
        If X < 0 Then X = View.Width - Width + X '----Right to left
        ' With a view 500 wide, X = 20 and Width = -40, the width becomes 443.
        If Width < 1 Then Width = View.Width - X + 3 + Width '--Left to right
        If Height < 1 Then Height = View.Height - Y + 3 + Height '--Top to bottom
        Button.Font = Segoe85 '-------Set the button font
        Button.TabStop = True '------Get the button added to the tab order
        Button.Name = Views(View.Type, Index, Cols.Text)
        Button.Text = Views(View.Type, Index, Cols.Text)
        Button.Size = New Size(Width, Height)
        Button.Location = New Point(X, Y)
        Button.FlatAppearance.BorderSize = PNZ(Views(View.Type, Index, 12), 1) 'Buttons need a white border or an image with a transparent background
        Button.FlatAppearance.BorderColor = Views(View.Type, Index, 13)
        Button.BackColor = Views(View.Type, Index, 6)
        Button.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
        Button.BringToFront()
        AddHandler Button.Click, AddressOf ButtonClick
    End Sub

    ''' <summary>
    ''' Handle a click on the back, save, delete etc buttons
    ''' </summary>
    Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim Validated As Boolean = True
        ' Option Compare Text makes Select Case ignore case, so "activate" also matches
        ' "Activate".
        Dim Name = Replace(CType(sender, MyButton).Name, vbCrLf, " ", , , vbTextCompare) 'Button names may contain a newline character
        Dim View = GetCurrentView()
        ' With no current view, Validated stays True and the action still runs.
        If Not IsNothing(View) Then Validated = ValidateView(View) 'Processes the action
        If Validated = True Then
            ' Runs on every validated click, even when the name matches no case below.
            LoadArrays()
            Select Case Name
                Case "Launch"
                    Process.Start(Application.StartupPath & "\Resources\Launcher.exe")
                Case "activate"
                    DrawActivateDialog()
                Case "Connect"
                    DrawConnectDialog()
                Case "Security"
                    DrawWorkspace(0, 100000, 0) 'id is 0, mode is system
                Case "Colors"
                    DrawColorDialog()
                Case "Update"
                    CheckForUpdate(True)
                Case "About"
                    DrawDialog("OK", "About", AppName & vbCrLf & "Version " & AppVersion & vbCrLf & "© Evvevex Software", My.Resources.about)
                Case "New"
                    NewRecord()
                Case "Close"
                    FormWorkspaces.Close()
                Case "Refresh"
                    RefreshView(True, Nothing)
                Case "Delete"
                    DeleteRecord()
                Case "Save"
                    SaveView(False) 'False - close the workspace
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Add an OptionButton to a textbox that can be clicked to open a dropdown list of dates, times, colors or options, or to populate a textbox
    ''' </summary>
    Sub DrawOptionButton(ByVal Text As Object, ByVal View As MyView) '--Text is the textbox to modify
        ' Only these tags get a picker button. Other textboxes are left alone. The tag test
        ' ignores case.
        Select Case Text.tag
            Case "timebox", "filebox", "folderbox", "datebox", "combobox"
                Dim Button As New MyButton
                View.Controls.Add(Button)
                Button.Textbox = Text 'Used to access the textbox
                Button.Name = Text.tag '---------------Used to pick the click action
                Button.TabStop = True
                ' A textbox 20 high at Y = 50 gets a button 26 high from Y = 47 to 73, overhanging
                ' it by 3 px above and below.
                Button.Size = New Size(20, Text.height + 6) '--Make a square button
                Button.Location = New Point(Text.Location.X + Text.Width + 2, Text.Location.Y - 3) '----Position button on right of textbox
                Button.BackColor = View.BackColor
                Button.ImageAlign = ContentAlignment.MiddleCenter
                Button.FlatStyle = FlatStyle.Flat '-----------Make the button flat
                Button.FlatAppearance.BorderSize = 1 '-------Make the button's border visible
                Button.FlatAppearance.BorderColor = grey6
                Button.FlatAppearance.MouseOverBackColor = Blue2
                Button.FlatAppearance.MouseDownBackColor = Blue3
                'Add an image
                If Text.tag = "datebox" Then
                    ' Picks a resource named after the day of the month, such as "calendar17" on
                    ' the 17th, so one image is needed for each day from 1 to 31.
                    Dim i = CType(My.Resources.ResourceManager.GetObject("calendar" & DateAndTime.Day(Now)), Bitmap)
                    i = TrimImage(i, 0, 0, 0, 6) '----Trim off unwanted border
                    i = PadImage(i, 0, 3, 1, 3) '-----Pad image with transparent border
                    Button.BackgroundImageLayout = ImageLayout.Zoom '----Stretch image to fill space
                    Button.BackgroundImage = i
                Else
                    ' The resource name is the tag itself, so each tag needs an image of the same
                    ' name.
                    Button.Image = My.Resources.ResourceManager.GetObject(Text.tag) '--Extract the image from resources
                End If
                ' A textbox anchored Top, Left and Right stretches, so its button is anchored Right to
                ' follow the textbox's right edge. Any other anchor value keeps the button's default
                ' anchor.
                Select Case Text.anchor
                    Case AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
                        Button.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    Case AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                        Button.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                    Case AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                        Button.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
                End Select
                AddHandler Button.Click, AddressOf OptionButtonClick
                Button.BringToFront()
                ' Lets the textbox reach its button, as MyCombo does when the down arrow opens the
                ' dropdown.
                Text.OptionButton = Button
        End Select
    End Sub

    ''' <summary>
    ''' The click action for a textbox's option button
    ''' </summary>
    Sub OptionButtonClick(ByVal Button As MyButton, ByVal e As EventArgs)
        Dim Text As Object = Button.Textbox
        Dim View As MyView = Button.Parent
        Dim Validated As Boolean = False
        ' Validation is skipped when the textbox is the view's default control.
        If View.DefaultControl.Handle = Button.Textbox.Handle Then 'If the view has just been activated
            Validated = True
        Else
            Validated = ValidateView(Button.Parent) 'Processes the action
        End If
        If Validated = True Then
            ' The compare ignores case, so "Folderbox" matches the lowercase tag set in
            ' DrawOptionButton.
            Select Case Button.Name
                Case "Folderbox"
                    DrawFolderDialog(Button)
                Case "Filebox"
                    DrawFileDialog(Button)
                Case "combobox"
                    DrawDrop(Button)
                Case "Timebox"
                    TimeShortcut.ParentHandle = Button.Textbox.Handle
                    TimeShortcut.Show(Button, New Point(0, 0))
                    ' Puts the caret at the start of the textbox when it does not already hold
                    ' focus.
                    If Text.ContainsFocus = False Then
                        Text.SelectionStart = 0
                        Text.SelectionLength = 0
                        Text.Focus()
                    End If
            End Select
        End If
    End Sub

End Module
