''' <summary>
''' A TrackBar that moves by one step for both change sizes, with no tick marks, a fixed size,
''' double buffering, and focus cues always drawn.
''' </summary>
Public Class MySlider
    Inherits TrackBar

    Public Sub New()
        MyBase.New()
        LargeChange = 1
        SmallChange = 1
        MyBase.AutoSize = False
        TickStyle = TickStyle.None
        MyBase.DoubleBuffered = True
    End Sub

    Public Modified As Boolean
    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return True
        End Get
    End Property

End Class
