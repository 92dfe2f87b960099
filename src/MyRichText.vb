''' <summary>
''' Borderless, double-buffered rich text box in the application font and colours, using the shared
''' TextShortcut menu.
''' </summary>
Public Class MyRichText : Inherits RichTextBox
    Sub New()
        Font = Segoe85
        AutoSize = False
        BackColor = grey0
        BorderStyle = BorderStyle.None
        ContextMenuStrip = TextShortcut
        ForeColor = grey9
        DoubleBuffered = True
    End Sub
End Class
