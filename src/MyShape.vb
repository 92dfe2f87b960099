''' <summary>
''' Flat borderless panel that is disabled and left out of tab order, drawn as a backdrop or line.
''' </summary>
Public Class MyShape : Inherits Panel
    Sub New()
        TabStop = False
        Enabled = False
        BorderStyle = BorderStyle.None
        BackColor = grey0
        Anchor = AnchorStyles.Top + AnchorStyles.Left
        DoubleBuffered = True
    End Sub
End Class
