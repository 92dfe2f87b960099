''' <summary>
''' Adds a plain backdrop shape to a view, placed from the view's layout table.
''' </summary>
Module ModShape

    Public Sub DrawShape(Index As Integer, View As MyView)

        Dim TemporaryShape As MyShape = New MyShape ' Windows.Forms.Panel

        TemporaryShape.SendToBack()
        TemporaryShape.Location = New Point(Views(View.Type, Index, 6), Views(View.Type, Index, 7))
        ' Width comes from column 4 through PNZ, or else stretches to the view width less the left
        ' position and column 8; height is column 9.
        TemporaryShape.Size = New Size(PNZ(Views(View.Type, Index, 4), View.Width - TemporaryShape.Location.X - ModApplication.Views(View.Type, Index, 8)), ModApplication.Views(View.Type, Index, 9))

        View.Controls.Add(TemporaryShape)


    End Sub

End Module
