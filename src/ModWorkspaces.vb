' Manages the main form's tabbed workspaces: each view opens in a panel named "Type.Id" inside the
' "Workspaces" container, and a strip of tab buttons switches between them or closes them. The
' front-most child of that container is treated as the current workspace throughout. That child
' sits at index 0 of its Controls collection, where BringToFront moves a control. A panel named
' "Background" sits behind all others. WorkSpaceButtons holds each opened workspace, and
' DrawWorkspaceBar rebuilds the whole tab strip from it after every open, switch or close. Option
' Compare Text makes the name and view-type string comparisons here case-insensitive.
Option Compare Text

Module ModWorkspaces
    ''' <summary>
    ''' Holds workspaces keyed by CStr of their handle. DrawWorkspace adds and CloseWorkspace
    ''' removes under that same key, and insertion order sets the tab order.
    ''' </summary>
    Public WorkSpaceButtons As New Collection
    Public OffsetX As Integer
    Public OffsetY As Integer
    ''' <summary>
    ''' New workspaces are added to this container, and WorkspaceBarClick looks workspaces up in it
    ''' by tab name.
    ''' </summary>
    Public WorkSpaces As MyWorkspace

    ''' <summary>
    ''' Shows the workspace for a view type and record Id, creating it the first time. A new
    ''' workspace gets its Title label (text from column 2 of the type's first Views row) and a
    ''' Detail label before DrawView fills it. The workspace that was in front is then hidden, the
    ''' ribbon is set from the workspace's first child view, and the tab strip is redrawn. A repeat
    ''' call with the same Type and Id only brings the existing panel forward.
    ''' </summary>
    Public Sub DrawWorkspace(Type As Integer, Id As Long, KeyId As Long)

        'Sets up a new workspace or brings an existing workspace with the same Id to the front
        Dim Background As MyWorkspace = FormWorkspaces.Controls("Workspaces").Controls("Background")
        Dim Title As MyLabel
        Dim Detail As MyLabel
        ' The ControlCollection string lookup yields Nothing when no child has this name, which is
        ' how an unopened workspace is detected.
        Dim Workspace As MyWorkspace = DirectCast(FormWorkspaces.Controls("Workspaces").Controls(Type & "." & Id), MyWorkspace)
        Dim PreviousWorkspace As MyWorkspace

        'Make the background form visible
        Background.Visible = True

        If IsNothing(Workspace) Then

            'Setup new workspace
            Workspace = New MyWorkspace
            WorkSpaces.Controls.Add(Workspace)
            ' The key is the handle as text; reading Handle forces the window handle to be created
            ' here.
            WorkSpaceButtons.Add(Workspace, CStr(CInt(Workspace.Handle)))

            'Declare all variables for the workspace such as ID, Key ID and Name
            '************************************************************************
            WorkSpace.Name = Type & "." & Id
            WorkSpace.Id = Id
            WorkSpace.KeyId = KeyId
            WorkSpace.Type = Type


            'Declare screen attributes for the workspace
            '***************************************
            WorkSpace.AutoScroll = True
            WorkSpace.BackColor = grey1
            'Establish a heading label on the Workspace form
            '***********************************************
            WorkSpace.Location = New Point(0, 0)
            ' Location is (0,0), so this fills the whole parent, and with all four anchors it then
            ' follows the parent's size.
            WorkSpace.Size = New Size(WorkSpace.Parent.Width, WorkSpace.Parent.Height - WorkSpace.Location.Y)
            WorkSpace.Anchor = AnchorStyles.Top + AnchorStyles.Bottom + AnchorStyles.Left + AnchorStyles.Right

            Title = New MyLabel
            WorkSpace.Controls.Add(Title)
            Title.Name = "Title"
            Title.Font = Segoe12
            Title.Size = New Size(600, 30)
            Title.Location = New Point(10, 0)
            Title.BackColor = grey1
            Title.TextAlign = ContentAlignment.MiddleLeft
            Title.Anchor = AnchorStyles.Top + AnchorStyles.Left
            Title.Text = Views(Type, 0, 2)
            Title.TabStop = False

            'Add details as to the type of view
            '***********************************
            Detail = New MyLabel
            WorkSpace.Controls.Add(Detail)
            Detail.Name = "Detail"
            Detail.Font = Segoe95
            Detail.Size = New Size(100, 30)
            ' With width 100 this leaves a 10 pixel gap at the right edge; a 900 wide workspace
            ' puts the label at x 790.
            Detail.Location = New Point(WorkSpace.Width - 110, 0)
            Detail.BackColor = grey1
            Detail.TextAlign = ContentAlignment.MiddleRight
            Detail.Anchor = AnchorStyles.Top + AnchorStyles.Right
            Detail.TabStop = False

            DrawView(Type, Id, KeyId, WorkSpace)


        End If

        ' This is read after any new panel was added, and Controls.Add appends at the back, so
        ' index 0 is still the workspace that was in front before this call.
        PreviousWorkspace = CType(FormWorkspaces.Controls("Workspaces").Controls(0), MyWorkspace)

        If Workspace.Name <> PreviousWorkspace.Name Then

            'Set previous workspace hidden and show current workspace
            'This could be the background screen (no current workspace open)
            Workspace.Visible = True
            Workspace.BringToFront()
            If Not IsNothing(PreviousWorkspace) Then
                PreviousWorkspace.Visible = False
            End If
        End If

        'Set the ribbon buttons to those required for this workspace
        SetRibbon(DirectCast(Workspace.Controls(0), MyView).Buttons)

        DrawWorkspaceBar()

    End Sub

    ''' <summary>
    ''' Closes workspaces from the front until only the Background panel is left. Each pass calls
    ''' CloseWorkspace with no sender, which closes an open child view or else the front workspace.
    ''' The loop stops early when a call returns Cancel (validation failed or the save was
    ''' cancelled), and the remaining workspaces stay open.
    ''' </summary>
    Function CloseWorkspaces() As MsgBoxResult

        'Close workspaces without saving anything as all sub views are closed as well
        Dim WorkspaceList As MyWorkspace = DirectCast(FormWorkspaces.Controls("Workspaces"), MyWorkspace)

        'There is always a background workspace, so make sure at leatst two visible before closing
        Do While WorkspaceList.Controls.Count > 1
            If CloseWorkspace(Nothing, Nothing) = MsgBoxResult.Cancel Then
                Return MsgBoxResult.Cancel
            End If
        Loop

        Return MsgBoxResult.Ok

    End Function

    ''' <summary>
    ''' Validates and saves the current view, then closes either its open child view or a whole
    ''' workspace, and returns the save result or Cancel. From a tab's close button, sender carries
    ''' the workspace to close; with no sender, as from CloseWorkspaces, the front workspace is
    ''' closed. The workspace behind it at index 1 is then shown, or the ribbon is cleared when that
    ''' is the Background panel.
    ''' </summary>
    Function CloseWorkspace(sender As Object, e As EventArgs) As MsgBoxResult

        Dim ClosingWorkspace As MyWorkspace = Nothing
        Dim PreviousWorkspace As MyWorkspace
        Dim WorkspaceList As MyWorkspace = DirectCast(FormWorkspaces.Controls("workspaces"), MyWorkspace)
        ' A tab's close button first brings its area to the front, as a click on the tab does.
        If Not IsNothing(sender) Then WorkspaceBarClick(sender.Parent, Nothing)
        Dim Child As MyView = GetCurrentChild()
        Dim View As MyView = GetCurrentView()
        ' Stays Cancel unless validation passes, so a failed validation reports Cancel to the
        ' caller.
        Dim Result As MsgBoxResult = MsgBoxResult.Cancel


        ' If validation fails, nothing is saved or closed and Cancel is returned.
        If ValidateView(View) Then

            Result = SaveView(True)
            If Result <> MsgBoxResult.Cancel Then

                ' An open child view is closed on its own; the workspace stays, and a further call
                ' is needed to close it.
                If Not IsNothing(Child) Then
                    CloseView(DirectCast(Child.Controls("Close"), MyButton), Nothing)

                Else


                    ' With only the Background panel left there is nothing to close.
                    If WorkspaceList.Controls.Count > 1 Then
                        ' A Nothing sender casts to Nothing, which leads to the fallback below.
                        Dim Close As MyButton = DirectCast(sender, MyButton)
                        If Not IsNothing(Close) Then
                            ClosingWorkspace = Close.Workspace
                        End If

                        If IsNothing(ClosingWorkspace) Then
                            'Will close current workspace on left if no workspace for save button found (ALT-F4 key combination)
                            ClosingWorkspace = DirectCast(WorkspaceList.Controls(0), MyWorkspace)
                        End If
                        ' After the tab click above, the closing workspace is in front, so index 1
                        ' is the one left showing once it goes.
                        PreviousWorkspace = DirectCast(WorkspaceList.Controls(1), MyWorkspace)

                        ' Removing the entry before DrawWorkspaceBar runs keeps the closed
                        ' workspace's tab from being rebuilt.
                        WorkSpaceButtons.Remove(CStr(CInt(ClosingWorkspace.Handle)))

                        If PreviousWorkspace.Name <> "Background" Then
                            Dim PreviousView As MyView = DirectCast(PreviousWorkspace.Controls(0), MyView)

                            'Show previous workspace
                            PreviousWorkspace.Visible = True
                            PreviousView.DefaultControl.Focus()
                            SetRibbon(PreviousView.Buttons)

                        Else
                            'for the case where we're closing the last workspace IE backround workspace left fully visible
                            SetRibbon("")
                        End If

                        ' Disposing removes the panel from its container, so index 0 then belongs
                        ' to the previous workspace, which DrawWorkspaceBar highlights.
                        ClosingWorkspace.Dispose()
                        DrawWorkspaceBar()
                    End If
                End If
            End If
        End If

        GC.Collect()

        Return Result

    End Function

    ''' <summary>
    ''' Calls GridDelete only when the view's default control is exactly a MyGrid; the GetType
    ''' comparison excludes subclasses, and any other control does nothing.
    ''' </summary>
    Public Sub DeleteRecord()
        'Delete the selected record on the current form
        Dim View As MyView
        Dim Control As Control

        View = GetCurrentView()

        Control = View.DefaultControl
        If View.DefaultControl.GetType Is GetType(MyGrid) Then
            GridDelete(DirectCast(Control, MyGrid))
        End If

    End Sub


    ''' <summary>
    ''' Starts a new record from the current view's default grid, driven by the grid's Views row:
    ''' column 6 picks the action and column 7 its parameter. Action 1 opens the view type in column
    ''' 7, either as a child view or as a new workspace with Id 1 keyed to the current view's Id.
    ''' Action 2 moves to the grid's new row and starts editing, and every other value does nothing.
    ''' </summary>
    Public Sub NewRecord()

        Dim View As MyView
        Dim Control As Control
        Dim Grid As MyGrid
        Dim Command As Integer
        Dim Param As Integer

        View = GetCurrentView()

        Control = View.DefaultControl
        If View.DefaultControl.GetType Is GetType(MyGrid) Then
            Grid = DirectCast(Control, MyGrid)
            Command = Views(View.Type, Grid.Index, 6)
            Param = Views(View.Type, Grid.Index, 7)

            Select Case Command
                Case 0
                    Exit Sub
                Case 1
                    ' The parameter may be negative, so its absolute value is used to read the
                    ' target type's first row.
                    If Views(Math.Abs(Param), 0, 0) = "ChildView" Then
                        DrawChildView(Param, 1, View.Id, View)
                    Else
                        DrawWorkspace(Param, 1, View.Id)
                    End If
                    Exit Sub
                Case 2
                Case 3
                    Exit Sub
                Case Else
                    Exit Sub
            End Select

            ' Only Case 2 reaches here, since every other branch exits.
            Grid.CurrentCell = Grid.Rows(Grid.NewRowIndex).Cells(0)
            Grid.BeginEdit(False)
        End If

    End Sub
    ''' <summary>
    ''' Handles a click on a tab, whose Name is the workspace name, by finding that workspace in
    ''' WorkSpaces. It switches only if that workspace is not already in front and the current view
    ''' passes validation. The new workspace is shown before the old one is hidden, and the strip is
    ''' then redrawn to move the highlight.
    ''' </summary>
    Private Sub WorkspaceBarClick(sender As Object, e As EventArgs)

        Dim WorkspaceButton As System.Windows.Forms.Button = DirectCast(sender, Button)
        Dim previousWorkspace As MyWorkspace = GetCurrentWorkspace()
        Dim nextWorkspace As MyWorkspace = DirectCast(WorkSpaces.Controls(WorkspaceButton.Name), MyWorkspace)
        Dim nextView As MyView = DirectCast(nextWorkspace.Controls(0), MyView)
        Dim view As MyView = GetCurrentView()

        If WorkspaceButton.Name = previousWorkspace.Name Then Exit Sub
        If Not ValidateView(view) Then Exit Sub

        SetRibbon(nextView.Buttons)

        ' The view's Initialising flag is true only while its workspace is being shown and brought
        ' forward.
        nextView.Initialising = True

        'Show workspace
        nextWorkspace.Visible = True
        nextWorkspace.BringToFront()

        nextView.Initialising = False
        nextView.DefaultControl.Focus()

        'Hide previous workspace
        previousWorkspace.Visible = False
        DrawWorkspaceBar()

    End Sub


    ''' <summary>
    ''' Refits the tabs whenever the strip is resized, including the size set while DrawWorkspaceBar
    ''' builds it.
    ''' </summary>
    Private Sub WorkspaceBarResize(sender As Object, e As System.EventArgs)
        ResizeWorkspaceButtons(DirectCast(sender, FlowLayoutPanel))
    End Sub

    ''' <summary>
    ''' Fits the tab buttons to the strip by summing each width plus 2. If the sum exceeds the strip
    ''' width minus 50, every tab is scaled by (strip width - 20) / sum; otherwise each is reset to
    ''' its text width plus 60. For example, an 820 wide strip with tabs summing to 1000 exceeds
    ''' 770, so the ratio is 800/1000 = 0.8 and a 200 wide tab becomes 160.
    ''' </summary>
    Public Sub ResizeWorkspaceButtons(OpenBar As FlowLayoutPanel)
        Dim TotalWidth As Long
        For Each c As Object In OpenBar.Controls
            TotalWidth = TotalWidth + c.Width + 2
        Next

        ' The TotalWidth > 0 test keeps an empty strip from dividing by zero.
        If TotalWidth > OpenBar.Width - 50 And TotalWidth > 0 Then
            Dim Ratio As Decimal
            Ratio = (OpenBar.Width - 20) / TotalWidth

            Dim c As Object
            For Each c In OpenBar.Controls
                Dim Width As Integer
                Width = c.Width
                ' The Decimal product is converted back to Integer for the Size, rounding to the
                ' nearest whole pixel.
                c.Size = New Size(Decimal.Multiply(Width, Ratio), c.Height)
            Next

        Else

            For Each c As Object In OpenBar.Controls
                Dim textSize As Size = TextRenderer.MeasureText(c.text, Segoe9)
                c.Size = New Size(textSize.Width + 60, c.height)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the tab strip from scratch, replacing the old "OpenBar" with a new FlowLayoutPanel;
    ''' the old bar is captured first and disposed only after the new one is in place. Each
    ''' workspace in WorkSpaceButtons whose name ends in a digit gets a button named after it,
    ''' carrying its title, an icon and a close button. The front workspace's button is then
    ''' restyled to blend into the page.
    ''' </summary>
    Sub DrawWorkspaceBar()

        Dim OldOpenBar As Panel = FormWorkspaces.Controls("OpenBar")
        Dim OpenBar As FlowLayoutPanel = New FlowLayoutPanel
        FormWorkspaces.Controls.Add(OpenBar)
        OpenBar.Name = "OpenBar"
        OpenBar.BackColor = grey4
        OpenBar.AutoSize = False
        OpenBar.AutoScroll = False
        OpenBar.WrapContents = False
        OpenBar.Size = New Size(FormWorkspaces.ClientSize.Width - 45, 32)
        OpenBar.Location = New Point(0, 121)
        OpenBar.FlowDirection = FlowDirection.LeftToRight
        OpenBar.Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Right
        OpenBar.Padding = New Padding(20, 0, 0, 0)
        AddHandler OpenBar.Resize, AddressOf WorkspaceBarResize

        Dim WorkspaceButton As MyButton
        Dim WorkspaceLabel As MyLabel

        ' Collection order is the order workspaces were opened, so tabs appear left to right in
        ' that order.
        For Each Workspace As MyWorkspace In WorkSpaceButtons

            ' Workspace names have the form Type.Id and end in a digit; this skips entries such as
            ' "Background".
            If IsNumeric(Right(Workspace.Name, 1)) Then
                WorkspaceButton = New MyButton
                WorkspaceLabel = DirectCast(Workspace.Controls("Title"), MyLabel)
                WorkspaceButton.Text = WorkspaceLabel.Text
                Dim Size As Size = TextRenderer.MeasureText(WorkspaceLabel.Text, Segoe9)
                WorkspaceButton.Name = Workspace.Name

                WorkspaceButton.AutoSize = False
                WorkspaceButton.AutoEllipsis = True
                WorkspaceButton.Font = Segoe9
                WorkspaceButton.Location = New Point(0, 0)
                ' Tabs start at text width plus 120; ResizeWorkspaceButtons below either scales
                ' these widths or resets them to text width plus 60.
                WorkspaceButton.Size = New Size(Size.Width + 120, 25)
                WorkspaceButton.TextAlign = ContentAlignment.MiddleLeft
                WorkspaceButton.FlatStyle = FlatStyle.Flat
                WorkspaceButton.FlatAppearance.BorderSize = 0
                WorkspaceButton.BackColor = grey2
                WorkspaceButton.ForeColor = grey8
                WorkspaceButton.Margin = New Padding(1, 6, 0, 0)
                WorkspaceButton.Padding = New Padding(0, 0, 10, 0)
                WorkspaceButton.FlatAppearance.MouseOverBackColor = Blue2
                WorkspaceButton.FlatAppearance.MouseDownBackColor = Blue3
                AddHandler WorkspaceButton.Click, AddressOf WorkspaceBarClick

                ' Column 17 of the type's first Views row names an image resource, and an empty
                ' entry falls back to the blank page icon.
                If Views(Workspace.Type, 0, 17) <> "" Then
                    Dim Image As Drawing.Bitmap
                    Image = CType(My.Resources.ResourceManager.GetObject(Views(Workspace.Type, 0, 17)), Drawing.Bitmap)
                    ' Icons taller than 16 are cropped, padded and scaled to 16 by 16; smaller
                    ' ones are only padded.
                    If Image.Height > 16 Then
                        Image = TrimImage(Image, 3, 0, 0, 4)
                        Image = PadImage(Image, 0, 0, 3, 0)
                        Image = ResizeImage(Image, New Size(16, 16), True)
                    Else
                        Image = TrimImage(Image, 0, 0, 0, 0)
                        Image = PadImage(Image, 0, 0, 2, 0)
                    End If

                    WorkspaceButton.Image = Image
                Else
                    WorkspaceButton.Image = My.Resources.blankpage16
                End If

                WorkspaceButton.BackgroundImageLayout = ImageLayout.Zoom
                WorkspaceButton.ImageAlign = ContentAlignment.TopLeft
                WorkspaceButton.TextImageRelation = TextImageRelation.ImageBeforeText

                Dim Close As MyButton
                Close = New MyButton
                Close.Size = New Size(25, 26)
                Close.Image = My.Resources.close
                Close.ImageAlign = ContentAlignment.MiddleCenter
                Close.BackColor = Color.Transparent
                Close.FlatAppearance.MouseDownBackColor = Blue2
                Close.FlatAppearance.MouseOverBackColor = Blue1
                ' Places the close button flush with the tab's right edge, and the right anchor
                ' keeps it there when ResizeWorkspaceButtons changes the tab width.
                Close.Location = New Point(WorkspaceButton.Size.Width - Close.Size.Width, 0)
                Close.Anchor = AnchorStyles.Top + AnchorStyles.Right
                ' CloseWorkspace reads this to know which workspace to close; the button's parent
                ' is the tab, which CloseWorkspace clicks first.
                Close.Workspace = Workspace
                AddHandler Close.Click, AddressOf CloseWorkspace
                WorkspaceButton.Controls.Add(Close)
                WorkspaceButton.BringToFront()
                OpenBar.Controls.Add(WorkspaceButton)

            End If

        Next

        Dim WorkspaceList As MyWorkspace = DirectCast(FormWorkspaces.Controls("WorkSpaces"), MyWorkspace)

        If Not IsNothing(WorkspaceList) Then
            If WorkspaceList.Controls.Count > 0 Then
                Dim CurrentWorkspace As MyWorkspace = DirectCast(WorkspaceList.Controls(0), MyWorkspace)
                If CurrentWorkspace.Name <> "Background" Then

                    'Make active button the same height as other buttons to look like it's combined with workspace page
                    WorkspaceButton = OpenBar.Controls.Item(CurrentWorkspace.Name)
                    WorkspaceButton.BackColor = grey1
                    ' Height 26 instead of 25, plus the workspace's background colour grey1, makes
                    ' this tab look joined to the page below; the matching hover colours keep that
                    ' look.
                    WorkspaceButton.Size = New Size(WorkspaceButton.Size.Width, 26)
                    WorkspaceButton.FlatAppearance.MouseDownBackColor = grey1
                    WorkspaceButton.FlatAppearance.MouseOverBackColor = grey1

                End If
            End If
        End If

        ' With tabs present the strip leaves 45 pixels free at the right of the form.
        If OpenBar.Controls.Count > 0 Then
            OpenBar.Size = New Size(FormWorkspaces.ClientSize.Width - 45, 32)
        Else
            OpenBar.Size = New Size(FormWorkspaces.ClientSize.Width, 32)
        End If

        ResizeWorkspaceButtons(OpenBar)
        OpenBar.BringToFront()
        If Not IsNothing(OldOpenBar) Then
            OldOpenBar.Dispose()
        End If

        OpenBar.Visible = False
    End Sub

    ''' <summary>
    ''' Index 0 holds the front-most child of the container, because BringToFront moves a control
    ''' there.
    ''' </summary>
    Function GetCurrentWorkspace() As MyWorkspace
        'Return the highest workspace on screen
        Return DirectCast(DirectCast(FormWorkspaces.Controls("Workspaces"), MyWorkspace).Controls(0), MyWorkspace)
    End Function

    ''' <summary>
    ''' Copies the front workspace's title onto its tab, then refits all tabs; it does nothing if
    ''' the workspace has no Title label.
    ''' </summary>
    Public Sub SyncWorkspaceButton()

        Dim Workspace As MyWorkspace = DirectCast(DirectCast(FormWorkspaces.Controls("Workspaces"), MyWorkspace).Controls(0), MyWorkspace)
        Dim Label As MyLabel = DirectCast(Workspace.Controls("Title"), MyLabel)
        Dim OpenBar As FlowLayoutPanel = FormWorkspaces.Controls("openbar")
        Dim Button As MyButton = OpenBar.Controls(Workspace.Name)
        If IsNothing(Label) Then Exit Sub
        Button.Text = Label.Text
        ResizeWorkspaceButtons(OpenBar)

    End Sub
    ''' <summary>
    ''' Reloads a workspace picked by column 11 of the view type's first Views row, when that entry
    ''' is greater than 1. The workspace's first child view is reloaded, then each MyGrid placed
    ''' directly on that view. The passed view is used only for its Type.
    ''' </summary>
    Public Sub RefreshWorkspace(View As MyView)

        Dim Workspace As MyWorkspace
        If Views(View.Type, 0, 11) > 1 Then
            Workspace = DirectCast(DirectCast(FormWorkspaces.Controls("Workspaces"), MyWorkspace).Controls(Views(View.Type, 0, 11)), MyWorkspace)
            If Not IsNothing(Workspace) Then
                View = DirectCast(Workspace.Controls(0), MyView)
                LoadView(View)
                For Each c As Control In View.Controls
                    If c.GetType Is GetType(MyGrid) Then
                        LoadGrid(DirectCast(c, MyGrid))
                    End If
                Next
            End If
        End If
    End Sub

End Module
