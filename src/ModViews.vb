' Builds, fills, shows and saves data-entry views (MyView) inside workspaces, driven by the Views
' table: row 0 of a view type holds its settings and rows 1 onward describe its controls, with the
' kind in column 0 and the name in column 1. DrawView and DrawChildView create a view once, then
' DrawControls lays it out and LoadView fills it. LoadView reads one record through the query from
' GetViewSql, and LoadSettings then fills controls whose names start with "@" from stored keys.
' Edits reach ViewChanged, which sets Changed and adds a Save button. SaveView gathers changed
' views and SaveRecord inserts or updates them, with Id 1 marking a record not yet saved. Option
' Compare Text makes every string "=", "<>" and Select Case in the module case-insensitive.
Option Compare Text

Module ModViews
    ''' <summary>
    ''' Runs when the view's own surface is clicked and moves focus back to its DefaultControl. Does
    ''' nothing when the view has no default control.
    ''' </summary>
    Public Sub ViewClick(sender As Object, e As System.EventArgs)
        Dim View As MyView = sender
        If IsNothing(View.DefaultControl) = False Then View.DefaultControl.Focus()
    End Sub

    ''' <summary>
    ''' Switches the workspace to the view whose tab was clicked. The button sits in the "ViewBar"
    ''' panel, which DrawViewBar adds to the workspace, so Parent.Parent is the workspace.
    ''' </summary>
    Public Sub ViewBarClick(sender As Object, e As System.EventArgs)
        Dim Button As MyButton = sender
        Dim CurView As MyView = GetCurrentView()
        Dim Workspace As MyWorkspace = Button.Parent.Parent
        Dim Form As Form = Workspace.TopLevelControl

        ' Clicking the tab of the view already shown does nothing and does not prompt to save.
        If CurView.Name = Button.Name Then Exit Sub
        ' SaveView may ask whether to save. Cancel keeps the current view, while Yes or No go on
        ' to switch.
        If SaveView() = Windows.Forms.DialogResult.Cancel Then Exit Sub

        ' Layout is held until the new view is drawn and the old one hidden, so the form lays
        ' itself out once rather than after each step.
        Form.SuspendLayout()
        ' The button's Name is the view type number as text, set in DrawViewBar, and is converted
        ' to the Integer Type parameter here.
        DrawView(Button.Name, Workspace.Id, Workspace.KeyId, Button.Parent.Parent)
        Form.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the view of the given type in the workspace and returns it. Each view is a child
    ''' control named by its type number, so the first call creates and lays it out and later calls
    ''' reuse it and only reload its record.
    ''' </summary>
    Public Function DrawView(Type As Integer, Id As Long, KeyId As Long, Workspace As MyWorkspace) As MyView
        Dim CurView As MyView = Workspace.CurrentView
        ' Controls(name) returns Nothing when no control has that name, and that is what selects
        ' the creation branch below.
        Dim View As MyView = Workspace.Controls(CStr(Type))

        If IsNothing(View) Then 'Create new one

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            View = New MyView

            Workspace.Controls.Add(View)
            ' Kept True while the view is built so that change events raised during drawing and
            ' filling are ignored by ViewChanged.
            View.Initialising = True
            View.Id = Id
            View.Name = Type
            View.Type = Type
            View.KeyId = KeyId
            ' Columns 20–23 of row 0 hold left, top, width and height. For the size, the value
            ' passed with each column is the space left past the location: in a 1000-wide
            ' workspace a view at X 200 gets 800.
            View.Location = New Point(PNZ(Views(Type, 0, 20), 0), PNZ(Views(Type, 0, 21), 0))
            View.Size = New Size(PNZ(Views(Type, 0, 22), Workspace.Width - View.Location.X), PNZ(Views(Type, 0, 23), Workspace.Height - View.Location.Y))
            ' Anchored on all four sides so the view stretches with the workspace.
            View.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' Column 18 is the view's ribbon button list as "~name~" tokens, which SetButton edits
            ' later.
            View.Buttons = Views(Type, 0, 18)
            View.TemplateType = Views(Type, 0, 4)
            View.AllowDrop = Views(Type, 0, 7)
            AddHandler View.Click, AddressOf ViewClick
            AddHandler View.DragOver, AddressOf ViewDragEnter
            AddHandler View.GiveFeedback, AddressOf ViewDragFeedback
            AddHandler View.DragDrop, AddressOf ViewDragDrop
            ' A new record has nothing to create from, so the "new" button is taken off its ribbon
            ' list.
            If Id = 1 Then SetButton(View, "new", 0)
            DrawControls(View)
            ' A positive column 5 selects the row of ViewBars that holds this view's tab bar. The
            ' bar is drawn only when the view is created.
            If Views(Type, 0, 5) > 0 Then DrawViewBar(View, Views(Type, 0, 5))
            ' The control named in column 16 receives focus whenever the view is shown or clicked.
            ' If no control matches, the lookup yields Nothing and the focus calls are skipped.
            View.DefaultControl = View.Controls(Views(Type, 0, 16))
        End If

        ' This runs for new and reused views alike, so every switch reloads the record from the
        ' database.
        View.Initialising = True
        LoadView(View)
        View.Initialising = False
        ' CurrentView is set before SetViewBar and SetRibbon so both act on the view now being
        ' shown.
        Workspace.CurrentView = View
        SetViewBar(View)
        SetRibbon(View.Buttons)

        View.Visible = True
        View.BringToFront()
        If Not IsNothing(View.DefaultControl) Then View.DefaultControl.Focus()

        ' The previous view is hidden only after the new one is visible and in front, and only if
        ' it is a different control, so redrawing the current type does not hide it.
        If Not IsNothing(CurView) Then
            If CurView.Name <> View.Name Then
                CurView.Visible = False
            End If
        End If

        Return View
    End Function

    ''' <summary>
    ''' Copies the text of the field control named in column 6 into the workspace's "Title" label. A
    ''' column value of "0" or empty means the view has no title field.
    ''' </summary>
    Public Sub SetTitle(View As MyView)
        Dim FieldName As String = Views(View.Type, 0, 6)

        If FieldName <> "0" And FieldName <> "" Then

            Dim Control As MyLabel = View.Parent.Controls("Title")
            Dim FieldControl As MyText = View.Controls(Views(View.Type, 0, 6))

            Control.Text = FieldControl.Text
        End If
    End Sub

    ''' <summary>
    ''' VB's And evaluates both validators even when the first one fails. The result is True only
    ''' when both pass for the default control.
    ''' </summary>
    Public Function ValidateView(View As MyView) As Boolean
        If TextValidated(View.DefaultControl, Nothing) And ComboValidated(View.DefaultControl, Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens a child panel inside a parent view. It is always named "Child", so a parent holds at
    ''' most one, and later calls only show the existing child again.
    ''' </summary>
    Public Sub DrawChildView(iView As Integer, Id As Long, KeyId As Long, View As MyView)
        Dim Child As MyView = View.Controls("Child")

        If IsNothing(Child) Then
            'Create new one

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Child = New MyView

            View.Controls.Add(Child)
            Child.Id = Id
            Child.Type = iView
            Child.KeyId = KeyId
            Child.Name = "Child"
            Child.AutoScroll = True
            Child.BackColor = grey2
            Child.Initialising = True
            Child.BorderStyle = BorderStyle.None
            Child.Buttons = Views(iView, 0, 18)
            Child.AutoScroll = False
            ' Column 19 gives the child's anchor, which the outline and border shapes below copy.
            Child.Anchor = Views(iView, 0, 19)

            ' Negative or zero geometry is measured from the parent's far edges. For a parent
            ' 800×600 with x −300, y −10, w 0 and h 200, this gives y = 600−200−10 = 390, x = 500,
            ' w = 800−500+0 = 300 and h = 200. y is resolved before h, so a negative y combined
            ' with h < 1 uses the raw h.
            Dim x As Integer = Views(iView, 0, 20) : Dim y As Integer = Views(iView, 0, 21)
            Dim w As Integer = Views(iView, 0, 22) : Dim h As Integer = Views(iView, 0, 23)
            If y < 0 Then y = View.Height - h + y
            If x < 0 Then x = View.Width + x
            If w < 1 Then w = View.Size.Width - x + w
            If h < 1 Then h = View.Size.Height - y + h

            Child.Size = New Size(w, h)
            Child.Location = New Point(x, y)

            ' A 25-pixel header strip across the top, with the title label and close button placed
            ' over it.
            Dim Border As New MyShape
            Child.Controls.Add(Border)
            Border.BackColor = grey3
            Border.Location = New Point(1, 1)
            Border.Size = New Size(Child.Width - 2, 25)
            Border.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

            Dim Title As New MyLabel
            Child.Controls.Add(Title)
            Title.BackColor = Border.BackColor
            Title.ForeColor = grey9
            Title.Font = Segoe9
            Title.Location = New Point(11, 2)
            Title.Size = New Size(Child.Width - 20, 23)
            Title.Text = Views(iView, 0, 1)
            Title.BringToFront()
            Title.TextAlign = ContentAlignment.MiddleLeft

            Dim Close As New MyButton
            Child.Controls.Add(Close)
            Close.Name = "Close"
            Close.BackColor = Border.BackColor
            Close.ForeColor = grey9
            Close.Text = ""
            Close.TabStop = False
            Close.BackgroundImageLayout = ImageLayout.Zoom
            Close.Image = My.Resources.close
            Close.Size = New Size(45, 24)
            Close.Location = New Point(Child.Width - Close.Width - 1, 1)
            Close.Font = New Font("Segoe UI", 10)
            Close.TextAlign = ContentAlignment.MiddleCenter
            Close.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Close.FlatStyle = FlatStyle.Flat
            Close.FlatAppearance.BorderSize = 0
            Close.FlatAppearance.MouseOverBackColor = Blue4
            Close.FlatAppearance.MouseDownBackColor = Blue5
            Close.BringToFront()
            ' Closing goes through CloseView, which returns focus and the ribbon to the parent
            ' before disposing the child.
            AddHandler Close.Click, AddressOf CloseView
            DrawControls(Child)
            ' Initialising is still True here, so filling the child's controls does not mark it
            ' changed.
            LoadView(Child)

            Child.DefaultControl = Child.Controls(Views(iView, 0, 16))

            ' New controls are added at the back of the z-order. Outline is sent back first and
            ' Border2 is added after it, so the full-size grey5 Border2 lies behind the inset
            ' grey2 Outline and shows as a one-pixel frame.
            Dim Outline As New MyShape
            Child.Controls.Add(Outline)
            Outline.BackColor = grey2
            Outline.Location = New Point(1, 1)
            Outline.Size = New Size(Child.Width - 2, Child.Height - 2)
            Outline.Anchor = Child.Anchor
            Outline.SendToBack()

            Dim Border2 As New MyShape
            Child.Controls.Add(Border2)
            Border2.BackColor = grey5
            Border2.Location = New Point(0, 0)
            Border2.Size = New Size(Child.Width, Child.Height)
            Border2.Anchor = Child.Anchor
        End If

        'Show the View
        Child.Visible = True
        Child.BringToFront()
        Child.DefaultControl.Focus()
        Child.Initialising = False
        SetRibbon(Child.Buttons)
        ' The parent's DefaultControl becomes the child, so clicks and SaveView validation target
        ' the child. The parent's old default is kept in PreviousControl for CloseView to restore.
        Child.PreviousControl = View.DefaultControl
        View.DefaultControl = Child
    End Sub

    ''' <summary>
    ''' Builds the tab strip for a view from ViewBars(Bar, 1..20, 0), where each non-empty slot
    ''' holds a view type. The strip goes into the view's parent, where ViewBarClick and SetViewBar
    ''' find it under the name "ViewBar".
    ''' </summary>
    Public Sub DrawViewBar(View As MyView, Bar As Integer)
        Dim w As Integer = 0
        Dim ButtonWidth As Integer = 120

        Dim BarPanel As New FlowLayoutPanel
        View.Parent.Controls.Add(BarPanel)
        BarPanel.Name = "ViewBar"
        BarPanel.BackColor = grey1
        BarPanel.AutoSize = False
        BarPanel.AutoScroll = False
        BarPanel.WrapContents = False
        BarPanel.Size = New Size(900, 32)
        ' Only a starting position. The panel is resized and placed again after the buttons are
        ' counted.
        BarPanel.Location = New Point(View.Width - 920, 0)
        BarPanel.FlowDirection = FlowDirection.RightToLeft
        BarPanel.Padding = New Padding(0, 0, 0, 0)

        ' Slots are added from 20 down to 1 into a right-to-left flow, so the first one added sits
        ' at the right. On screen the tabs therefore read slot 1 to slot 20 from left to right.
        For i As Integer = 20 To 1 Step -1
            If ViewBars(Bar, i, 0) <> "" Then
                Dim B As New MyButton
                BarPanel.Controls.Add(B)
                ' The caption comes from the target view type's column 1, and the Name holds the
                ' type so that a click can open it.
                B.Text = Views(ViewBars(Bar, i, 0), 0, 1)
                B.Name = ViewBars(Bar, i, 0)
                B.Type = View.Type
                B.View = View
                B.Workspace = View.Parent
                B.BackColor = grey3
                B.ForeColor = grey9
                B.Font = Segoe9
                B.Size = New Drawing.Size(ButtonWidth, 25)
                B.TextAlign = ContentAlignment.MiddleCenter
                B.FlatStyle = FlatStyle.Flat
                B.FlatAppearance.BorderSize = 0
                B.Margin = New Padding(1, 6, 0, 0)
                B.FlatAppearance.MouseOverBackColor = Blue2
                B.FlatAppearance.MouseDownBackColor = Blue3
                B.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                AddHandler B.Click, AddressOf ViewBarClick
                ' Each tab counts as its 120-pixel width plus 2 for spacing. Three tabs give w =
                ' 366 and a panel 376 pixels wide.
                w = w + ButtonWidth + 2
            End If
        Next
        BarPanel.Size = New Size(w + 10, 32)
        ' A 0 in slot 0 pins the strip to the top-left corner. Any other value right-aligns it 20
        ' pixels in from the view's right edge.
        If ViewBars(Bar, 0, 0) = 0 Then
            BarPanel.Location = New Point(0, 0)
            BarPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Else
            BarPanel.Location = New Point(View.Width - BarPanel.Width - 20, 0)
            BarPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        End If
        BarPanel.BringToFront()
    End Sub

    ''' <summary>
    ''' Restyles the tab strip so the current view's tab looks joined to the view. Every tab is
    ''' reset to its idle colours and 25-pixel height, and then the current one takes the view's
    ''' back colour for all states and one extra pixel of height. Views whose column 0 is
    ''' "ChildView" are skipped.
    ''' </summary>
    Public Sub SetViewBar(View As MyView)
        Dim Bar As FlowLayoutPanel = View.Parent.Controls("ViewBar")

        If Not IsNothing(Bar) And Views(View.Type, 0, 0) <> "ChildView" Then
            Dim c As Color = View.BackColor
            For Each Button As Button In Bar.Controls
                Button.BackColor = grey3
                Button.FlatAppearance.MouseOverBackColor = Blue2
                Button.FlatAppearance.MouseDownBackColor = Blue3
                Button.Size = New Size(Button.Size.Width, 25)
                Button.Enabled = True
            Next
            ' The tab is found by the view type as text, matching the Name given in DrawViewBar.
            Dim Current As Button = Bar.Controls(CStr(View.Type))
            Current.BackColor = c
            Current.FlatAppearance.MouseOverBackColor = c
            Current.FlatAppearance.MouseDownBackColor = c
            Current.Size = New Size(Current.Size.Width, 26)
        End If
    End Sub

    ''' <summary>
    ''' Edits the view's "~name~" button list in place. The token is always removed first and then
    ''' re-added at the end when State asks for it, so it never appears twice. Example:
    ''' "~save~~new~" with ("Save", 1) becomes "~new~~save~".
    ''' </summary>
    Public Sub SetButton(View As MyView, Button As String, State As Integer)
        Button = "~" & LCase(Button) & "~"
        ' The whole list is lowercased so tokens match whatever casing the caller used.
        View.Buttons = LCase(View.Buttons)
        View.Buttons = Replace(View.Buttons, Button, "", , , vbTextCompare)

        Select Case State
            Case 0 'Remove

            Case 1 'Add
                View.Buttons = View.Buttons & Button
            Case 2 'Only Add if it was defined at design time
                ' The design-time list in column 18 decides whether a button that was removed,
                ' such as "new", may come back.
                If InStr(Views(View.Type, 0, 18), Button, vbTextCompare) Then
                    View.Buttons = View.Buttons & Button
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Closes the current workspace's child panel. The parent's earlier default control and its
    ''' ribbon come back first, and disposing the child removes it from the parent, so the next
    ''' DrawChildView builds it anew.
    ''' </summary>
    Public Sub CloseView(sender As Object, e As System.EventArgs)
        Dim View As MyView = GetCurrentView()
        Dim Child As MyView = GetCurrentChild()

        If IsNothing(View) = False Then
            View.DefaultControl = Child.PreviousControl
            If IsNothing(View.DefaultControl) = False Then View.DefaultControl.Focus()
            SetRibbon(View.Buttons)
        End If
        Child.Dispose()
    End Sub

    ''' <summary>
    ''' Stores the current view's type under the "DefaultView" key, and ClearDefaultView resets that
    ''' key to 0.
    ''' </summary>
    Public Sub SetDefaultView()
        Dim View As MyView = GetCurrentView()
        SetKey("DefaultView", View.Type)
    End Sub

    Public Sub ClearDefaultView()
        SetKey("DefaultView", 0)
    End Sub

    ''' <summary>
    ''' Takes the first workspace in the "Workspaces" panel and that workspace's first child. Index
    ''' 0 is the front of the z-order, so the result is the view most recently brought to front.
    ''' Returns Nothing when either collection is empty.
    ''' </summary>
    Public Function GetCurrentView() As MyView
        Dim Panel As MyWorkspace = FormWorkspaces.Controls("Workspaces")

        If Panel.Controls.Count > 0 Then
            Dim Workspace As MyWorkspace = Panel.Controls(0)

            If Workspace.Controls.Count > 0 Then
                Return Workspace.Controls(0)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the current view has no child panel open.
    ''' </summary>
    Public Function GetCurrentChild() As MyView
        Return GetCurrentView.Controls("Child")
    End Function

    ''' <summary>
    ''' Reloads a view, the current one by default, after giving SaveView a chance to save. SaveView
    ''' returns Yes also when nothing changed, so the reload is skipped only on No or Cancel.
    ''' </summary>
    Public Sub RefreshView(Optional RefreshGrid As Boolean = True, Optional View As MyView = Nothing)
        If IsNothing(View) Then
            View = GetCurrentView()
        End If

        ' SaveView's own Yes path calls RefreshView again. That inner call finds no changed views,
        ' since SaveRecord clears Changed, so it reloads without prompting.
        If SaveView() = vbYes Then
            View.Initialising = True
            LoadView(View)
            If RefreshGrid Then
                For Each Control As Control In View.Controls
                    ' The exact-type check means only grids placed directly on the view, and not
                    ' subclasses of MyGrid, are reloaded.
                    If Control.GetType = GetType(MyGrid) Then
                        LoadGrid(Control)
                    End If
                Next
            End If
            SetViewBar(View)
            View.Initialising = False
        End If
    End Sub

    ''' <summary>
    ''' Writes each control whose Views name starts with "@" to a stored key named without the "@".
    ''' Sliders store their Value and other controls their Text. Names containing "Password" in any
    ''' case are stored encrypted.
    ''' </summary>
    Public Sub SaveSettings(View As MyView)
        Dim Value As String = ""
        Dim SettingName As String = ""
        For i As Integer = 1 To 100
            SettingName = Views(View.Type, i, 1)
            Dim Control As Control = View.Controls(SettingName)
            If Left(SettingName, 1) = "@" Then
                SettingName = Mid(SettingName, 2)
                If Control.GetType = GetType(MySlider) Then
                    Value = CType(Control, MySlider).Value
                Else
                    Value = Control.Text
                    If InStr(SettingName, "Password", vbTextCompare) Then
                        Value = GetEncrypted(Value)
                    End If
                End If
                SetKey(SettingName, Value)
                ' A few settings have an immediate effect, so their modifier routine is run right
                ' after the new value is stored.
                Select Case SettingName

                    Case "WhoDaBots"
                        SetNameModifier()

                    Case "Reticle"
                        SetReticleModifier()

                    Case "Tracers"
                        SetTracerModifier()

                    Case "BombSight"
                        SetBombSightModifier()

                    Case "Markers"
                        SetMarkersModifier()

                    Case "GroundMarkers"
                        SetGroundMarkersModifier()

                    Case "Hud"
                        SetHUDModifier()

                    Case "Carousel"
                        SetCarouselModifier()

                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates the controls for rows 1–120 by their kind in column 0. All text-entry kinds share
    ''' DrawTextBox, and rows with an empty or unlisted kind are skipped.
    ''' </summary>
    Public Sub DrawControls(View As MyView)
        For i As Integer = 1 To 120
            Select Case Views(View.Type, i, 0)
                Case "shape"
                    DrawShape(i, View)
                Case "label"
                    DrawLabel(i, View)

                Case "textbox"
                    DrawTextBox(i, View)

                Case "ssbox"
                    DrawTextBox(i, View)

                Case "datebox"
                    DrawTextBox(i, View)

                Case "password"
                    DrawTextBox(i, View)

                Case "timebox"
                    DrawTextBox(i, View)

                Case "phonebox"
                    DrawTextBox(i, View)

                Case "moneybox"
                    DrawTextBox(i, View)

                Case "numberbox"
                    DrawTextBox(i, View)

                Case "decimalbox"
                    DrawTextBox(i, View)

                Case "integerbox"
                    DrawTextBox(i, View)

                Case "filebox"
                    DrawTextBox(i, View)

                Case "folderbox"
                    DrawTextBox(i, View)

                Case "combobox"
                    DrawComboBox(i, View)

                Case "mapbrowser"
                    DrawMapBrowser(i, View)

                Case "grid"
                    DrawGrid(i, View)

                Case "button"
                    DrawButton(i, View)

                Case "slider"
                    DrawSlider(i, View)

                Case "richtext"
                    DrawRichText(i, View)

                Case "checkbox"
                    DrawCheckbox(i, View)

                Case "radio"
                    DrawRadio(i, View)

                Case "radiogroup"
                    DrawRadioGroup(i, View)

                Case "palette"
                    DrawPalette(i, View)

                Case "picture"
                    DrawPicture(i, View)

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Fills a view from its database row and then from stored settings. The row is read only when
    ''' column 3, the table, is set and GetConn succeeds. Because views are reused, each control is
    ''' either overwritten or cleared here.
    ''' </summary>
    Public Sub LoadView(View As MyView)
        Dim Ctl As MyCheckBox
        Dim Control As Object
        Dim ContentName As String
        Dim Content As Object
        Dim ControlType As Object
        Dim Radio As MyRadio
        Dim RadioGroup As MyRadioGroup
        ' Nothing when the parent has no "Title" label. The label is used only through a
        ' null-checked or PDBNull path.
        Dim Label As MyLabel = View.Parent.Controls("Title")

        View.Initialising = True

        If Views(View.Type, 0, 3) <> "" Then

            If GetConn() Then
                Dim Sql As String = GetViewSql(View)
                Dim Cmd As New SqlClient.SqlCommand(Sql, AdoNet)
                Try
                    Using Reader As SqlClient.SqlDataReader = Cmd.ExecuteReader
                    Dim txt As String
                    ' Only the first row is read, matching the TOP 1 query from GetViewSql.
                    Reader.Read()

                    If Reader.HasRows Then

                        ' The loaded row's id replaces whatever Id the view had, which matters
                        ' when the query selected by keyid.
                        View.Id = Reader("id")

                        ' The audit line is written only if the view has a "LabelRecordData" label
                        ' and Created holds a date.
                        Dim LblData As MyLabel = View.Controls("LabelRecordData")
                        If Not IsNothing(LblData) And IsDate(Reader("Created")) Then
                            txt = "Created " & Format(PDBNull(Reader("Created"), ""), DateFormat & " \a\t " & TimeFormat) & " By " & PDBNull(Reader("Createdby"), "") & " - "
                            txt = txt & "Last Modified " & Format(PDBNull(Reader("Modified"), ""), DateFormat & " \a\t " & TimeFormat) & " By " & PDBNull(Reader("Modifiedby"), "")
                            LblData.Text = txt
                        End If

                        ' The loop stops three columns before the end, so CreatedBy, Modified and
                        ' ModifiedBy from GetViewSql are never matched. Earlier columns, ID and
                        ' Type included, are used only when a control bears their name.
                        For i As Integer = 0 To Reader.FieldCount - 4 'Don't include the audit fields

                            ContentName = Reader.GetName(i)
                            ' DialogTitle and WorkspaceTitle are result column names that set the
                            ' window caption and the workspace label instead of a control.
                            If ContentName = "DialogTitle" Then

                                View.TopLevelControl.Text = Views(View.Type, 0, 1) & " - " & PDBNull(Reader(i), View.TopLevelControl.Text)

                            ElseIf ContentName = "WorkspaceTitle" Then

                                Label.Text = PDBNull(Reader(i), Label.Text)

                            Else

                                Control = View.Controls(Reader.GetName(i))

                                If IsNothing(Control) = False Then

                                    Content = PDBNull(Reader(i), Nothing)

                                    If IsNothing(Content) = False Then

                                        ' Each control's Tag holds its kind, which decides how the
                                        ' value is formatted.
                                        ControlType = Control.Tag
                                        If ControlType = "textbox" _
                                        OrElse ControlType = "combobox" _
                                        OrElse ControlType = "phonebox" _
                                        OrElse ControlType = "richtext" _
                                        OrElse ControlType = "ssbox" Then
                                            Control.Text = Content
                                        ElseIf ControlType = "datebox" Then
                                            Control.Text = Format(Content, DateFormat)
                                        ElseIf ControlType = "timebox" Then
                                            Control.Text = Format(Content, TimeFormat)
                                        ElseIf ControlType = "moneybox" Then
                                            Control.Text = Format(Content, MoneyFormat)
                                        ElseIf ControlType = "decimalbox" Then
                                            Control.Text = Format(Content, DecimalFormat)
                                        ElseIf ControlType = "integerbox" Then
                                            Control.Text = Format(Content, IntegerFormat)
                                        ElseIf ControlType = "radiogroup" Then
                                            RadioGroup = Control
                                            ' The radio is picked by the stored value used as a
                                            ' key into the group's Radios collection.
                                            Radio = RadioGroup.Radios(Content)
                                            Radio.State = 1
                                            RadioGroup.Value = Content
                                            Radio.BackgroundImage = BlendImage(My.Resources.radioselected, grey2)
                                        ElseIf ControlType = "checkbox" Then
                                            Ctl = Control
                                            ' Checkbox state lives in Text as "0" or "1", and the
                                            ' picture is swapped to match.
                                            If Content = 0 Then
                                                Ctl.Text = 0
                                                Control.backgroundImage = BlendImage(My.Resources.check, View.BackColor)
                                            Else
                                                Ctl.Text = 1
                                                Control.backgroundImage = BlendImage(My.Resources.checked, View.BackColor)
                                            End If
                                        End If
                                    Else
                                        ' A null value clears the text-like kinds, so text from
                                        ' the previously loaded record does not linger.
                                        ControlType = Control.Tag
                                        If ControlType = "textbox" _
                                        OrElse ControlType = "datebox" _
                                        OrElse ControlType = "combobox" _
                                        OrElse ControlType = "phonebox" _
                                        OrElse ControlType = "richtext" _
                                        OrElse ControlType = "timebox" _
                                        OrElse ControlType = "moneybox" _
                                        OrElse ControlType = "decimalbox" _
                                        OrElse ControlType = "integerbox" Then
                                            Control.Text = ""
                                        End If
                                    End If
                                End If
                            End If

                        Next

                        ' A map browser is hidden and its Url cleared when either coordinate field
                        ' does not hold a number.
                        For i As Integer = 1 To 120

                            Select Case Views(View.Type, i, 0)
                                Case "FileBrowser"
                                Case "MapBrowser"
                                    Dim Browser As MyBrowser = View.Controls(Views(View.Type, i, 1))
                                    Dim Lat As String = View.Controls("GraveLongitude").Text
                                    Dim Lon As String = View.Controls("GraveLatitude").Text
                                    If Not IsNumeric(Lat) Or Not IsNumeric(Lon) Then
                                        Lat = 0
                                        Lon = 0
                                        Browser.Visible = False
                                        Browser.Url = Nothing
                                    End If
                            End Select
                        Next

                        Reader.Close()
                        View.Enabled = True

                    Else
                        ' No matching row means a new record, and Id 1 is the marker for that
                        ' which SaveRecord checks.
                        View.Id = 1
                        ' Only a workspace holds a Title label; a dialog or a parent view does not.
                        If Not IsNothing(Label) Then Label.Text = "New " & Views(View.Type, 0, 2)
                    End If
                    ' Filling the controls is not an edit, so the view starts out unchanged.
                    View.Changed = False
                    Dim Workspace As MyWorkspace = View.Parent
                    End Using

                Catch ex As Exception
                    ' Load errors are shown in an OK dialog and do not propagate to the caller.
                    DrawDialog("OK", "Load", ex.Message, Nothing)
                End Try
            End If
            View.Initialising = False
        End If
        ' Runs even when the view has no table, so settings-only views still get their values.
        LoadSettings(View)
    End Sub

    ''' <summary>
    ''' Fills each control whose name starts with "@" from the stored key named without the "@",
    ''' reading the value according to the row's kind, and then calls SetModifications. Any
    ''' exception ends the loop and skips SetModifications without a message.
    ''' </summary>
    Public Sub LoadSettings(View As MyView)
        Try
            Dim ControlType As String
            Dim SettingName As String
            Dim Value As String

            For i As Integer = 1 To 100
                ControlType = Views(View.Type, i, 0)
                SettingName = Views(View.Type, i, 1)
                Dim Control As Object = View.Controls(SettingName)
                If Left(SettingName, 1) = "@" Then
                    SettingName = Mid(SettingName, 2)
                    Select Case ControlType
                        Case "textbox", "combobox", "filebox", "folderbox"
                            Control.Text = GetKey(SettingName, "")
                        Case "password"
                            Control.text = GetDecrypted(GetKey(SettingName, ""))
                        Case "slider"
                            Control.Value = GetKey(SettingName, 0)

                        Case "radiogroup"
                            Value = GetKey(SettingName, "")
                            ' An empty stored value leaves the group with nothing selected.
                            If Value <> "" Then
                                Dim RadioGroup As MyRadioGroup = Control
                                Dim Radio As MyRadio = RadioGroup.Radios(Value)
                                Radio.State = 1
                                RadioGroup.Text = GetKey(SettingName, 0)
                                Radio.BackgroundImage = BlendImage(My.Resources.radioselected, grey2)
                            End If

                        Case "checkbox"
                            Dim Ctl As MyCheckBox = Control
                            ' Only a stored "1" ticks the box. Anything else, including a missing
                            ' key, leaves it unticked.
                            If GetKey(SettingName, 0) = "1" Then
                                Ctl.Text = 1
                                Control.backgroundImage = BlendImage(My.Resources.checked, View.BackColor)
                            Else
                                Ctl.Text = 0
                                Control.backgroundImage = BlendImage(My.Resources.check, View.BackColor)
                            End If

                    End Select
                End If
            Next

            SetModifications(View)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves changed views in the current workspace after asking, unless Prompt is False, and
    ''' returns the choice. The result is Yes when nothing is changed, and also when the default
    ''' control fails validation, in which case nothing is saved.
    ''' </summary>
    Public Function SaveView(Optional Prompt As Boolean = True) As MsgBoxResult
        Dim Result As MsgBoxResult = MsgBoxResult.Yes
        ' Slot 0 stays empty and changed views start at 1, so UBound(ChangedViews) > 0 means at least
        ' one view changed.
        Dim ChangedViews(0 To 0) As MyView
        Dim View As MyView = GetCurrentView()
        Dim Workspace As MyWorkspace = GetCurrentWorkspace()

        If TextValidated(View.DefaultControl, Nothing) And ComboValidated(View.DefaultControl, Nothing) Then
            'Look for Modified views
            For Each j As Control In Workspace.Controls
                If j.GetType = GetType(MyView) Then
                    View = j
                    If View.Changed Then
                        ReDim Preserve ChangedViews(0 To UBound(ChangedViews) + 1)
                        ChangedViews(UBound(ChangedViews)) = View
                    End If
                    For Each k As Control In j.Controls
                        If k.GetType = GetType(MyView) Then
                            View = k
                            If View.Changed Then
                                ReDim Preserve ChangedViews(0 To UBound(ChangedViews) + 1)
                                ChangedViews(UBound(ChangedViews)) = View
                            End If
                        End If
                    Next
                End If
            Next

            If UBound(ChangedViews) > 0 Then
                If Prompt Then
                    Result = DrawDialog("YesNoCancel", "Save", "Save record?", My.Resources.savefile)
                End If
                ' Yes saves every changed view, the current view's settings, then reloads and
                ' resets the ribbon. No clears the Changed flags so the edits count as dropped.
                ' Cancel changes nothing.
                Select Case Result
                    Case vbYes
                        ' View was overwritten while scanning the workspace, so it is set back to
                        ' the current view before the settings and ribbon calls.
                        View = GetCurrentView()
                        For i As Integer = 1 To UBound(ChangedViews)
                            SaveRecord(ChangedViews(i))
                        Next
                        SaveSettings(View)
                        RefreshView()
                        ' After a save the Save button goes, and New returns only when the view's
                        ' design-time list includes it.
                        SetButton(View, "save", 0)
                        SetButton(View, "New", 2)
                        SetRibbon(View.Buttons)
                        SyncWorkspaceButton()
                        RefreshWorkspace(View)

                    Case vbNo
                        For i As Integer = 1 To UBound(ChangedViews)
                            ChangedViews(i).Changed = False
                        Next
                End Select
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Writes one view's modified field controls as a parameterised INSERT when Id is 1 or an
    ''' UPDATE otherwise. Names that are empty or start with "@" are skipped because they are not
    ''' database fields.
    ''' </summary>
    Private Sub SaveRecord(View As MyView)
        Dim Sql As String = ""
        Dim DataSet As String = ""
        Dim Fields As String = ""
        Dim Data As String = ""
        Dim Update As String = ""
        Dim Control As Object = Nothing
        Dim Params As New List(Of SqlClient.SqlParameter)

        Dim Target As String = Views(View.Type, 0, 3)
        ' Column 6 of row 0 becomes the type column of a newly inserted row.
        Dim DefaultType As Integer = Views(View.Type, 0, 6)

        If GetConn() Then
            ' Control holds the parent workspace, which receives the new Id after an insert.
            Control = View.Parent

            For Each Item In View.DataControls
                Dim FieldDescription As String = Item.Name

                If Item.GetType = GetType(MyCheckBox) Then
                    ' Checkboxes are written whenever modified, while other controls must also not
                    ' be read-only.
                    If FieldDescription <> "" And Left(FieldDescription, 1) <> "@" And Item.Modified = True Then
                        DataSet = Item.Text
                        ' Empty text becomes DBNull. Parameters are numbered @p0, @p1 and so on in
                        ' control order, and each value placeholder is followed by a comma.
                        Params.Add(New SqlClient.SqlParameter("@p" & Params.Count, If(DataSet = "", CObj(DBNull.Value), DataSet)))
                        DataSet = "@p" & (Params.Count - 1) & ","

                        Data += DataSet
                        Fields += FieldDescription & ", "
                        Update += FieldDescription & "=" & DataSet

                        ' Clearing Modified means the next save writes only later edits.
                        Item.modified = False
                    End If
                ElseIf FieldDescription <> "" And Left(FieldDescription, 1) <> "@" And Item.Modified = True And Item.readonly = False Then
                    DataSet = Trim(Item.Text)
                    ' Text is trimmed and then cut to the control's maxlength. A "password"
                    ' control stores the SHA256 result, not the text.
                    DataSet = Left(DataSet, Item.maxlength)

                    If Item.Tag = "password" Then DataSet = SHA256(DataSet)

                    Params.Add(New SqlClient.SqlParameter("@p" & Params.Count, If(DataSet = "", CObj(DBNull.Value), DataSet)))
                    DataSet = "@p" & (Params.Count - 1) & ","

                    Data += DataSet
                    Fields += FieldDescription & ", "
                    Update += FieldDescription & "=" & DataSet

                    Item.modified = False
                End If

            Next

            ' When no control was modified, nothing is written, but Changed is still cleared
            ' below.
            If Update <> "" Then
                ' @User and @Now are added after the field loop so they cannot shift the @pN numbering.
                Params.Add(New SqlClient.SqlParameter("@User", "" & PNZ(AppUser, WinUser)))
                Params.Add(New SqlClient.SqlParameter("@Now", Now))

                If View.Id = 1 Then
                    Fields = "(" & Fields & "type, keyId, Created, CreatedBy, Modified, ModifiedBy)"
                    ' Data and Fields already end with a separator, so the fixed audit columns
                    ' follow them directly. For two edited fields this gives "(A, B, type, keyId,
                    ' Created, CreatedBy, Modified, ModifiedBy)" and "(@p0,@p1,<column
                    ' 6>,<KeyId>,@Now,@User,@Now,@User)".
                    Data = "(" & Data & DefaultType & "," & View.KeyId & ",@Now,@User,@Now,@User" & ")"
                    Sql = "INSERT INTO " & Views(View.Type, 0, 3) & Fields & " OUTPUT INSERTED.Id VALUES " & Data
                    Dim Cmd As New SqlClient.SqlCommand(Sql, AdoNet)
                    Cmd.Parameters.AddRange(Params.ToArray)
                    ' OUTPUT INSERTED.Id returns the new key, which is stored on the parent. Every
                    ' view inside the parent takes that Id, this view included, and grids still
                    ' holding KeyId 1 are pointed at the new record.
                    Control.id = Cmd.ExecuteScalar
                    For Each ChildView In Control.Controls
                        If ChildView.GetType = GetType(MyView) Then
                            Dim cView As MyView = ChildView
                            cView.Id = Control.Id
                            cView.Changed = False
                            For Each ChildControl In cView.Controls
                                If ChildControl.GetType = GetType(MyGrid) Then
                                    Dim ChildGrid As MyGrid = ChildControl
                                    If ChildGrid.KeyId = 1 Then ChildGrid.KeyId = Control.Id
                                End If
                            Next
                        End If
                    Next
                    'Update Workspace Button Name
                    Dim Button As MyButton = FormWorkspaces.Controls("OpenBar").Controls(View.Parent.Name)
                    If IsNothing(Button) = False Then
                        Button.Name = Control.Type & "." & Control.Id
                    End If
                    Control.Name = Control.Type & "." & Control.Id

                Else
                    'Update
                    Update = Update & " Modified=@Now, ModifiedBy=@User"
                    Sql = "UPDATE " & Target & " SET " & Update & " WHERE id=" & View.Id
                    Dim Cmd As New System.Data.SqlClient.SqlCommand(Sql, AdoNet)
                    Cmd.Parameters.AddRange(Params.ToArray)
                    Cmd.ExecuteNonQuery()
                    View.Changed = False
                End If

                ' DataUpdated runs only when something was written.
                DataUpdated(View)
            End If
            View.Changed = False
        End If
    End Sub

    ''' <summary>
    ''' Builds a SELECT TOP 1 for the view's table over the field controls in rows 1–100. Names of
    ''' the form "Table.Type.Column.Extra" pull a column from a joined table, and all other names
    ''' select from the view's own table.
    ''' </summary>
    Public Function GetViewSql(View As MyView) As String
        Dim Sql As String = ""
        Dim Sql2 As String = ""
        Dim Fields As String = ""
        Dim Where As String = ""
        Dim dTable As String = Views(View.Type, 0, 3)

        For i As Integer = 1 To 100
            Dim FieldDescription As String = Views(View.Type, i, 1)
            Dim FieldName As String = Views(View.Type, i, 1)
            Dim ControlName As String = Views(View.Type, i, 0)

            If FieldName <> "" And Left(FieldName, 1) <> "@" Then

                Select Case ControlName
                    Case "textbox", "datebox", "timebox", "moneybox", "decimalbox", "integerbox", "combobox", "phonebox", "checkbox", "radiogroup", "password", "richtext", "ssbox"
                        ' Example: "tblPhone.2.Number.Mobile" selects "tblPhone2.Number Mobile"
                        ' and joins tblPhone as tblPhone2 on type = 2 and deleted = 0. The second
                        ' part is both the alias suffix and the type filter.
                        If InStr(1, FieldName, ".") Then
                            Dim s As String() = Split(FieldName, ".")
                            Dim Table As String = s(0)
                            FieldName = s(1)
                            FieldDescription = s(2)
                            Dim Format As String = s(3)

                            Dim JoinAlias As String = Table & FieldName

                            Fields += JoinAlias & "." & FieldDescription & " " & Format & ", "
                            ' For tblClients the joined row's KeyId points at the client. For
                            ' other tables the main row's KeyId points at the joined row's Id.
                            If dTable = "tblClients" Then
                                Sql = "LEFT OUTER JOIN " & Table & " " & JoinAlias & " On " & dTable & ".Id = " & JoinAlias & ".KeyId And " & JoinAlias & ".deleted = 0  And " & JoinAlias & ".type = " & FieldName & " "
                            Else
                                Sql = "LEFT OUTER JOIN " & Table & " " & JoinAlias & " On " & dTable & ".KeyId = " & JoinAlias & ".Id And " & JoinAlias & ".deleted = 0  And " & JoinAlias & ".type = " & FieldName & " "
                            End If

                            ' A join that is already present is not added twice, so several
                            ' columns from the same table and type share one join.
                            If InStr(1, Sql2, Sql, vbTextCompare) = 0 Then Sql2 += Sql
                        Else
                            Fields += dTable & "." & FieldDescription & ", "
                        End If
                End Select
            End If
        Next

        ' Column 15's text goes straight before the fixed columns, so it must be empty or end with
        ' a separator. These seven fixed columns are always last, and LoadView relies on that.
        Fields = Fields & Views(View.Type, 0, 15) & dTable & ".ID, " & dTable & ".keyID, " & dTable & ".Type, " & dTable & ".Created, " & dTable & ".CreatedBy, " & dTable & ".Modified, " & dTable & ".ModifiedBy "

        ' A zero in column 13 selects the record by its id. Any other value selects by keyid, the
        ' first record belonging to the parent key.
        If Views(View.Type, 0, 13) = 0 Then
            Where = dTable & ".id = " & View.Id
        Else
            Where = dTable & ".keyid = " & View.KeyId
        End If

        Return "SELECT TOP 1 " & Fields & " FROM " & dTable & " " & Sql2 & " WHERE " & Where
    End Function

    ''' <summary>
    ''' Marks a view as edited and shows a way to save. It does nothing while the view is loading or
    ''' once it is already marked, so only the first edit after a load has an effect.
    ''' </summary>
    Public Sub ViewChanged(View As MyView)

        If View.Initialising = True Then Exit Sub
        If View.Changed = True Then Exit Sub

        View.Changed = True
        Select Case View.Name
            ' A plain "Dialog" is only flagged. A "SaveDialog" enables its own Save control, and
            ' every other view gets "Save" on the ribbon.
            Case "Dialog"
            Case "SaveDialog"
                View.Controls("Save").Enabled = True
                View.Controls("Save").BackColor = Color.Transparent
            Case Else
                SetButton(View, "Save", 1)
                SetRibbon(View.Buttons)
        End Select
    End Sub

    ''' <summary>
    ''' Accepts a drag only when it carries a DataGridViewRow, offering Copy, and refuses all other
    ''' data.
    ''' </summary>
    Private Sub ViewDragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(GetType(DataGridViewRow)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' With default cursors off, DropCursor is shown for a Copy drop. For other effects the cursor
    ''' is not changed here.
    ''' </summary>
    Public Sub ViewDragFeedback(sender As Object, e As System.Windows.Forms.GiveFeedbackEventArgs)
        e.UseDefaultCursors = False
        If e.Effect = DragDropEffects.Copy Then
            System.Windows.Forms.Cursor.Current = DropCursor
        End If
    End Sub

    ''' <summary>
    ''' A dropped grid row is linked to the view it was dropped on.
    ''' </summary>
    Private Sub ViewDragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(GetType(DataGridViewRow)) Then

            Dim Row As DataGridViewRow = e.Data.GetData(GetType(DataGridViewRow))
            Dim oView As MyView = sender
            AddProperty(oView, Row)

        End If
    End Sub

    ''' <summary>
    ''' Links the dropped row to the view's record by setting its KeyId to the view's Id. If
    ''' tblProperty already has a row linked to this record, the user confirms first, and every row
    ''' of the grid's table linked to it is unlinked before the new link. Without an existing row,
    ''' Result stays Yes and the link is made without asking.
    ''' </summary>
    Public Sub AddProperty(View As MyView, Row As DataGridViewRow)
        Dim Grid As MyGrid = Row.DataGridView

        ' Dropping a row whose Id is null uses 0.
        Dim PropertyId As Long = PDBNull(Row.Cells("Id").Value, 0)
        Dim Sql As String
        Dim Result As MsgBoxResult = MsgBoxResult.Yes
        If GetConn() Then
            Sql = "SELECT Count(Id) AS Count FROM tblProperty WHERE KeyId = " & View.Id
            Dim Cmd As New SqlClient.SqlCommand(Sql, AdoNet)
            If Cmd.ExecuteScalar > 0 Then
                Result = DrawDialog("YesNo", "Replace", "Replace the property for this Client?", My.Resources.savefile)
            End If
            If Result = vbYes Then
                Sql = "UPDATE " & Grid.Table & " SET KeyId = 0 WHERE KeyId = " & View.Id
                Dim Cmd2 As New SqlClient.SqlCommand(Sql, AdoNet)
                Cmd2.ExecuteNonQuery()
                Sql = "UPDATE " & Grid.Table & " SET KeyId = " & View.Id & " WHERE Id = " & PropertyId
                Dim Cmd3 As New SqlClient.SqlCommand(Sql, AdoNet)
                Cmd3.ExecuteNonQuery()
                ' The view is reloaded without its grids, and then the grid's own parent view is
                ' reloaded with its grids so the moved row shows there.
                RefreshView(False, View)
                RefreshView(True, Grid.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlinks every tblProperty row from the current view's record after confirmation. No dialog
    ''' appears when none is linked.
    ''' </summary>
    Public Sub RemoveProperty()
        Dim Sql As String
        Dim View As MyView = GetCurrentView()
        If GetConn() Then
            Sql = "SELECT Count(Id) AS Count FROM tblProperty WHERE KeyId = " & View.Id
            Dim Cmd As New SqlClient.SqlCommand(Sql, AdoNet)
            If Cmd.ExecuteScalar > 0 Then
                If DrawDialog("YesNo", "Remove", "Remove property from this Client?", My.Resources.deletfile) = DialogResult.Yes Then
                    Sql = "UPDATE tblProperty SET KeyId = 0 WHERE KeyId = " & View.Id
                    Dim Cmd2 As New SqlClient.SqlCommand(Sql, AdoNet)
                    Cmd2.ExecuteNonQuery()
                    RefreshView(False, View)
                End If
            End If
        End If
    End Sub

    Private Sub InsertDropData(Grid As MyGrid, Data As DataGridViewRow)
        Dim Sql As String = ""
        Dim Fields As String = ""
        Dim sData As String = ""
        Dim Target As String = Grid.Type
        Dim DefaultName As Object = Views(Grid.View, Grid.Index, 2)
        Dim Id As Long = Grid.KeyId
        Dim View As MyView = Grid.Parent

    End Sub
End Module
