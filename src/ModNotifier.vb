' Shows a short message in the main form's notifier label and fades its text in and out on a
' background thread. DrawNotifier sets the text, position and colour on the UI thread before
' starting FadeNotifier, which changes only the fore colour through Invoke. The notifier's
' Executing flag keeps fades from overlapping.
Imports System.Threading

Module ModNotifier

    Sub DrawNotifier(Text As String, X As Integer, Y As Integer, Backcolor As Color)
        ' Uses the first open form, which must contain a MyNotifier named Notifier.
        Dim Notifier As MyNotifier = CType(Application.OpenForms(0).Controls("Notifier"), MyNotifier)
        Dim Thread As New Thread(AddressOf FadeNotifier)
        Notifier.Text = Text
        Notifier.Location = New Point(X, Y)
        Notifier.BackColor = Backcolor
        Notifier.BringToFront()
        Thread.IsBackground = True
        Thread.Start(Notifier)
    End Sub

    ''' <summary>
    ''' Runs on its own thread, so the colour is set through Invoke on the notifier's thread.
    ''' </summary>
    Sub FadeNotifier(Notifier As MyNotifier)
        ' A call that arrives during a running fade returns at once, so the new text and colour
        ' are shown without a fade of their own.
        SyncLock Notifier
            If Notifier.Executing Then
                Exit Sub
            Else
                Notifier.Executing = True
            End If
        End SyncLock
        ' Fade is the smallest channel, so no channel goes below zero: back colour 240, 200, 180
        ' gives Fade 180 and darkest text 60, 20, 0.
        Dim Fade As Integer = Math.Min(Notifier.BackColor.R, Notifier.BackColor.G)
        Fade = Math.Min(Fade, Notifier.BackColor.B)
        For R = 1 To Fade
            Threading.Thread.Sleep(4)
            Notifier.Invoke(Sub() Notifier.ForeColor = Color.FromArgb(255, Notifier.BackColor.R - R, Notifier.BackColor.G - R, Notifier.BackColor.B - R))
        Next R
        ' The text returns to one step below the background, twice as slowly, and is left nearly
        ' invisible.
        For R = Fade To 1 Step -1
            Threading.Thread.Sleep(8)
            Notifier.Invoke(Sub() Notifier.ForeColor = Color.FromArgb(255, Notifier.BackColor.R - R, Notifier.BackColor.G - R, Notifier.BackColor.B - R))
        Next R
        Notifier.Executing = False
    End Sub

End Module
