''' <summary>
''' Disabled, non-focusable picture box with a thin border and transparent background, anchored top
''' left.
''' </summary>
Public Class MyPicture
    Inherits PictureBox

    Public Sub New()
        TabStop = False
        Enabled = False
        BackColor = Color.Transparent
        BorderStyle = BorderStyle.FixedSingle
        Anchor = AnchorStyles.Top Or AnchorStyles.Left
        DoubleBuffered = True
    End Sub

End Class
