''' <summary>
''' Update, on an activated install without logins, with python's http.server as the update
''' location.
''' </summary>
Public Class UpdateTests

    ''' <summary>
    ''' Runs Body on the program started activated, with UpdateAddress at a server of Served whose
    ''' version.txt names Version (by default the program's own).
    ''' </summary>
    Private Sub WithUpdateServer(Served As String, Body As Action(Of FormWorkspaces), Optional Version As String = Nothing)
        ' The http.server runs for the whole of WithProgram and is stopped when the Using block
        ' ends, so every update check in Body can reach it.
        Using Web As New Service("-m http.server --bind 127.0.0.1 {0} --directory """ & Served & """")
            WithProgram(Body,
                Sub(Sql)
                    ' With no Version given, version.txt holds AppVersion itself, so the served
                    ' release is no newer than the running one.
                    File.WriteAllText(Path.Combine(Served, "version.txt"), If(Version, AppVersion))
                    SetKey("Activation", "TEST-ACTIVATED")
                    SetKey("UpdateAddress", "http://127.0.0.1:" & Web.Port)
                    Sql.Execute("INSERT INTO tblApplication (Id, option20) VALUES (100000, 0)")
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub UpdatePutsTheNewerServedProgramInPlaceAndOffersRestart()
        Dim Served As String = TemporaryFolder()
        Dim Program As String = GetType(FormWorkspaces).Assembly.Location
        Dim Original As Byte() = File.ReadAllBytes(Program)
        ' NewBuild is the current assembly plus one zero byte, so the asserts can tell which of
        ' the two builds is on disk.
        Dim NewBuild As Byte() = Original.Concat({CByte(0)}).ToArray()
        Try
            WithUpdateServer(Served,
                Sub(Window)
                    ' The dialog handler is registered before the ribbon click at the end of this
                    ' Sub, so it is ready when the update dialog opens.
                    WhenDialog(
                        Sub(Dialog)
                            ' Nothing to download yet: the update fails and the program stays.
                            Click(Dialog, "Update")
                            ' Only version.txt is served at this point, so the download has
                            ' nothing to fetch and the installed file must stay unchanged.
                            WaitFor(Function() Find(Dialog, "LabelStatus").Text.StartsWith("The update failed"), "No failure shown.")
                            Assert.Equal(Original, File.ReadAllBytes(Program))

                            ' The new build is served under the same file name as the running
                            ' assembly.
                            File.WriteAllBytes(Path.Combine(Served, Path.GetFileName(Program)), NewBuild)
                            Click(Dialog, "Update")
                            WaitFor(Function() Dialog.Controls.Find("Restart", True).Any(), "No Restart offered.")
                            Assert.Equal(100, CType(Find(Dialog, "ProgressBar"), ProgressBar).Value)
                            Assert.Equal(NewBuild, File.ReadAllBytes(Program))
                            ' A successful update keeps the replaced build beside the program with
                            ' an .old suffix.
                            Assert.Equal(Original, File.ReadAllBytes(Program & ".old"))
                            Click(Dialog, "Close")
                        End Sub)
                    ClickRibbon(Window, "update")
                End Sub, "9.0.0" & vbLf)
        Finally
            ' The assembly and its .old copy are restored even when an assert fails, so later
            ' tests load the unchanged program.
            File.WriteAllBytes(Program, Original)
            File.Delete(Program & ".old")
        End Try
    End Sub

    <Fact>
    Public Sub UpdateSaysWhenNothingIsNewerOrTheAddressDoesNotAnswer()
        WithUpdateServer(TemporaryFolder(),
            Sub(Window)
                ' Dialog texts are collected in the order the two checks open their dialogs.
                Dim Texts As New List(Of String)
                Dim Answer As Action(Of Form) = Sub(Dialog)
                                                    Texts.Add(DialogText(Dialog))
                                                    Click(Dialog, "Ok")
                                                End Sub
                WhenDialog(Answer)
                ClickRibbon(Window, "update")
                ' FreePort gives a port with no server listening on it, so the second check gets
                ' no answer.
                SetKey("UpdateAddress", "http://127.0.0.1:" & Service.FreePort())
                WhenDialog(Answer)
                ClickRibbon(Window, "update")
                ' This test passes no Version, so the served version equals AppVersion and the
                ' first check reports no newer release.
                Assert.Contains("Version " & AppVersion & " is up to date.", Texts(0))
                Assert.Contains("Could not check for an update.", Texts(1))
            End Sub)
    End Sub

End Class
