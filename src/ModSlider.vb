' Builds slider controls for view rows and handles their value changes. DrawSlider reads range,
' size, position and name from the row's Views entries, pairs the slider with its label, and
' subscribes SliderChanged. SliderChanged stores the value of an "@r", "@g", "@b" or "@w" slider
' and redraws the palette. Option Compare Text makes these name matches case-insensitive.
Option Compare Text

Module ModSlider

    Public Sub DrawSlider(ByVal Index As Integer, ByVal View As MyView)

        Dim Title As MyLabel = DrawLabel(Index, View)

        Dim Slider As New MySlider
        View.Controls.Add(Slider)
        View.DataControls.Add(Slider)
        ' The label is linked to the slider, and the slider is also registered in the view's
        ' DataControls.
        Title.ParentControl = Slider

        Slider.Minimum = PNZ(Views(View.Type, Index, 14), -10)
        Slider.Maximum = PNZ(Views(View.Type, Index, 15), 11)
        Slider.TickFrequency = 1

        Slider.Size = New Size(Views(View.Type, Index, Cols.Width), Views(View.Type, Index, Cols.Height))
        Slider.Location = New Point(Views(View.Type, Index, Cols.X), Views(View.Type, Index, Cols.Y))

        ' Name is the text after the last "." in the Reference, or all of it when there is no dot;
        ' SliderChanged matches it against "@r", "@g", "@b" and "@w".
        Slider.Name = Mid(Views(View.Type, Index, Cols.Reference), InStrRev(Views(View.Type, Index, Cols.Reference), ".") + 1)
        AddHandler Slider.ValueChanged, AddressOf SliderChanged

        ' The order matters: the title is raised last, so it stays above the slider where the two
        ' overlap.
        Slider.BringToFront()
        Title.BringToFront()

    End Sub


    Private Sub SliderChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Slider As MySlider = sender
        Dim Parent As MyView = sender.Parent
        ' Values set while the parent view is still initialising are ignored, so they neither
        ' overwrite r, g, b, w nor trigger a redraw.
        If Parent.Initialising Then Exit Sub

        Select Case Slider.Name

            Case Is = "@r", "@g", "@b", "@w"

                Select Case Slider.Name

                    Case Is = "@r" : r = Slider.Value
                    Case Is = "@g" : g = Slider.Value
                    Case Is = "@b" : b = Slider.Value
                    Case Is = "@w" : w = Slider.Value

                End Select

                ' The palette is redrawn on the parent view after each change to any of the four
                ' values.
                DrawPalette(22, Parent)

        End Select

    End Sub

End Module
