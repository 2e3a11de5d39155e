' The stand-in's game state is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the real Radar, driven as the host drives it: game state, keys and frame steps.
''' </summary>
Public Class RadarTests

    Dim player As Player
    Dim ped As Ped

    ' A fresh game at 1366 × 768 and 25 FPS, the player alive and in control with health 100,
    ' unarmed on foot, in a game folder of its own whose scripts folder holds the build's files,
    ' with the given text in place of VRadar.ini.
    Private Function NewGame(Optional ini As String = Nothing) As VRadar.Radar
        Dim scripts = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "scripts")
        Directory.CreateDirectory(scripts)
        For Each file In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "scripts"))
            IO.File.Copy(file, Path.Combine(scripts, Path.GetFileName(file)))
        Next
        If ini IsNot Nothing Then IO.File.WriteAllText(Path.Combine(scripts, "VRadar.ini"), ini)
        Game.InstallFolder = Path.GetDirectoryName(scripts)
        Game.Resolution = New Size(1366, 768)
        Game.FPS = 25
        Game.TimeScale = 1
        Game.HeldKeys.Clear()
        player = New Player With {.CanControlCharacter = True}
        ped = player.Character
        ped.isAlive = True
        ped.Health = 100
        Game.LocalPlayer = player
        Return New VRadar.Radar()
    End Function

    Private Function IniText() As String
        Return IO.File.ReadAllText(Path.Combine(Game.InstallFolder, "scripts", "VRadar.ini"))
    End Function

    Private Sub Press(radar As VRadar.Radar, ParamArray keys() As Keys)
        For Each key In keys
            radar.PressKey(key)
        Next
    End Sub

    <Fact>
    Public Sub OptionsMenuSavesTheChoiceThatANewRadarReadsBack()
        Dim radar = NewGame()
        Press(radar, Keys.F5, Keys.Return, Keys.Return)
        Assert.Contains("SpecialAbility=False", IniText())

        radar = New VRadar.Radar()
        Press(radar, Keys.T)
        radar.RunFrame()
        Assert.Equal(1.0F, Game.TimeScale)

        ' Up from the first item wraps to the last one, Player Fall.
        Press(radar, Keys.F5, Keys.Return, Keys.Up, Keys.Return)
        Assert.Contains("PlayerFall=False", IniText())
    End Sub

End Class
