''' <summary>
''' Column for drop lists, at least 10 pixels wide, left-aligned and sorted only in code.
''' </summary>
Public Class MyDropColumn
    Inherits DataGridViewColumn

    Public Sub New()
        Me.ReadOnly = False
        MinimumWidth = 10
        SortMode = DataGridViewColumnSortMode.Programmatic
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
    End Sub
End Class
