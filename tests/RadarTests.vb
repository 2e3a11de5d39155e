' The stand-in's game state is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the real Radar, driven as the host drives it: game state, keys and frame steps.
''' </summary>
Public Class RadarTests

    Dim player As Player
    Dim ped As Ped
    ReadOnly background As Integer = Color.DarkSlateGray.ToArgb()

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

    ' The colour of the last frame at a point of the bars' row.
    Private Function Bar(radar As VRadar.Radar, x As Integer) As Integer
        Return radar.Frame.GetPixel(x, 719).ToArgb()
    End Function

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

    <Fact>
    Public Sub HudBarsShowHealthArmourAndChargeWhileThePlayerIsInControl()
        Dim radar = NewGame("[SETTINGS]" & vbLf & "SpecialAbility=False")
        ped.Armor = 150
        radar.RunFrame()
        Dim green = Color.FromArgb(84, 126, 90).ToArgb(), blue = Color.FromArgb(53, 149, 200).ToArgb()
        Assert.Equal(green, Bar(radar, 60))
        ' Armour above 100 fills the whole 110-wide slot.
        Assert.Equal(blue, Bar(radar, 160))
        Assert.Equal(blue, Bar(radar, 255))
        ped.Health = 20
        radar.RunFrame()
        Assert.Equal(Color.FromArgb(179, 0, 4).ToArgb(), Bar(radar, 45))

        radar = NewGame()
        radar.RunFrame()
        Assert.Equal(green, Bar(radar, 60))
        Assert.Equal(Color.FromArgb(212, 184, 74).ToArgb(), Bar(radar, 233))
        player.CanControlCharacter = False
        radar.RunFrame()
        Assert.Equal(background, Bar(radar, 60))
        player.CanControlCharacter = True
        ped.isAlive = False
        radar.RunFrame()
        Assert.Equal(background, Bar(radar, 60))
    End Sub

End Class
