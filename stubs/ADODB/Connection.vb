' Stand-in for the ADODB COM type library, which no package serves: ModApplication.AdoConn only
' creates a Connection, so the class is all this holds.
Namespace ADODB

    Public Class Connection
    End Class

End Namespace
