''' <summary>
''' Adds a picture box to a view from one Views row, taking its position, size, image (Value column)
''' and size mode (Alignment column) from that row.
''' </summary>
Module ModPicture

    Public Sub DrawPicture(Index As Integer, View As MyView)
        Dim Picture As New MyPicture
        Picture.Location = New Point(Views(View.Type, Index, Cols.X), Views(View.Type, Index, Cols.Y))
        Picture.Size = New Drawing.Size(Views(View.Type, Index, Cols.Width), Views(View.Type, Index, Cols.Height))
        Picture.Image = Views(View.Type, Index, Cols.Value)
        Picture.SizeMode = Views(View.Type, Index, Cols.Alignment)
        View.Controls.Add(Picture)
    End Sub

End Module
