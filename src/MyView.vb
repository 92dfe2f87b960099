''' <summary>
''' A panel that scrolls, double-buffers its drawing, and holds public fields for a view's ids,
''' buttons, controls and changed state.
''' </summary>
Public Class MyView
    Inherits Panel
    Public Id As Long
    Public KeyId As Long
    Public Type As Integer
    Public CurrentView As MyView
    Public Buttons As String
    Public Initialising As Boolean
    Public Changed As Boolean
    Public ButtonObject As Button
    Public DefaultControl, PreviousControl As Control
    ''' <summary>
    ''' Created per instance, so each view starts with its own empty collection.
    ''' </summary>
    Public DataControls As New Collection
    Public TemplateType As String
    Public Sub New()
        Me.AutoScroll = True
        Me.BackColor = grey2
        Me.DoubleBuffered = True
    End Sub
End Class
