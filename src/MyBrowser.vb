''' <summary>
''' Web browser for "mapbrowser" rows.
''' </summary>
Public Class MyBrowser
    Inherits WebBrowser
End Class
