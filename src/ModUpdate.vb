Imports System.IO
Imports System.Net

Module ModUpdate

    ''' <summary>
    ''' Reads the newest version from version.txt at the UpdateAddress setting. A newer one than
    ''' AppVersion opens the Update dialog; otherwise, when Prompt is set, a dialog says the program
    ''' is up to date or why it could not check.
    ''' </summary>
    Public Sub CheckForUpdate(Prompt As Boolean)
        Dim Newer As Boolean = False
        Dim Message As String
        Try
            Using Client As New WebClient
                Newer = New Version(Trim(Client.DownloadString(GetKey("UpdateAddress", "") & "/version.txt"))) > New Version(AppVersion)
            End Using
            Message = "Version " & AppVersion & " is up to date."
        Catch ex As Exception
            Message = "Could not check for an update." & vbCrLf & ex.Message
        End Try
        If Newer Then
            DrawUpdateDialog()
        ElseIf Prompt Then
            DrawDialog("OK", "Update", Message, My.Resources.update)
        End If
    End Sub

    ''' <summary>
    ''' The Update dialog's button: downloads the program file from the UpdateAddress setting,
    ''' filling the progress bar, puts it in place of the running program, keeping the old one as
    ''' .old, and turns the button into Restart.
    ''' </summary>
    Public Async Sub UpdateApplication(View As MyView)
        Dim Program As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim Bar As ProgressBar = View.Controls("ProgressBar")
        Dim Button As Control = View.Controls("Update")
        Try
            Using Client As New WebClient
                AddHandler Client.DownloadProgressChanged, Sub(sender, e) Bar.Value = e.ProgressPercentage
                Await Client.DownloadFileTaskAsync(GetKey("UpdateAddress", "") & "/" & Path.GetFileName(Program), Program & ".download")
            End Using
            File.Delete(Program & ".old")
            File.Move(Program, Program & ".old")
            File.Move(Program & ".download", Program)
            Bar.Value = Bar.Maximum
            View.Controls("LabelStatus").Text = "The update is installed. Restart the program to use it."
            Button.Text = "Restart"
            Button.Name = "Restart"
        Catch ex As Exception
            View.Controls("LabelStatus").Text = "The update failed. " & ex.Message
        End Try
    End Sub

End Module
