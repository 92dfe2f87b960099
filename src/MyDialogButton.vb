''' <summary>
''' A flat, fixed 96 by 25 button for dialogs, coloured from shared grey and blue values, that sends
''' clicks to DialogClick and carries a DialogResult in Result.
''' </summary>
Public Class MyDialogButton
    Inherits Button

    Public Result As DialogResult

    Sub New()
        TabStop = True
        Font = Segoe85
        BackColor = grey2
        ForeColor = grey9
        Size = New Size(96, 25)
        Padding = New Padding(0)
        TextAlign = ContentAlignment.TopCenter
        Anchor = AnchorStyles.Top Or AnchorStyles.Left
        FlatStyle = System.Windows.Forms.FlatStyle.Flat
        FlatAppearance.BorderSize = 1
        FlatAppearance.BorderColor = grey6
        FlatAppearance.MouseOverBackColor = Blue2
        FlatAppearance.MouseDownBackColor = Blue3
        BringToFront()
        DoubleBuffered = True
        AddHandler Me.Click, AddressOf DialogClick
    End Sub

    ''' <summary>
    ''' Hides the focus rectangle while the button stays a tab stop.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
