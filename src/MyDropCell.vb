''' <summary>
''' Text cell for drop lists, with zero padding in its style.
''' </summary>
Public Class MyDropCell
    Inherits DataGridViewTextBoxCell

    Public Sub New()
        Style.Padding = New Padding(0)
    End Sub
End Class
