Imports System.IO

''' <summary>
''' Game modifiers. Each is a package under Resources\Mods beside the program, its files laid out as
''' they go into the game folder, the folder of the Game Path setting.
''' </summary>
Module ModModifiers

    Public Sub SetNameModifier()
        SetModifier("WhoDaBots")
    End Sub

    Public Sub SetTracerModifier()
        SetModifier("Tracers")
    End Sub

    Public Sub SetMarkersModifier()
        SetModifier("Markers")
    End Sub

    Public Sub SetBombSightModifier()
        SetModifier("BombSight")
    End Sub

    Public Sub SetGroundMarkersModifier()
        SetModifier("GroundMarkers")
    End Sub

    Public Sub SetHUDModifier()
        SetModifier("HUD")
    End Sub

    Public Sub SetCarouselModifier()
        SetModifier("Carousel")
    End Sub

    ''' <summary>
    ''' Removes every reticle's files, then installs the one the Reticle setting names.
    ''' </summary>
    Public Sub SetReticleModifier()
        Dim Reticles As String = Package("Reticle")
        For Each Reticle As String In Directory.GetDirectories(Reticles)
            InstallPackage(Reticle, False)
        Next
        Dim Chosen As String = GetKey("Reticle", "")
        If Chosen <> "" Then InstallPackage(Path.Combine(Reticles, Chosen), True)
    End Sub

    ''' <summary>
    ''' Brings the game folder in line with each modifier setting the view holds.
    ''' </summary>
    Public Sub SetModifications(View As MyView)
        If Not IsNothing(View.Controls("@WhoDaBots")) Then SetNameModifier()
        If Not IsNothing(View.Controls("@Reticle")) Then SetReticleModifier()
        If Not IsNothing(View.Controls("@Tracers")) Then SetTracerModifier()
        If Not IsNothing(View.Controls("@BombSight")) Then SetBombSightModifier()
        If Not IsNothing(View.Controls("@Markers")) Then SetMarkersModifier()
        If Not IsNothing(View.Controls("@GroundMarkers")) Then SetGroundMarkersModifier()
        If Not IsNothing(View.Controls("@HUD")) Then SetHUDModifier()
        If Not IsNothing(View.Controls("@Carousel")) Then SetCarouselModifier()
    End Sub

    ''' <summary>
    ''' Installs the package when its setting is "1", else removes it.
    ''' </summary>
    Private Sub SetModifier(Setting As String)
        InstallPackage(Package(Setting), GetKey(Setting, "0") = "1")
    End Sub

    Private Function Package(Name As String) As String
        Return Path.Combine(Application.StartupPath, "Resources", "Mods", Name)
    End Function

    ''' <summary>
    ''' Copies the package's files into the game folder, or deletes them from it. Without a game
    ''' folder nothing happens.
    ''' </summary>
    Private Sub InstallPackage(Package As String, Install As Boolean)
        Dim GamePath As String = GetKey("ApplicationPath", "")
        If GamePath = "" Then Exit Sub
        Dim GameFolder As String = Path.GetDirectoryName(GamePath)
        If Not Directory.Exists(GameFolder) Then Exit Sub
        For Each Source As String In Directory.GetFiles(Package, "*", SearchOption.AllDirectories)
            Dim Target As String = Path.Combine(GameFolder, Source.Substring(Package.Length + 1))
            If Install Then
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                File.Copy(Source, Target, True)
            ElseIf File.Exists(Target) Then
                File.Delete(Target)
            End If
        Next
    End Sub

End Module
