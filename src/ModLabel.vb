''' <summary>
''' Creates the caption label for one row of the Views table of a view's type, and passes label
''' clicks on to the control the label belongs to. DrawLabel attaches and lays out the label only
''' when the row's label width is positive. Otherwise it returns a detached, empty label, which
''' callers such as DrawRadioGroup still receive.
''' </summary>
Module ModLabel

    Public Function DrawLabel(index As Integer, View As MyView) As MyLabel
        Dim Label As New MyLabel
        Dim W As Integer = Views(View.Type, index, Cols.LabelWidth)
        Dim H As Integer = Views(View.Type, index, Cols.LabelHeight)
        Dim X As Integer = Views(View.Type, index, Cols.LabelX)
        Dim Y As Integer = Views(View.Type, index, Cols.LabelY)
        If W > 0 Then
            View.Controls.Add(Label)
            Label.Text = Views(View.Type, index, Cols.Text)
            Label.Name = "Label" & PNZ(Views(View.Type, index, Cols.Reference), Label.Text)
            Label.Visible = PNZ(Views(View.Type, index, Cols.Visible), True)
            Label.TextAlign = PNZ(Views(View.Type, index, Cols.Alignment), ContentAlignment.MiddleRight)
            Label.Anchor = PNZ(Views(View.Type, index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
            ' A negative Y is an offset from the bottom edge: view height 400, label height 20 and
            ' Y -10 give Y 370.
            If Y < 0 Then
                Y = View.Height - H + Y
            End If
            ' A negative X counts from the right edge in the same way: view width 600, label width
            ' 100 and X -20 give X 480.
            If X < 0 Then
                X = View.Width - W + X
            End If
            If W < 1 Then
                W = View.Width - X + 3 + W
            End If
            If H < 1 Then
                H = View.Height - Y + 3 + H
            End If
            Label.Location = New Point(X, Y - 1)
            Label.Size = New Size(W, H)
            Dim Font As Font = Views(View.Type, index, Cols.Font)
            ' A new regular-style font is built from the row's font, so a bold or italic row font
            ' still gives a plain caption.
            If Not IsNothing(Font) Then
                Label.Font = New Font(Font, FontStyle.Regular)
            End If
        End If
        Return Label
    End Function

    Sub LabelClick(sender As Object, e As EventArgs)
        Dim Label As MyLabel = CType(sender, MyLabel)
        ' Only labels given a ParentControl, such as radio captions, pass focus on.
        If Not IsNothing(Label.ParentControl) Then
            Label.ParentControl.Focus()
        End If
    End Sub

End Module
