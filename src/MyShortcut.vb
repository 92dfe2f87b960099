''' <summary>
''' Context menu in the application font and colours with no drop shadow, its opacity taken from
''' DefaultOpacity; ParentHandle is left for callers to set.
''' </summary>
Public Class MyShortcut : Inherits ContextMenuStrip

    Public ParentHandle As IntPtr

    Sub New()
        Font = Segoe85
        BackColor = grey0
        ForeColor = grey9
        ShowImageMargin = True
        DropShadowEnabled = False
        AllowTransparency = True
        Opacity = CDbl(DefaultOpacity)
        DoubleBuffered = True
    End Sub
End Class
