''' <summary>
''' Single-row, non-scrolling flow panel that lays its children out left to right from a 20-pixel
''' left inset and stretches with its parent's width.
''' </summary>
Public Class MyRibbonBar
    Inherits FlowLayoutPanel

    Public Sub New()
        AutoSize = False
        AutoScroll = False
        WrapContents = False
        BackColor = SystemColors.Window
        Padding = New Padding(20, 0, 0, 0)
        FlowDirection = FlowDirection.LeftToRight
        Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        DoubleBuffered = True
    End Sub
End Class
