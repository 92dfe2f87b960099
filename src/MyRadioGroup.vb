''' <summary>
''' Text box whose Text holds the selected radio's value, with Radios listing its options keyed by
''' reference.
''' </summary>
Public Class MyRadioGroup
    Inherits TextBox
    Public Value As String
    Public Radios As New Collection

    Public Sub New()
        AutoSize = False
        DoubleBuffered = True
    End Sub

End Class
