''' <summary>
''' A borderless, double-buffered text box with fixed font, colours, minimum size and shared context
''' menu. Every command key goes to ProcessKeys with this box, and that result replaces the base
''' handling.
''' </summary>
Public Class MyText : Inherits TextBox

    Public Format As String
    Public OptionButton As Object

    Public Sub New()

        Me.Font = Segoe85
        Me.AutoSize = False

        Me.BackColor = grey0
        Me.ForeColor = grey9

        Me.MinimumSize = New Size(20, 15)
        Me.BorderStyle = BorderStyle.None
        Me.ContextMenuStrip = TextShortcut
        Me.DoubleBuffered = True

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Return ProcessKeys(keyData, Me)
    End Function

    Public Initialising As Boolean

End Class
