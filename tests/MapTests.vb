''' <summary>
''' The map's route markers (ModMap).
''' </summary>
Public Class MapTests

    <Fact>
    Public Sub TheMarkersRunFromTheStartTowardsTheFinish()
        OnUiThread(
            Sub()
                Dim Map As New MyMapBox
                MapMouseClick(Map, New MouseEventArgs(MouseButtons.Left, 1, 300, 200, 0))
                MapMouseClick(Map, New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
                ' Two left clicks set the start at (300, 200) and the finish at (100, 100); the 20
                ' markers placed between them all lie within the rectangle the two points span.
                Assert.Equal(20, Map.Controls.Count)
                Assert.All(Map.Controls.Cast(Of Control), Sub(Marker) Assert.InRange(Marker.Left, 100, 300))
                Assert.All(Map.Controls.Cast(Of Control), Sub(Marker) Assert.InRange(Marker.Top, 100, 200))
            End Sub)
    End Sub

End Class
