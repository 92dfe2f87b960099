''' <summary>
''' Picture box that holds a map snapshot with its bounds, its bound units and sizes per pixel, and
''' the start and finish points of a click-drawn line. ModMap fills and reads these fields.
''' </summary>
Public Class MyMapBox
    Inherits PictureBox

    Public North As Decimal
    Public South As Decimal
    Public East As Decimal
    Public West As Decimal
    Public DPPEW As Decimal
    Public DPPNS As Decimal
    Public HSize As Decimal
    Public VSize As Decimal
    Public INPPEW As Decimal
    Public INPPNS As Decimal
    Public StartX As Decimal
    Public StartY As Decimal
    Public FinishX As Decimal
    Public FinishY As Decimal
    Public Modified As Boolean = False

    Public Sub New()
        TabStop = True
        BackColor = grey2
        Margin = New Padding(0, 0, 0, 0)
        Padding = New Padding(0, 0, 0, 0)
        DoubleBuffered = True
    End Sub
End Class
