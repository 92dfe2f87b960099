''' <summary>
''' Panel with double buffering turned on to reduce flicker when it is redrawn.
''' </summary>
Public Class MyRibbon
    Inherits Panel

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class
