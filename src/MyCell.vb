''' <summary>
''' Text cell with ten pixels of left padding and a numeric Id.
''' </summary>
Public Class MyCell
    Inherits DataGridViewTextBoxCell

    Public Id As Long

    Public Sub New()
        Style.Padding = New Padding(10, 0, 0, 0)
    End Sub

End Class
