''' <summary>
''' Start, About, Close and the licence gate the start runs through.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartShowsTheHomeViewAndTheRibbonBehindTheLicenceGate()
        WithProgram(
            Sub(Window)
                Dim Home As MyView = HomeView(Window)
                Assert.True(Home.Visible)
                For Each Name As String In {"@DeleteLogs", "@DeleteCache", "@Priority", "@ApplicationPath", "filebox",
                                            "@WhoDaBots", "@Tracers", "@Markers", "@BombSight", "@GroundMarkers", "@HUD", "@Carousel",
                                            "BlueSingle", "BlueDouble", "GreenSingle", "GreenDouble", "FreonStyle", "RedGreen", "HighContrast"}
                    Assert.True(Home.Controls(Name).Visible, Name)
                Next
                Assert.Equal(7, Home.Controls.OfType(Of MyPicture).Count(Function(Picture) Picture.Image IsNot Nothing))
                ' Not activated: About, and the view's own Refresh, Close and Launch.
                Assert.Equal({False, True, True, True, False, True},
                             {"save", "refresh", "close", "launch", "update", "about"}.Select(Function(Name) RibbonEnabled(Window, Name)))
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutAConnectionOnlyAnActivatedInstallGetsTheDisconnectedButtons()
        OnUiThread(
            Sub()
                WhenDialog(Sub(Dialog) Click(Dialog, "Close"))
                Dim Window As FormWorkspaces = StartProgram()
                Assert.False(RibbonEnabled(Window, "update"))
                ' Disposed so the next StartProgram gets a fresh default instance of the window.
                Window.Dispose()

                SetKey("Activation", "TEST-ACTIVATED")
                WhenDialog(Sub(Dialog) Click(Dialog, "Close"))
                Window = StartProgram()
                ' The same start without a connection now enables Update and About, only because
                ' the install is marked activated.
                Assert.True(RibbonEnabled(Window, "update"))
                Assert.True(RibbonEnabled(Window, "about"))
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheNameAndVersionUntilOk()
        WithProgram(
            Sub(Window)
                Dim Text As String = Nothing
                WhenDialog(
                    Sub(Dialog)
                        Text = DialogText(Dialog)
                        Click(Dialog, "Ok")
                    End Sub)
                ClickRibbon(Window, "about")
                ' DialogText joins separate labels with spaces, so the name and version lines must
                ' come from one label broken by vbCrLf.
                Assert.Contains(AppName & vbCrLf & "Version " & AppVersion, Text)
                ' After Ok, no dialog of the program's type is left visible.
                Assert.DoesNotContain(Application.OpenForms.OfType(Of MyDialog), Function(Dialog) Dialog.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosingWithAnUnsavedChangeAsksAndCancelKeepsTheWindowOpen()
        WithProgram(
            Sub(Window)
                Click(HomeView(Window), "@Tracers")
                Dim Question As String = Nothing
                WhenDialog(
                    Sub(Dialog)
                        Question = DialogText(Dialog)
                        ' Descendants walks controls in collection order, so this also fixes the
                        ' order of the three buttons.
                        Assert.Equal({"Yes", "No", "Cancel"}, Descendants(Dialog).OfType(Of MyDialogButton).Select(Function(Button) Button.Text))
                        Click(Dialog, "Cancel")
                    End Sub)
                ClickRibbon(Window, "close")
                Assert.Equal("Save record?", Question)
                ' Cancel leaves the window open with the change still unsaved.
                Assert.True(Window.Visible)

                ' The window's close box asks the same; No closes without saving.
                WhenDialog(Sub(Dialog) Click(Dialog, "No"))
                Window.Close()
                Assert.False(Window.Visible)
                ' Tracers was never stored, so its key still reads as empty.
                Assert.Equal("", GetKey("Tracers", ""))
            End Sub)
    End Sub

End Class
