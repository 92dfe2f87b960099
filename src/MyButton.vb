''' <summary>
''' Flat button used for the ribbon, the tabs, the view bars and the option buttons beside text
''' boxes. The fields tell the click handlers what the button belongs to.
''' </summary>
Public Class MyButton
    Inherits Button

    ''' <summary>
    ''' The text box or combo an option button fills.
    ''' </summary>
    Public Textbox As Object
    Public Workspace As MyWorkspace
    Public View As MyView
    Public Type As Integer
    ''' <summary>
    ''' Ribbon group caption under the button.
    ''' </summary>
    Public Group As Label
    Public Helptext As String
    ''' <summary>
    ''' Greyed copy at the same place; SetRibbon brings one of the pair to the front.
    ''' </summary>
    Public DisabledButton As MyButton

    Public Sub New()
        Font = Segoe85
        TabStop = False
        BackColor = grey2
        ForeColor = grey9
        Margin = New Padding(0)
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        FlatAppearance.MouseOverBackColor = Blue2
        FlatAppearance.MouseDownBackColor = Blue3
        DoubleBuffered = True
    End Sub

    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False
        End Get
    End Property

End Class
