'Control Types

Public Class MyRadio
    Inherits Button
    ''' <summary>
    ''' The value is 1 when this option is selected and 0 otherwise, and RadioClick sets it.
    ''' </summary>
    Public State As Integer
    ''' <summary>
    ''' This value is copied into the group's Text when this option is selected.
    ''' </summary>
    Public Value As String
    Public Group As MyRadioGroup

    ''' <summary>
    ''' Turns off the focus rectangle, because RadioEnter shows focus with a blue back colour
    ''' instead.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New()
        Font = Segoe8
        TabStop = True
        BackColor = grey0
        ForeColor = grey2
        Margin = New Padding(0, 0, 0, 0)
        Padding = New Padding(0, 0, 0, 0)
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        FlatAppearance.BorderColor = grey5
        FlatAppearance.MouseOverBackColor = Blue3
        FlatAppearance.MouseDownBackColor = Blue4
        BackgroundImageLayout = ImageLayout.Center
        DoubleBuffered = True
    End Sub

End Class
