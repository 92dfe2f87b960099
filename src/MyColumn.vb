Imports System.Windows.Forms.DataGridView

Public Class MyColumn
    Inherits DataGridViewColumn

    ''' <summary>
    ''' Column custom margin
    ''' </summary>
    Public ColumnWidth As Double

    ''' <summary>
    ''' Column index for dropdown
    ''' </summary>
    Public Drop As Integer

    ''' <summary>
    ''' Column SQL datas for dropdown
    ''' </summary>
    Public DropSql As String

    ''' <summary>
    ''' Is the column first name, last name, email ..?
    ''' </summary>
    Public IsReadOnly As Boolean

    Public Sub New()
        [ReadOnly] = False
        ' Two is the smallest minimum width a DataGridViewColumn accepts.
        MinimumWidth = 2
        ' Header clicks do not sort; any sorting has to be applied from code.
        SortMode = DataGridViewColumnSortMode.Programmatic
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
    End Sub
End Class
