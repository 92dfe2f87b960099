' Stand-in for the game's launcher, which is not part of this source. The build puts it at
' Resources\Launcher.exe beside the program. Run, it adds a line with the time to Launcher.log
' beside itself and exits.
Module Launcher

    Sub Main()
        ' A program started through a path written with backslashes sees that path as its own, so
        ' its folder is read from that path with the backslashes taken as separators.
        Dim Program As String = Environment.GetCommandLineArgs()(0).Replace("\"c, IO.Path.DirectorySeparatorChar)
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(Program), "Launcher.log"),
                              "Launched " & Now.ToString("yyyy-MM-dd HH:mm:ss") & Environment.NewLine)
    End Sub

End Module
