''' <summary>
''' Panel with double buffering turned on, carrying a workspace's Id, KeyId and view Type plus view
''' state fields that other code reads and sets.
''' </summary>
Public Class MyWorkspace
    Inherits Panel
    Public Id As Long
    Public KeyId As Long
    Public Type As Integer
    Public CurrentView As MyView
    Public Buttons As String
    Public Changed As Boolean
    Public ButtonObject As Button
    Public Initialising As Boolean
    Public DefaultControl As Control
    Public PreviousControl As Control
    Sub New()
        MyBase.New()
        DoubleBuffered = True
    End Sub
End Class
