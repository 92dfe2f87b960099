' Borderless styled search box: Enter passes the linked grid to OpenGrid, and Down moves focus
' into that grid.
Imports System.Windows.Forms.ContextMenuStrip

Public Class MySearchText
    Inherits TextBox

    Public Sub New()

        Font = Segoe9
        ForeColor = grey9
        BackColor = grey0
        Margin = New Padding(0, 0, 0, 0)
        Padding = New Padding(2, 0, 0, 0)
        BorderStyle = BorderStyle.None
        ContextMenuStrip = SearchShortcut
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim View As MyView = Me.Parent
        ' Same lookup as the cell editor: the parent view's Tag selects the grid from the
        ' grandparent's Controls.
        Dim Grid As MyGrid = CType(Me.Parent.Parent, MyView).Controls.Item(View.Tag)

        ' WParam holds only the bare key code, so Shift+Enter or Ctrl+Down also match these cases.
        Select Case msg.WParam.ToInt32
            Case Keys.Enter
                OpenGrid(Grid)
                Return True
            Case Keys.Down
                Grid.Focus()
                ' Returning True consumes Down so the text box does not also handle it.
                Return True
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
