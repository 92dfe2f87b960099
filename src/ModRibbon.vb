' Builds and drives the workspace ribbon: a tab bar of ribbon names above one panel per ribbon,
' filled from the Ribbons table. DrawRibbonBar must run before DrawRibbon, because DrawRibbon ends
' by calling SetRibbonBar, which walks the TabBar control. Each command is drawn twice at one
' spot: a live button and a greyed copy with an empty name. SetRibbon brings one of each pair to
' the front according to a tilde-delimited list of enabled names. Tab clicks go through
' RibbonBarClick to SetRibbonBar, which shows one panel and restyles the tabs, and
' SetDefaultButtons picks the enabled list from activation and security state.
Option Compare Text

Imports System
Imports System.Data.SqlClient

Module ModRibbon

    ''' <summary>
    ''' Tab buttons carry the name of their ribbon panel, so the clicked tab's name is the panel to
    ''' show.
    ''' </summary>
    Private Sub RibbonBarClick(sender As Object, e As EventArgs)

        SetRibbonBar(CType(sender, Button).Name)

    End Sub

    ''' <summary>
    ''' Passing "False" leaves the ribbon untouched, and under Option Compare Text any casing
    ''' counts. Any other value is added to EnabledButtons, so "" applies the current default set
    ''' alone.
    ''' </summary>
    Public Sub SetRibbon(Enabled As String)

        Dim index As Integer
        Dim oRibbon As Panel
        Dim oControl As Control
        Dim oRibbonButton As MyButton, oTab As MyButton
        Dim oTabBar As Panel = FormWorkspaces.Controls("TabBar")

        ' Slot 0 is never filled; entries start at 1, with one entry per live button across all
        ' ribbons.
        Dim RibbonButtons(0) As MyButton

        If Enabled = "False" Then Exit Sub

        ' Both lists are tilde-delimited, so joining them keeps every entry matchable: "~Save~"
        ' and "~print~" give "~save~~print~".
        Enabled = LCase(Enabled) & LCase(EnabledButtons)

        For Each oTab In oTabBar.Controls

            oRibbon = FormWorkspaces.Controls(oTab.Name)

            For Each oControl In oRibbon.Controls

                ' The greyed copies have an empty Name, so only live buttons are counted, and each
                ' one stands for its pair.
                If TypeOf oControl Is MyButton And oControl.Name <> "" Then
                    oRibbonButton = oControl
                    ReDim Preserve RibbonButtons(UBound(RibbonButtons) + 1)
                    ' DrawRibbon strips spaces and line breaks from names and lowercases them, so
                    ' a caption "Save As" is matched by "~saveas~". A button missing from the list
                    ' is replaced by its greyed copy.
                    If InStr(Enabled, "~" & oRibbonButton.Name & "~") > 0 Then
                        RibbonButtons(UBound(RibbonButtons)) = oRibbonButton
                    Else
                        RibbonButtons(UBound(RibbonButtons)) = oRibbonButton.DisabledButton
                    End If
                End If

            Next

        Next

        ' Both buttons of a pair share one location, so whichever is brought to front is the one
        ' the user sees and clicks.
        For index = 1 To UBound(RibbonButtons)
            RibbonButtons(index).BringToFront()
        Next

    End Sub

    ''' <summary>
    ''' Hides each panel named in Ribbons slots 0 to 10, then shows the requested one. Tab must name
    ''' an existing panel, or the lookup yields Nothing and setting Visible fails.
    ''' </summary>
    Public Sub SetRibbonBar(Tab As String)

        Dim oTab As Button
        Dim iIndex As Integer = 0

        Do
            If Ribbons(iIndex, 0, 0) <> "" Then FormWorkspaces.Controls(Ribbons(iIndex, 0, 0)).Visible = False
            iIndex = iIndex + 1
        Loop Until iIndex > 10

        FormWorkspaces.Controls(Tab).Visible = True
        FormWorkspaces.Controls(Tab).BringToFront()

        For Each oTab In FormWorkspaces.Controls("TabBar").Controls
            ' The active tab takes the ribbon's grey2 background and one extra pixel of height.
            ' Its hover and press colours stay grey2, so it gives no feedback, while the other
            ' tabs hover and press in blue.
            If oTab.Name = Tab Then
                oTab.BackColor = grey2
                oTab.Size = New Size(oTab.Size.Width, 26)
                oTab.FlatAppearance.MouseOverBackColor = grey2
                oTab.FlatAppearance.MouseDownBackColor = grey2
            Else
                oTab.BackColor = grey3
                oTab.Size = New Size(oTab.Size.Width, 25)
                oTab.FlatAppearance.MouseOverBackColor = Blue2
                oTab.FlatAppearance.MouseDownBackColor = Blue3
            End If
        Next

    End Sub
    ''' <summary>
    ''' Only slots 0 to 3 get a tab, one per non-empty ribbon name. The tab's Name and Text are both
    ''' that name, so SetRibbonBar and SetRibbon can find the matching panel.
    ''' </summary>
    Public Sub DrawRibbonBar()

        Dim iIndex As Integer = 0
        Dim iX As Integer = 10
        Dim iItemWidth As Integer = 100
        Dim iItemHeight As Integer = 25
        Dim oTabBar As MyRibbonBar = New MyRibbonBar
        Dim oTab As MyButton

        FormWorkspaces.Controls.Add(oTabBar)

        oTabBar.Name = "TabBar"
        oTabBar.Location = New Point(0, 0)
        oTabBar.MinimumSize = New Size(300, 10)
        oTabBar.Size = New Size(FormWorkspaces.Width, 30)

        For iIndex = 0 To 3

            If Ribbons(iIndex, 0, 0) <> "" Then

                oTab = New MyButton
                oTab.Name = Ribbons(iIndex, 0, 0)
                oTab.AutoSize = False
                oTab.Text = Ribbons(iIndex, 0, 0)
                oTab.Location = New Point(0, 0)
                oTab.Size = New Size(iItemWidth, iItemHeight)
                oTab.ForeColor = grey8
                oTab.TextAlign = ContentAlignment.MiddleCenter
                oTab.Margin = New Padding(0, 4, 1, 0)
                oTab.Font = Segoe9
                AddHandler oTab.Click, AddressOf RibbonBarClick
                FormWorkspaces.Controls("TabBar").Controls.Add(oTab)

                iX = iX + iItemWidth + 1

            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds a panel 91 pixels high for each ribbon slot 0 to 3, placed below the 30-pixel tab
    ''' bar. Groups are laid out left to right by advancing the running x position iX.
    ''' </summary>
    Public Sub DrawRibbon(iTab As Integer)

        Dim iX As Integer = 4
        Dim iY As Integer = 1

        Dim iInitial As Integer = 0
        Dim iIndex As Integer = 0
        Dim iBreak As Integer = 1
        Dim iRibbonMargin As Integer = 0
        Dim iSmallCount As Integer = 0
        Dim iBottom As Integer = 1
        Dim sImage As String = ""
        Dim sGroup As String = ""

        Dim oRibbon As Panel
        Dim oGroup As New Label
        Dim oButton As MyButton, oCopy As MyButton
        Dim oSeparator As New MyView

        For iInitial = 0 To 3

            ' This lookup runs before the new panel is added, so it finds any panel from an
            ' earlier build; that panel is disposed once its replacement is complete.
            Dim TemporaryPanel As Panel = FormWorkspaces.Controls(ModApplication.Ribbons(iInitial, 0, 0))

            oRibbon = New MyRibbon
            FormWorkspaces.Controls.Add(oRibbon)

            ' An empty slot gives "" rather than Nothing, which Mono's lookups by name cannot take.
            oRibbon.Name = "" & ModApplication.Ribbons(iInitial, 0, 0)
            oRibbon.AutoScroll = False
            oRibbon.BackColor = ModApplication.grey2
            oRibbon.Size = New Size(FormWorkspaces.Width, 91)
            oRibbon.Location = New Point(0, 30)
            oRibbon.Anchor = AnchorStyles.Top + AnchorStyles.Left

            ' Starting at -2 puts the first group at x 1 after the 3-pixel step taken when a group
            ' opens.
            iX = -2
            ' Each ribbon starts its groups and small-button columns afresh.
            sGroup = "" : iSmallCount = 0 : iBottom = 1

            ' Item columns are 0 caption, 1 image resource, 2 group name, 3 size and 4 help text.
            ' A slot with an empty caption is skipped.
            For iIndex = 1 To 20

                If ModApplication.Ribbons(iInitial, iIndex, 0) <> "" Then

                    ' A new group name opens a group. Its label starts at zero width, and its
                    ' separator is created here but moved to the group's right edge after each
                    ' button.
                    If sGroup <> ModApplication.Ribbons(iInitial, iIndex, 2) Then

                        iRibbonMargin = 0
                        iX = iX + 3
                        oGroup = New Label
                        oGroup.Size = New Size(0, 16)
                        oGroup.Location = New Point(iX, 74)
                        oGroup.Text = ModApplication.Ribbons(iInitial, iIndex, 2)
                        oGroup.Font = New Font("Segoe UI", 8, FontStyle.Regular)
                        oGroup.TextAlign = ContentAlignment.TopCenter
                        oGroup.Padding = New Padding(0, 1, 0, 0)
                        oGroup.BackColor = ModApplication.Blue4
                        oGroup.ForeColor = ModApplication.grey1
                        oRibbon.Controls.Add(oGroup)
                        oSeparator = New MyView
                        oSeparator.Size = New Size(1, 89)
                        oSeparator.Location = New Point(iX, 1)
                        oSeparator.BackColor = ModApplication.grey5
                        oRibbon.Controls.Add(oSeparator)
                        sGroup = ModApplication.Ribbons(iInitial, iIndex, 2)

                    End If

                    oButton = New MyButton
                    oCopy = New MyButton

                    oButton.Group = oGroup
                    oButton.Text = ModApplication.Ribbons(iInitial, iIndex, 0)
                    ' This name is the key SetRibbon matches: the caption lowercased with line
                    ' breaks and spaces removed, so "Save" & vbCrLf & "As" becomes "saveas".
                    oButton.Name = Replace(Replace(LCase(ModApplication.Ribbons(iInitial, iIndex, 0)), vbCrLf, ""), " ", "")
                    oButton.Helptext = ModApplication.Ribbons(iInitial, iIndex, 4)
                    oButton.DisabledButton = oCopy
                    oButton.AutoSize = True
                    oButton.AutoSizeMode = AutoSizeMode.GrowAndShrink
                    ' PNZ gives noimage as the resource name when column 1 has none. The name
                    ' calendar1 is drawn by GetDateImage instead of being loaded from resources.
                    sImage = PNZ(ModApplication.Ribbons(iInitial, iIndex, 1), "noimage")

                    If sImage = "calendar1" Then oButton.Image = GetDateImage() Else oButton.Image = My.Resources.ResourceManager.GetObject(sImage)

                    AddHandler oButton.Click, AddressOf ModButton.ButtonClick
                    AddHandler oButton.MouseLeave, AddressOf CloseRibbonHelp

                    ' The greyed copy has no click handler and an empty Name, so it ignores clicks
                    ' and name lookups skip it. Its hover and press colours equal the ribbon
                    ' background.
                    oCopy.AutoSize = True
                    oCopy.ForeColor = ModApplication.grey7
                    oCopy.Name = ""
                    oCopy.Helptext = ModApplication.Ribbons(iInitial, iIndex, 4)
                    oCopy.Group = oGroup
                    oCopy.Text = ModApplication.Ribbons(iInitial, iIndex, 0)
                    oCopy.AutoSizeMode = AutoSizeMode.GrowAndShrink
                    ' The copy's image is a greyscale version of the live button's image, so the
                    ' live image must already be set at this point.
                    oCopy.Image = ModUtilities.GreyscaleImage(New Bitmap(oButton.Image), True, 0.5D, 0)
                    oCopy.FlatAppearance.MouseOverBackColor = ModApplication.grey2
                    oCopy.FlatAppearance.MouseDownBackColor = ModApplication.grey2

                    ' Small buttons stack three to a column at y 1, 25 and 49, and the fourth
                    ' starts a new column at iX. Only the first of each column moves iX, by its
                    ' own width.
                    If ModApplication.Ribbons(iInitial, iIndex, 3) = "Small" Then
                        ' The column count and iBottom carry over across group changes and large
                        ' buttons. Only a third small button or a new ribbon resets them.
                        iSmallCount += 1
                        If iSmallCount = 1 Then iBreak = iX
                        oButton.Location = New Point(iBreak, iBottom)
                        oButton.TextAlign = ContentAlignment.MiddleLeft
                        oButton.MinimumSize = New Size(120, 24)
                        oButton.ImageAlign = ContentAlignment.TopLeft
                        oButton.TextImageRelation = TextImageRelation.ImageBeforeText

                        oRibbon.Controls.Add(oButton)

                        oCopy.Location = New Point(iBreak, iBottom)
                        oCopy.TextAlign = ContentAlignment.MiddleLeft
                        oCopy.MinimumSize = New Size(120, 24)
                        oCopy.ImageAlign = ContentAlignment.TopLeft
                        oCopy.TextImageRelation = TextImageRelation.ImageBeforeText
                        oRibbon.Controls.Add(oCopy)

                        Select Case iSmallCount
                            Case 1
                                iBottom += 24
                                iRibbonMargin += oButton.Width
                                iX += oButton.Width
                            Case 2
                                iBottom += 24
                            Case 3
                                iBottom = 1
                                iSmallCount = 0
                                iBreak += oButton.Width
                        End Select

                    Else

                        ' Large buttons are at least 48 by 72. Each one advances iX and the group
                        ' width by its actual autosized width.
                        oButton.Location = New Point(iX, iY)
                        oButton.TextAlign = ContentAlignment.TopCenter
                        oButton.MinimumSize = New Size(48, 72)
                        oButton.ImageAlign = ContentAlignment.TopCenter
                        oButton.TextImageRelation = TextImageRelation.ImageAboveText
                        oRibbon.Controls.Add(oButton)

                        oCopy.Location = New Point(iX, iY)
                        oCopy.TextAlign = ContentAlignment.TopCenter
                        oCopy.MinimumSize = New Size(48, 72)
                        oCopy.ImageAlign = ContentAlignment.TopCenter
                        oCopy.TextImageRelation = TextImageRelation.ImageAboveText
                        oRibbon.Controls.Add(oCopy)

                        iX += oButton.Width
                        iRibbonMargin += oButton.Width

                    End If

                    ' Example: a group opened at iX 1 with one large button 50 wide gives iX 51, a
                    ' label 50 wide and a separator at x 52, and the next group starts at x 54.
                    If Not IsNothing(oGroup) Then

                        oGroup.Size = New Size(iRibbonMargin, 16)
                        oSeparator.Location = New Point(iX + 1, 1)

                    End If

                End If

            Next

            ' The panel shrinks from form width to the laid-out width. The last separator is
            ' hidden, so no line trails the final group.
            iX += 1
            oRibbon.Size = New Size(iX, 91)
            oSeparator.Visible = False
            If Not IsNothing(TemporaryPanel) Then TemporaryPanel.Dispose()

        Next

        ' This call needs the TabBar built by DrawRibbonBar and a ribbon named Home.
        SetRibbonBar("Home")

    End Sub

    ''' <summary>
    ''' Attached to each live button's MouseLeave; the body is empty, so leaving a button changes
    ''' nothing.
    ''' </summary>
    Public Sub CloseRibbonHelp(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Chooses the enabled list from activation and security state, then applies it. The ribbon
    ''' must already be drawn.
    ''' </summary>
    Public Sub SetDefaultButtons()

        Dim login As String = GetKey("Activation", "")

        ' A missing Activation key, or one equal to "0", counts as not activated.
        If login <> "" And login <> "0" Then

            Dim sqlCheck As String = "SELECT option20 FROM tblApplication WHERE id =100000"
            Dim checkCommand As New SqlCommand(sqlCheck, AdoNet)
            Dim Reader As SqlDataReader

            Reader = checkCommand.ExecuteReader() ' run query
            Reader.Read()

            ' If no row has id 100000, Security keeps the value it already held; a null option20
            ' reads as 0.
            If Reader.HasRows Then
                Security = PDBNull(Reader("option20"), 0)
            End If

            ' Security 0 means no login is needed: the unsecured buttons are enabled and the
            ' stored default workspace opens at once if its id is above 0. Otherwise only the
            ' logged-out buttons are enabled and the login dialog is shown.
            If Security = 0 Then

                EnabledButtons = Unsecured
                Dim Master As Integer = GetKey("DefaultView", 0)
                If Master > 0 Then DrawWorkspace(Master, 0, 0)

            Else

                EnabledButtons = LoggedOut

            End If

            DrawCalendarShortcut()

            If Security <> 0 Then DrawLoginDialog()

        Else

            EnabledButtons = Unactivated

        End If

        ' An empty argument makes SetRibbon apply EnabledButtons alone.
        SetRibbon("")

    End Sub

End Module
