''' <summary>
''' The main window: the ribbon on top and the "Workspaces" panel below it, which holds the
''' "Background" and one workspace for each open view. The modules reach this form through its
''' default instance.
''' </summary>
Public Class FormWorkspaces
    Inherits Form

    Public Sub New()
        ClientSize = New Size(1000, 600)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub FormWorkspacesLoad(sender As Object, e As EventArgs) Handles Me.Load
        Text = AppName
        InitColors()
        BackColor = grey2
        LoadArrays()
        ' The controls drawn below take these menus as they are created.
        DrawTextShortcut()
        DrawComboShortcut()
        DrawGridShortcut()
        DrawEditShortcut()
        DrawSearchShortcut()
        DrawEventShortcut()
        DrawDragShortcut()
        DrawTimeShortcut()
        Controls.Add(New MyNotifier)

        WorkSpaces = New MyWorkspace
        Controls.Add(WorkSpaces)
        WorkSpaces.Name = "Workspaces"
        WorkSpaces.Location = New Point(0, 121)
        WorkSpaces.Size = New Size(ClientSize.Width, ClientSize.Height - 121)
        WorkSpaces.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Dim Background As New MyWorkspace
        WorkSpaces.Controls.Add(Background)
        Background.Name = "Background"
        Background.BackColor = grey1
        Background.Dock = DockStyle.Fill

        DrawRibbonBar()
        DrawRibbon(0)
        ' SetDefaultButtons reads tblApplication, so an activated install needs the connection.
        If GetConn() Or PNZ(GetKey("Activation", ""), "0") = "0" Then
            SetDefaultButtons()
        Else
            EnabledButtons = Disconnected
            SetRibbon("")
        End If
        DrawWorkspace(60, 0, 0)
    End Sub

    Private Sub FormWorkspacesClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = CloseWorkspaces() = MsgBoxResult.Cancel
    End Sub

End Class
