''' <summary>
''' Status label near the top right. Its fore and back colours start equal, so text stays hidden
''' until FadeNotifier darkens it, and Executing marks a running fade.
''' </summary>
Public Class MyNotifier
    Inherits Label
    Public Executing As Boolean

    Public Sub New()
        TabStop = False
        Font = Segoe105
        AutoSize = False
        Name = "Notifier"
        ForeColor = SystemColors.Window
        BackColor = SystemColors.Window
        Size = New Size(300, 25)
        Location = New Point(1000, 4)
        TextAlign = ContentAlignment.MiddleRight
        Anchor = AnchorStyles.Top Or AnchorStyles.Right
        DoubleBuffered = True
    End Sub
End Class
