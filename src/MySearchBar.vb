''' <summary>
''' Behaves exactly as a Panel; its empty constructor only implicitly runs Panel's constructor.
''' </summary>
Public Class MySearchBar
    Inherits Panel

    Public Sub New()

    End Sub

End Class
