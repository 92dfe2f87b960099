''' <summary>
''' Menu item with zero padding, right-aligned text and the application colours; ParentControl is
''' left for callers to set.
''' </summary>
Public Class MyToolStripItem : Inherits ToolStripMenuItem
    Public ParentControl As Control
    Sub New()
        Font = Segoe85
        Padding = New Padding(0)
        TextAlign = ContentAlignment.MiddleRight
        BackColor = grey0
        ForeColor = grey9
    End Sub
End Class
