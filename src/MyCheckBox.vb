''' <summary>
''' A class to extend the inbuilt Button class.
''' </summary>
Public Class MyCheckBox
    Inherits Button
    ''' <summary>
    ''' Inherits Button, not CheckBox. The value is kept in Text as 0 or 1, and the background image
    ''' shows the state.
    ''' </summary>
    Public ParentView As MyView
    Public Modified As Boolean = False

    Public Sub New()

        Font = Segoe8  '-------------------------Set the checkbox's font and style
        TabStop = True '-----------------------------Get the checkbox added to the tab order
        BackColor = grey2
        ForeColor = grey2
        Margin = New Padding(0, 0, 0, 0)
        ' A top padding of 100 on a 16 x 16 control pushes the Text value out of sight.
        Padding = New Padding(0, 100, 0, 0)
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0 '-------------Make the checkbox's border invisible
        FlatAppearance.BorderColor = grey5
        FlatAppearance.MouseOverBackColor = Blue3
        FlatAppearance.MouseDownBackColor = Blue4
        BackgroundImageLayout = ImageLayout.Center
        DoubleBuffered = True

    End Sub

    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False 'returning False turns off focus cues (dotted line)
        End Get
    End Property

End Class
