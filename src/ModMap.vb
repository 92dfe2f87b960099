' Captures a map shown in a web browser control as a still image and lets the user draw a line of
' markers across it. DrawMapBrowser places the browser. DrawMapbox later asks the page for its
' bounds, takes a screen copy of the browser through CopyControl and lays a MyMapBox with that
' image and its per-pixel scales over the browser. Clicks on the map box go through MapMouseClick,
' which keeps the start and finish points on the map box. Text comparison is case-insensitive
' here.
Option Compare Text

Imports System.Math

Module ModMap

    Sub DrawMapbox(Index As Integer, View As MyView)
        ' The View argument is replaced with the current view, and the browser is looked up there
        ' by the name LonLat, so the browser's row must use that reference.
        View = GetCurrentView()
        Dim Browser As MyBrowser = CType(View.Controls("LonLat"), MyBrowser)
        ' After the page's SetBounds script runs, the bounds are read back from the document title
        ' as comma-separated values.
        Browser.Document.InvokeScript("SetBounds")
        Dim Bounds As String = Browser.Document.Title
        ' Because comparison is text-based, this title in any letter case stops the capture before
        ' anything is added.
        If Bounds = "Simple Markers" Then
            Exit Sub
        End If
        ' The fields in order are north, east, south, west, horizontal size and vertical size.
        ' Fewer than six fields, or fields that are not numbers, make the index or CDbl fail.
        Dim Coordinates() As String = Split(Bounds, ",")
        ' This is a copy of the screen, so the browser must be visible and uncovered for the image
        ' to show the map.
        Dim Image As Bitmap = CopyControl(Browser)
        Dim Mapbox As MyMapBox = New MyMapBox
        Mapbox.Size = Browser.Size
        Mapbox.BorderStyle = BorderStyle.None
        Mapbox.Cursor = Cursors.Cross
        Mapbox.Location = New Point(100, 100)
        Mapbox.Visible = True
        Mapbox.Image = Image
        Mapbox.North = CDbl(Coordinates(0))
        Mapbox.East = CDbl(Coordinates(1))
        Mapbox.South = CDbl(Coordinates(2))
        Mapbox.West = CDbl(Coordinates(3))
        ' Scaling by 1000 / 25.4 turns a value of 0.254 into 10.
        Mapbox.HSize = CDbl(Coordinates(4)) * 1000 / 25.4
        Mapbox.VSize = CDbl(Coordinates(5)) * 1000 / 25.4
        ' These are bound units per pixel: north 51.6, south 51.4 and a 400-pixel-high image give
        ' 0.0005. The east-west value is West minus East, so it is negative when West is the
        ' smaller number.
        Mapbox.DPPNS = (Mapbox.North - Mapbox.South) / Image.Height
        Mapbox.DPPEW = (Mapbox.West - Mapbox.East) / Image.Width
        Mapbox.INPPNS = Mapbox.VSize / Image.Height
        Mapbox.INPPEW = Mapbox.HSize / Image.Width
        View.Controls.Add(Mapbox)
        Dim Latitude As New MyLabel
        Latitude.Name = "Latitude"
        ' The Latitude and Longitude labels stay the map box's only children until the second
        ' click of a line clears them.
        Mapbox.Controls.Add(Latitude)
        Dim Longitude As New MyLabel
        Longitude.Name = "Longitude"
        Longitude.Location = New Point(0, 30)
        Mapbox.Controls.Add(Longitude)
        AddHandler Mapbox.MouseMove, AddressOf MapMouseMove
        AddHandler Mapbox.MouseClick, AddressOf MapMouseClick
        Mapbox.BringToFront()
    End Sub

    Function CopyControl(Control As Control) As Bitmap
        ' The screen position of the control's top-left corner is the source point for
        ' CopyFromScreen.
        Dim Location As Point = Control.PointToScreen(New Point(0, 0))
        Dim Bitmap As New Bitmap(Control.Width, Control.Height)
        Using Graphics As Graphics = Graphics.FromImage(Bitmap)
            Graphics.CopyFromScreen(Location, New Point(0, 0), New Size(Control.Width, Control.Height))
        End Using
        Return Bitmap
    End Function

    ''' <summary>
    ''' Browser for a "mapbrowser" row, placed like the row's text box.
    ''' </summary>
    Public Sub DrawMapBrowser(Index As Integer, View As MyView)
        Dim Browser As New MyBrowser
        View.Controls.Add(Browser)
        ' The name comes from the row's reference, which is how DrawMapbox finds the browser.
        Browser.Name = Views(View.Type, Index, Cols.Reference)
        Browser.Location = New Point(Views(View.Type, Index, Cols.X), Views(View.Type, Index, Cols.Y))
        Browser.Size = New Size(Views(View.Type, Index, Cols.Width), Views(View.Type, Index, Cols.Height))
    End Sub

    Sub MapMouseMove(sender As Object, e As MouseEventArgs)
    End Sub

    Sub MapMouseClick(sender As Object, e As MouseEventArgs)
        Dim Mapbox As MyMapBox = CType(sender, MyMapBox)
        ' Zero marks an unset point, so clicks cycle. The first click sets the start, the second
        ' sets the finish and draws markers, and a third starts a new line from its own position.
        If Mapbox.StartX = 0 And Mapbox.FinishX = 0 Then
            Mapbox.StartX = e.X
            Mapbox.StartY = e.Y
        ElseIf Mapbox.StartX <> 0 And Mapbox.FinishX <> 0 Then
            Mapbox.StartX = e.X
            Mapbox.StartY = e.Y
            Mapbox.FinishX = 0
            Mapbox.FinishY = 0
        ElseIf Mapbox.StartX <> 0 And Mapbox.FinishX = 0 Then
            Mapbox.FinishX = e.X
            Mapbox.FinishY = e.Y
            ' Disposes and removes every child, including the Latitude and Longitude labels and
            ' any earlier markers.
            For Each Removed As Control In Mapbox.Controls.Cast(Of Control).ToArray() : Removed.Dispose() : Next
            Mapbox.Controls.Clear()
            Dim Divisions As Integer = 20
            Dim W As Double = Mapbox.FinishX - Mapbox.StartX
            Dim H As Double = Mapbox.FinishY - Mapbox.StartY
            ' Twenty markers from the start towards the finish, the last one step short of it:
            ' start 100 and finish 300 give X 100, 110, up to 290; start 300 and finish 100 give X
            ' 300, 290, down to 110.
            For X = 0 To Divisions - 1
                ' The Double coordinates are rounded to Integer when the Point is built.
                Dim Point As Point = New Point(W / Divisions * X + Mapbox.StartX, H / Divisions * X + Mapbox.StartY)
                Dim Marker As New MyLabel
                Marker.Location = Point
                Marker.Size = New Size(3, 3)
                Marker.BackColor = Color.Red
                Marker.AutoEllipsis = True
                ' The text is the east-west position at the marker's column, West minus DPPEW
                ' times (X + 1), rounded to eight places. West -0.2, DPPEW -0.0005 and X 99 give
                ' -0.15.
                Marker.Text = Round(Mapbox.West - Mapbox.DPPEW * (Point.X + 1), 8)
                Marker.BringToFront()
                Mapbox.Controls.Add(Marker)
            Next X
        End If
    End Sub

End Module
