Option Compare Text
Imports System.Security.Cryptography
Module ModCheck

    ''' <summary>
    ''' Create a checkbox and load its properties from a row of Views
    ''' </summary>
    Sub DrawCheckbox(ByVal Index As Integer, View As MyView)

        Dim Label As New MyLabel
        View.Controls.Add(Label) '--------Add the label to the form

        Dim X = CInt(Views(View.Type, Index, Cols.LabelX)) '----Load the checkbox's properties
        ' With X = -10, a view 400 wide and a label 120 wide, X becomes 250. The 16 px checkbox
        ' then ends 14 px inside the right edge.
        If X < 0 Then X = View.Width + X - 16 - 4 - Views(View.Type, Index, Cols.LabelWidth) '--------Left to right, right to left
        If Views(View.Type, Index, 2) = 1 Then Label.Font = Segoe85Bold '--Set the Label's font
        Label.Text = Views(View.Type, Index, Cols.Text) '--Text
        Label.Visible = PNZ(Views(View.Type, Index, Cols.Visible), 1)
        ' The label is one pixel shorter than the row's height.
        Label.Size = New Size(Views(View.Type, Index, Cols.LabelWidth), Views(View.Type, Index, Cols.LabelHeight) - 1) '-----------Size
        Label.Location = New Point(X, Views(View.Type, Index, Cols.LabelY)) '--------Position
        Label.BringToFront()
        Label.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
        Label.TextAlign = ContentAlignment.MiddleRight
        AddHandler Label.Click, AddressOf LabelClick

        Dim Check As New MyCheckBox
        View.Controls.Add(Check) '--------Add the checkbox to the form
        View.DataControls.Add(Check, Nothing, Nothing, Nothing)

        Label.ParentControl = Check
        Check.Tag = Views(View.Type, Index, Cols.Tag) '----------------id
        ' Keeps only the part after the last ".", so "a.b" gives "b". A field with no dot is kept
        ' whole.
        Check.Name = Mid(Views(View.Type, Index, Cols.Reference), InStrRev(Views(View.Type, Index, Cols.Reference), ".", , 1) + 1) '--------------------field
        Check.Visible = PNZ(Views(View.Type, Index, Cols.Visible), 1)
        ' The checkbox takes its Y from Cols.Y, while the label takes its Y from Cols.LabelY.
        Check.Location = New Point(X + Label.Width, Views(View.Type, Index, Cols.Y) + 3) '-----------------------------------------------------Position
        Check.Size = New Size(16, 16) '-------------------------Size
        Check.BackColor = grey0
        ' Check.Parent is only set after the control is added to the view, so this must stay below
        ' that line.
        Check.BackgroundImage = BlendImage(My.Resources.check, Check.Parent.BackColor) '-----------------Make the image blend in with the background color, otherwise it may have a border
        Check.ParentView = View '-----------------------------Provides access to the view
        Check.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
        If InStr(Views(View.Type, Index, Cols.Reference), ".") > 0 Then Check.Enabled = False '----Disable controls where []. appears in the dictionary field
        Check.BringToFront()
        AddHandler Check.Click, AddressOf CheckClick
        AddHandler Check.Enter, AddressOf CheckEnter
        AddHandler Check.Leave, AddressOf CheckLeave

    End Sub

    ''' <summary>
    ''' Called when the checkbox gets focus
    ''' </summary>
    Sub CheckEnter(sender As Object, e As EventArgs)
        Dim Control As MyCheckBox = sender
        Control.BackColor = Blue2
        If Control.Parent.GetType() Is GetType(MyView) Then '-Find the view containing the checkbox
            Dim View As MyView = Control.ParentView
            ' Focus changes while the view is being built do not change the default control.
            If View.Initialising = False Then
                View.DefaultControl = Control '-------When a view is activated, the control that was last accessed should get focus
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when the checkbox loses focus
    ''' </summary>
    Sub CheckLeave(sender As Object, e As EventArgs)
        Dim Control As MyCheckBox = sender
        Control.BackColor = grey0
        If Control.Parent.GetType() Is GetType(MyView) Then '-Find the view containing the checkbox
            Dim View As MyView = Control.ParentView
            If View.Initialising = False Then
                View.DefaultControl = Control '------When a view is activated, the control that was last accessed should get focus
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when the checkbox is clicked
    ''' </summary>
    Sub CheckClick(sender As Object, e As EventArgs)
        Dim Control As MyCheckBox = sender
        ' Each click flips Text between 0 and 1 and swaps the image to match.
        If PNZ(Control.Text, 0) <> 0 Then '-----------------Toggle the control's value and background image
            Control.Text = 0
            Control.BackgroundImage = BlendImage(My.Resources.check, Control.Parent.BackColor)
        Else
            Control.Text = 1
            Control.BackgroundImage = BlendImage(My.Resources.checked, Control.Parent.BackColor)
        End If
        ' Set on every click, even one that flips the value back.
        Control.Modified = True
        If Control.Parent.GetType() Is GetType(MyView) Then
            ViewChanged(sender.ParentView)
        End If
    End Sub

End Module
