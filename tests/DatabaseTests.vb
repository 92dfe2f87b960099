''' <summary>
''' Connecting to the database and logging in.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub TheConnectDialogStoresTheSettingsAndConnects()
        Using Sql As New SqlStandIn
            OnUiThread(
                Sub()
                    Dim Message As String = Nothing
                    ' UseIt is not called, so the store that OnUiThread clears stays empty and the
                    ' start has to ask for the connection through this dialog.
                    WhenDialog(
                        Sub(Dialog)
                            Find(Dialog, "@server").Text = Sql.Server
                            Find(Dialog, "@Database").Text = SqlStandIn.Database
                            Find(Dialog, "@User").Text = SqlStandIn.User
                            Find(Dialog, "@Password").Text = "wrong"
                            Click(Dialog, "Connect")
                            Message = Find(Dialog, "Message").Text
                            ' A failed assertion in here is collected by the pump, closes the
                            ' dialog and is rethrown when the test ends.
                            Assert.True(Dialog.Visible)
                            Find(Dialog, "@Password").Text = SqlStandIn.Password
                            Click(Dialog, "Connect")
                        End Sub)
                    Dim Window As FormWorkspaces = StartProgram()
                    ' Checked only after the start returns, since the answer ran inside it.
                    Assert.Contains("Login failed", Message)
                    Assert.Equal(ConnectionState.Open, AdoNet.State)
                    Assert.True(HomeView(Window).Visible)

                    ' The next start connects from the stored settings without asking.
                    Window.Dispose()
                    ' StartProgram closes AdoNet first and no answer is queued, so an open
                    ' connection with no dialog shows the stored settings were used.
                    StartProgram()
                    Assert.Equal(ConnectionState.Open, AdoNet.State)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ASecuredInstallLetsInOnlyAUserWithTheRightPassword()
        Dim Message As String = Nothing
        WithProgram(
            Sub(Window)
                Assert.Equal("Login Failed", Message)
                Assert.Equal("pilot", AppUser)
                Assert.True(RibbonEnabled(Window, "update"))
            End Sub,
            Sub(Sql)
                SetKey("Activation", "TEST-ACTIVATED")
                Sql.Execute("INSERT INTO tblApplication (Id, option20) VALUES (100000, 1)")
                ' Execute binds the values to @p0, @p1 and @p2 in order; the password is kept as
                ' its SHA256 hash, so logging in with "wings" has to match that hash.
                Sql.Execute("INSERT INTO tblPeople (Username, Password, UserType) VALUES (@p0, @p1, @p2)", "pilot", SHA256("wings"), "Pilot")
                WhenDialog(
                    Sub(Dialog)
                        Find(Dialog, "Username").Text = "pilot"
                        ' A wrong password first, so the failure message is read and the dialog
                        ' must stay open for the second try.
                        Find(Dialog, "Password").Text = "feathers"
                        Click(Dialog, "Login")
                        Message = Find(Dialog, "Message").Text
                        Assert.True(Dialog.Visible)
                        Find(Dialog, "Password").Text = "wings"
                        Click(Dialog, "Login")
                    End Sub)
            End Sub)
    End Sub

End Class
