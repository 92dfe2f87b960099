''' <summary>
''' Non-focusable, fixed-size, right-aligned label with the default small font and greys. Each click
''' passes focus to ParentControl through LabelClick.
''' </summary>
Public Class MyLabel
    Inherits Label
    Public ParentControl As Control

    Public Sub New()
        Me.Font = Segoe85
        TabStop = False
        AutoSize = False
        ForeColor = grey9
        BackColor = grey2
        BorderStyle = BorderStyle.None
        Padding = New Padding(0, 0, 0, 0)
        TextAlign = ContentAlignment.MiddleRight
        DoubleBuffered = True

        AddHandler Me.Click, AddressOf LabelClick
    End Sub

End Class
