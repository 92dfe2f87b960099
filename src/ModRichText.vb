' Places a framed rich text box on a view, using the position and size from the view's layout
' table after drawing its label. Edits are reported to the view through ModViews.ViewChanged.
Option Compare Text

Imports System
Imports System.Data.SqlClient

Module ModRichText

    Public Sub DrawRichText(Index As Integer, View As MyView)

        DrawLabel(Index, View)

        Dim TemporaryRichText As MyRichText = New MyRichText

        View.Controls.Add(TemporaryRichText)
        View.DataControls.Add(TemporaryRichText, Nothing, Nothing, Nothing)

        TemporaryRichText.Tag = Views(View.Type, Index, Cols.Tag)
        ' The name is the reference after its last dot, so "Person.Notes" gives "Notes". With no
        ' dot, InStrRev returns 0 and the whole reference is kept.
        TemporaryRichText.Name = Mid(Views(View.Type, Index, Cols.Reference), InStrRev(Views(View.Type, Index, Cols.Reference), ".") + 1)
        TemporaryRichText.Visible = PNZ(Views(View.Type, Index, Cols.Visible), 1)
        ' The box sits 3 pixels inside its layout cell so the frame shapes fit around it.
        TemporaryRichText.Location = New Point(Views(View.Type, Index, Cols.X) + 3, Views(View.Type, Index, Cols.Y) + 3)
        TemporaryRichText.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)
        TemporaryRichText.BackColor = grey0

        Dim TemporaryWidth As Integer = Views(View.Type, Index, Cols.Width)
        Dim TemporaryHeight As Integer = Views(View.Type, Index, Cols.Height)

        ' A width or height below 1 is measured back from the view's far edge. View width 400, X
        ' 10 and width -5 give 400 - 13 - 5 = 382, which becomes 376 after the 6-pixel inset.
        If TemporaryWidth < 1 Then TemporaryWidth = View.Width - TemporaryRichText.Location.X + TemporaryWidth
        If TemporaryHeight < 1 Then TemporaryHeight = View.Height - TemporaryRichText.Location.Y + TemporaryHeight

        TemporaryRichText.Size = New Size(TemporaryWidth - 6, TemporaryHeight - 6)

        ' A dotted reference disables the box.
        If InStr(Views(View.Type, Index, Cols.Reference), ".") > 0 Then TemporaryRichText.Enabled = False

        TemporaryRichText.BringToFront()

        ' Both shapes are added after the box, so they sit behind it. This shape pads the box with
        ' 2 pixels of matching background; the line is 1 pixel larger and behind it, so it shows
        ' as a grey5 border.
        Dim TemporaryShape As MyShape = New MyShape

        TemporaryShape.BackColor = TemporaryRichText.BackColor
        TemporaryShape.Size = New Size(TemporaryRichText.Width + 4, TemporaryRichText.Height + 4)
        TemporaryShape.Location = New Point(TemporaryRichText.Left - 2, TemporaryRichText.Top - 2)
        TemporaryShape.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)

        View.Controls.Add(TemporaryShape)

        Dim TemporaryLine As MyShape = New MyShape

        TemporaryLine.BackColor = grey5
        TemporaryLine.Size = New Size(TemporaryRichText.Width + 6, TemporaryRichText.Height + 6)
        TemporaryLine.Location = New Point(TemporaryRichText.Left - 3, TemporaryRichText.Top - 3)
        TemporaryLine.Anchor = PNZ(Views(View.Type, Index, Cols.Anchor), AnchorStyles.Top Or AnchorStyles.Left)

        View.Controls.Add(TemporaryLine)

        ' The handler is wired after setup and Modified is then cleared, so building the control
        ' does not count as an edit.
        AddHandler TemporaryRichText.TextChanged, AddressOf RichTextChanged
        TemporaryRichText.Modified = False

    End Sub

    ''' <summary>
    ''' The sender's parent is the view the box was added to.
    ''' </summary>
    Private Sub RichTextChanged(sender As Object, e As EventArgs)

        ModViews.ViewChanged(sender.parent)

    End Sub

End Module
