''' <summary>
''' Data grid drawn from a "Grid" row of Views. View and Index point back at that row.
''' </summary>
Public Class MyGrid
    Inherits DataGridView

    Public View As Integer
    Public Index As Integer
    Public KeyId As Long
    Public Type As Integer
    Public Table As String
    Public AllowSort As Integer
    Public SortColumn As Integer
    Public SortDirection As String
    Public FilterBy As String
    Public Filter As String
    Public Buttons As String
    Public Drag As Integer
    Public Drop As Integer
    Public SearchBar As MyView
    Public LastCell As DataGridViewCell
    ''' <summary>
    ''' Right-click menu; Nothing means the shared GridShortcut.
    ''' </summary>
    Public Shortcut As MyShortcut

    Public Sub New()
        DoubleBuffered = True
    End Sub

End Class
