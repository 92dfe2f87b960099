''' <summary>
''' Modal dialog. Its views go into the "Workspace" panel, so a dialog button reaches the dialog as
''' View.Parent.Parent.
''' </summary>
Public Class MyDialog
    Inherits Form

    ''' <summary>
    ''' Distance from the owner's corner, for dialogs that follow their owner.
    ''' </summary>
    Public OffsetX As Integer
    Public OffsetY As Integer

    Public Sub New()
        Font = Segoe85
        BackColor = grey2
        ClientSize = New Size(416, 177)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        Dim Workspace As New MyWorkspace
        Workspace.Name = "Workspace"
        Workspace.Dock = DockStyle.Fill
        Controls.Add(Workspace)
    End Sub

End Class
