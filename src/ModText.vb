Option Compare Text

Module ModText

    ''' <summary>
    ''' Draws the label and text box of a textbox, ssbox, datebox, password, timebox, phonebox,
    ''' moneybox, numberbox, decimalbox, integerbox, filebox or folderbox row, with the option
    ''' button the row type calls for. A width below 1 is measured back from the view's right edge.
    ''' </summary>
    Public Sub DrawTextBox(Index As Integer, View As MyView)
        Dim Label As MyLabel = DrawLabel(Index, View)
        Dim Text As New MyText
        View.Controls.Add(Text)
        View.DataControls.Add(Text)
        Label.ParentControl = Text
        Text.Tag = Views(View.Type, Index, Cols.Tag)
        Text.Name = Views(View.Type, Index, Cols.Reference)
        Text.MaxLength = Views(View.Type, Index, 13)
        Text.Visible = PNZ(Views(View.Type, Index, Cols.Visible), True)
        Text.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
        If Text.Tag = "password" Then Text.PasswordChar = "*"c
        ' Mono gives a text box a menu of its own, which would stand in front of TextShortcut.
        Text.ContextMenu = Nothing
        ' Like the combo, the box sits 3 pixels inside its cell.
        Text.Location = New Point(Views(View.Type, Index, Cols.X) + 3, Views(View.Type, Index, Cols.Y) + 3)
        Dim Width As Integer = Views(View.Type, Index, Cols.Width)
        If Width < 1 Then Width = View.Width - Text.Left + Width
        Text.Size = New Size(Width - 6, Views(View.Type, Index, Cols.Height) - 6)
        Text.BringToFront()
        ' A 2 pixel pad in the box's colour, then a 1 pixel grey edge, behind the box.
        For Each Edge As Integer In {2, 3}
            Dim Frame As New MyShape
            View.Controls.Add(Frame)
            Frame.BackColor = If(Edge = 2, Text.BackColor, grey5)
            Frame.Bounds = Rectangle.Inflate(Text.Bounds, Edge, Edge)
            Frame.Anchor = Text.Anchor
        Next
        DrawOptionButton(Text, View)
        AddHandler Text.TextChanged, AddressOf TextBoxChanged
        AddHandler Text.Enter, AddressOf TextEnter
        AddHandler Text.Leave, AddressOf TextEnter
        AddHandler Text.MouseUp, AddressOf TextMouseUp
    End Sub

    Private Sub TextBoxChanged(sender As Object, e As EventArgs)
        ViewChanged(sender.Parent)
    End Sub

    ''' <summary>
    ''' Outside initialisation, the box entered or left becomes the view's default control.
    ''' </summary>
    Private Sub TextEnter(sender As Object, e As EventArgs)
        Dim View As MyView = sender.Parent
        If Not View.Initialising Then View.DefaultControl = sender
    End Sub

    Private Sub TextMouseUp(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then ShowTextShortcut(sender)
    End Sub

    ''' <summary>
    ''' False, after saying so, when a date, time or number box holds text of another kind. Any
    ''' other control passes.
    ''' </summary>
    Public Function TextValidated(sender As Object, e As EventArgs) As Boolean
        If TypeOf sender IsNot MyText OrElse sender.Text = "" Then Return True
        Dim Valid As Boolean = True
        Select Case sender.Tag
            Case "datebox", "timebox"
                Valid = IsDate(sender.Text)
            Case "moneybox", "numberbox", "decimalbox", "integerbox"
                Valid = IsNumeric(sender.Text)
        End Select
        If Not Valid Then
            sender.Focus()
            DrawDialog("OK", "Entry", "Please correct " & sender.Text & ".", My.Resources.list)
        End If
        Return Valid
    End Function

    ''' <summary>
    ''' Enter moves on to the next control; other keys get the text box's own handling.
    ''' </summary>
    Public Function ProcessKeys(keyData As Keys, Text As MyText) As Boolean
        If keyData <> Keys.Enter Then Return False
        Text.Parent.SelectNextControl(Text, True, True, False, True)
        Return True
    End Function

End Module
