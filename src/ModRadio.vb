' Builds radio options from rows of the Views table. A group row becomes a hidden text box that
' stores the chosen value, and each option row becomes a caption label plus a small button drawn
' with radio images. DrawRadio finds its group by the name in the row's Tab column, so the group
' must be drawn first in the same view. RadioClick keeps at most one option selected, copies its
' value into the group's text and reports the change to the view.
Option Compare Text

Module ModRadio

    Public Sub DrawRadioGroup(Index As Integer, View As MyView)
        Dim Group As New MyRadioGroup
        View.Controls.Add(Group)
        ' The group is registered among the view's data controls, and its Text holds the selected
        ' value.
        View.DataControls.Add(Group)
        DrawLabel(Index, View).BringToFront()
        Group.TabStop = False
        ' A zero size keeps the text box out of sight while it still stores the value.
        Group.Size = New Size(0, 0)
        Group.Tag = Views(View.Type, Index, Cols.Tag)
        Group.Name = Views(View.Type, Index, Cols.Reference)
        Group.Location = New Point(Views(View.Type, Index, Cols.X) + 3, Views(View.Type, Index, Cols.Y) + 3)
    End Sub

    Public Sub DrawRadio(Index As Integer, View As MyView)
        Dim Label As New MyLabel
        View.Controls.Add(Label)
        Label.Text = Views(View.Type, Index, Cols.Text)
        Label.Visible = PNZ(Views(View.Type, Index, Cols.Visible), 1)
        Label.Size = New Size(Views(View.Type, Index, Cols.LabelWidth), Views(View.Type, Index, Cols.LabelHeight) - 1)
        Label.Location = New Point(Views(View.Type, Index, Cols.LabelX), Views(View.Type, Index, Cols.LabelY) - 1)
        Label.BringToFront()
        AddHandler Label.Click, AddressOf LabelClick
        Dim Radio As New MyRadio
        View.Controls.Add(Radio)
        Label.ParentControl = Radio
        ' The Tab column gives the group row's reference, and that group control must already be
        ' in the view.
        Dim Group As MyRadioGroup = View.Controls.Item(Views(View.Type, Index, Cols.Tab))
        Radio.Group = Group
        ' Options are keyed by their reference, so two options with the same reference in one
        ' group make Add throw.
        Group.Radios.Add(Radio, Views(View.Type, Index, Cols.Reference), Nothing, Group.Radios.Count)
        Radio.Tag = Views(View.Type, Index, Cols.Tag)
        Radio.Value = Views(View.Type, Index, Cols.Reference)
        Radio.Name = Views(View.Type, Index, Cols.Reference)
        Radio.Visible = PNZ(Views(View.Type, Index, Cols.Visible), 1)
        Radio.Location = New Point(Views(View.Type, Index, Cols.X), Views(View.Type, Index, Cols.Y) + 3)
        Radio.Size = New Size(16, 16)
        Radio.BackColor = grey0
        Radio.BackgroundImage = BlendImage(My.Resources.radio, View.BackColor)
        ' A reference that contains a dot draws the option disabled.
        If InStr(Views(View.Type, Index, Cols.Reference), ".") > 0 Then
            Radio.Enabled = False
        End If
        Radio.BringToFront()
        AddHandler Radio.Click, AddressOf RadioClick
        AddHandler Radio.Enter, AddressOf RadioEnter
        AddHandler Radio.Leave, AddressOf RadioLeave
    End Sub

    Private Sub RadioEnter(sender As Object, e As EventArgs)
        Dim Radio As MyRadio = CType(sender, MyRadio)
        Dim View As MyView = CType(Radio.Parent, MyView)
        Radio.BackColor = Blue2
        ' Focus changes while the view is initialising do not move the view's default control.
        If Not View.Initialising Then
            View.DefaultControl = Radio
        End If
    End Sub

    Private Sub RadioLeave(sender As Object, e As EventArgs)
        Dim Radio As MyRadio = CType(sender, MyRadio)
        Dim View As MyView = CType(Radio.Parent, MyView)
        Radio.BackColor = grey0
        If Not View.Initialising Then
            View.DefaultControl = Radio
        End If
    End Sub

    Private Sub RadioClick(sender As Object, e As EventArgs)
        Dim Radio As MyRadio = CType(sender, MyRadio)
        Dim View As MyView = sender.parent
        Dim Image As Image = Radio.BackgroundImage
        ' Clicking the selected option clears it and empties the group text. Clicking any other
        ' option selects it.
        If Radio.State = 1 Then
            Radio.State = 0
            Radio.Group.Text = ""
            Radio.BackgroundImage = BlendImage(My.Resources.radio, Radio.Parent.BackColor)
        Else
            Radio.State = 1
            Radio.Group.Text = Radio.Value
            Radio.BackgroundImage = BlendImage(My.Resources.radioselected, Radio.Parent.BackColor)
        End If
        ' Every other option in the group is drawn unselected, matched by window handle.
        For Each sibling As MyRadio In Radio.Group.Radios
            If sibling.Handle <> Radio.Handle Then
                sibling.State = 0
                sibling.BackgroundImage = BlendImage(My.Resources.radio, Radio.Parent.BackColor)
            End If
        Next sibling
        ' The group is marked as changed before ViewChanged tells the view.
        Radio.Group.Modified = True
        ViewChanged(View)
    End Sub


End Module
