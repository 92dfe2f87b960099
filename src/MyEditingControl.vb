' Grid cell editor that routes the Enter key to OpenGrid instead of the default editing behaviour.
Imports System.Windows.Forms.DataGridView

Public Class MyEditingControl
    Inherits DataGridViewTextBoxEditingControl

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim View As MyView = Me.Parent
        ' The parent view's Tag is the key for finding the sibling grid among the grandparent's
        ' controls.
        Dim Grid As MyGrid = CType(Me.Parent.Parent, MyView).Controls.Item(View.Tag)

        Select Case msg.WParam.ToInt32
            Case Keys.Enter
                OpenGrid(Grid)
                ' True marks Enter as handled, so the base handling never runs.
                Return True
        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
