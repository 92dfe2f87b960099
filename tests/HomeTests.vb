''' <summary>
''' The Home view: Save, Refresh, the Game Path picker and Launch.
''' </summary>
Public Class HomeTests

    ''' <summary>
    ''' The files under the game's folder, relative to it.
    ''' </summary>
    Private Function GameFiles(Game As String) As String()
        ' Paths become relative, with forward slashes, and are sorted, so a fixed array compares
        ' whatever the platform or enumeration order: with Folder /tmp/x,
        ' /tmp/x/res_mods/gui/reticle.txt becomes res_mods/gui/reticle.txt, the + 1 dropping the
        ' separator.
        Dim Folder As String = Path.GetDirectoryName(Game)
        Return Directory.GetFiles(Folder, "*", SearchOption.AllDirectories).
            Select(Function(File) File.Substring(Folder.Length + 1).Replace("\", "/")).OrderBy(Function(File) File).ToArray()
    End Function

    <Fact>
    Public Sub SaveStoresTheSettingsAndPutsExactlyTheChosenModifiersInTheGameFolder()
        WithProgram(
            Sub(Window)
                ' Only the folder exists; game.exe itself is never made, and Save writes its files
                ' under that folder.
                Dim Game As String = Path.Combine(TemporaryFolder(), "game.exe")
                Dim Reticle As String = Path.Combine(Path.GetDirectoryName(Game), "res_mods", "gui", "reticle.txt")
                Dim Home As MyView = HomeView(Window)
                ' A Game Path whose folder is missing: the settings are stored and no folder is made.
                Dim Missing As String = Path.Combine(Path.GetDirectoryName(Game), "missing", "game.exe")
                Home.Controls("@ApplicationPath").Text = Missing
                Click(Home, "@Tracers")
                ClickRibbon(Window, "save")
                Assert.Equal({Missing, "1"}, {"ApplicationPath", "Tracers"}.Select(Function(Name) GetKey(Name, "")))
                Assert.False(Directory.Exists(Path.GetDirectoryName(Missing)))

                Home.Controls("@ApplicationPath").Text = Game
                Click(Home, "@HUD")
                Click(Home, "GreenDouble")
                ClickRibbon(Window, "save")
                ' Tracers is still on from the first Save and HUD is now on, so exactly their two
                ' files are written, with the reticle file beside them.
                Assert.Equal({"res_mods/gui/reticle.txt", "res_mods/mods/HUD.txt", "res_mods/mods/Tracers.txt"}, GameFiles(Game))
                Assert.Contains("GreenDouble", File.ReadAllText(Reticle))
                ' Markers was never clicked yet is stored as "0", and Reticle holds the name of
                ' the chosen button.
                Assert.Equal({Game, "1", "1", "GreenDouble", "0"}, {"ApplicationPath", "Tracers", "HUD", "Reticle", "Markers"}.Select(Function(Name) GetKey(Name, "")))
                ' With nothing changed since the save, the visible Save button is the greyed one.
                Assert.False(RibbonEnabled(Window, "save"))

                ' Turning Tracers off must remove its file, and the new reticle choice replaces
                ' the old text.
                Click(Home, "@Tracers")
                Click(Home, "BlueSingle")
                ClickRibbon(Window, "save")
                Assert.Equal({"res_mods/gui/reticle.txt", "res_mods/mods/HUD.txt"}, GameFiles(Game))
                Assert.Contains("BlueSingle", File.ReadAllText(Reticle))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheSaveCheckFindsAListValuePastALookupRowWithNoValue()
        OnUiThread(
            Sub()
                Dim View As New MyView
                Dim Combo As New MyCombo With {.LimitToList = 1, .Table = New DataTable}
                Combo.Table.Columns.Add("Value1")
                Combo.Table.Rows.Add(DBNull.Value)
                Combo.Table.Rows.Add("Tracers")
                View.Controls.Add(Combo)
                Combo.Text = "Tracers"
                Combo.Modified = True
                View.DefaultControl = Combo
                ' The null row comes first, so this passes only if the check goes on past it and
                ' finds Tracers in the second row.
                Assert.True(ValidateView(View))
            End Sub)
    End Sub

    <Fact>
    Public Sub RefreshReloadsTheStoreAndCancelKeepsAnUnsavedChange()
        WithProgram(
            Sub(Window)
                Dim Home As MyView = HomeView(Window)
                ' Written straight to the store behind the view, so only a reload from the store
                ' can show it.
                SetKey("Carousel", "1")
                ClickRibbon(Window, "refresh")
                Assert.Equal("1", Home.Controls("@Carousel").Text)

                Click(Home, "@Markers")
                Dim Question As String = Nothing
                ' Markers is unsaved, so Refresh asks first; the answer is queued before the click
                ' that opens the question.
                WhenDialog(
                    Sub(Dialog)
                        Question = DialogText(Dialog)
                        Click(Dialog, "Cancel")
                    End Sub)
                ClickRibbon(Window, "refresh")
                Assert.Equal("Save record?", Question)
                ' After Cancel the change stays in the box, is not stored, and Save stays
                ' available.
                Assert.Equal("1", Home.Controls("@Markers").Text)
                Assert.Equal("", GetKey("Markers", ""))
                Assert.True(RibbonEnabled(Window, "save"))
            End Sub)
    End Sub

    <Fact>
    Public Sub TheGamePathButtonFillsTheBoxAndTheBoxMenuEditsIt()
        WithProgram(
            Sub(Window)
                Dim Game As String = Path.Combine(TemporaryFolder(), "game.exe")
                File.WriteAllText(Game, "")
                Dim Home As MyView = HomeView(Window)
                Dim Box As MyText = Home.Controls("@ApplicationPath")
                WhenDialog(
                    Sub(Dialog)
                        ' The file dialog's name box is the editable combo; the Open button is
                        ' matched with "&" stripped, since that character marks its access key.
                        Descendants(Dialog).OfType(Of ComboBox).First(Function(Name) Name.DropDownStyle = ComboBoxStyle.DropDown).Text = Game
                        Descendants(Dialog).OfType(Of Button).First(Function(Button) Button.Text.Replace("&", "") = "Open").PerformClick()
                    End Sub)
                Click(Home, "filebox")
                Assert.Equal(Game, Box.Text)
                Assert.True(RibbonEnabled(Window, "save"))

                ' The box's right-click menu.
                For Each Command As String In {"Cut", "Paste"}
                    ' Selecting all first makes Cut empty the box and Paste replace it with what
                    ' Cut put on the clipboard, so Cut must run before Paste.
                    Box.SelectAll()
                    ' Button 3 is the right button; xdotool clicks at screen coordinates, and
                    ' WaitFor pumps messages until the menu shows.
                    MouseClick(Box, Box.ClientRectangle, 3)
                    WaitFor(Function() TextShortcut.Visible, "No menu on a right click.")
                    ' The item's Bounds are in the menu's coordinates, which MouseClick turns into
                    ' screen coordinates.
                    MouseClick(TextShortcut, TextShortcut.Items.Cast(Of ToolStripItem).First(Function(Item) Item.Text = Command).Bounds, 1)
                    WaitFor(Function() Box.Text = If(Command = "Cut", "", Game), Command & " did not change the box.")
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub LaunchStartsTheLauncher()
        WithProgram(
            Sub(Window)
                Dim Log As String = Path.Combine(Application.StartupPath, "Resources", "Launcher.log")
                ' The log can hold lines from earlier runs, so the check is for exactly one more
                ' line, waited for since the launcher runs as a separate process.
                Dim Before As Integer = If(File.Exists(Log), File.ReadAllLines(Log).Length, 0)
                ClickRibbon(Window, "launch")
                WaitFor(Function() File.Exists(Log) AndAlso File.ReadAllLines(Log).Length = Before + 1, "Launcher.log got no line.")
            End Sub)
    End Sub

End Class
