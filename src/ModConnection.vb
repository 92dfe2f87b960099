Imports System.Data.SqlClient

Module ModConnection

    ''' <summary>
    ''' True when AdoNet is open. A closed connection is opened from the stored settings, and when
    ''' that fails the Connect dialog asks for them.
    ''' </summary>
    Public Function GetConn() As Boolean
        If AdoNet.State = ConnectionState.Open OrElse OpenConnection() = "" Then Return True
        DrawConnectDialog()
        Return AdoNet.State = ConnectionState.Open
    End Function

    ''' <summary>
    ''' The Connect dialog's button: stores the dialog's settings and connects with them, closing the
    ''' dialog, or shows why it could not.
    ''' </summary>
    Public Sub SetConnection(View As MyView)
        SaveSettings(View)
        Dim Reason As String = OpenConnection()
        If Reason = "" Then
            CType(View.Parent.Parent, MyDialog).DialogResult = DialogResult.OK
        Else
            View.Controls("Message").ForeColor = Color.Maroon
            View.Controls("Message").Text = Reason
        End If
    End Sub

    ''' <summary>
    ''' Reopens AdoNet from the settings the Connect dialog stores. Returns "" when open, else the
    ''' reason. Readers are left open by their callers, so the connection allows several at once.
    ''' The setting names are spelled as the Connect view's rows store them (Mono's store minds case).
    ''' </summary>
    Private Function OpenConnection() As String
        If GetKey("server", "") = "" Then Return "Enter the server to connect to."
        Try
            AdoNet.Close()
            AdoNet.ConnectionString = New SqlConnectionStringBuilder With {
                .DataSource = GetKey("server", ""),
                .InitialCatalog = GetKey("Database", ""),
                .UserID = GetKey("User", ""),
                .Password = GetDecrypted(GetKey("Password", "")),
                .MultipleActiveResultSets = True}.ConnectionString
            AdoNet.Open()
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Module
