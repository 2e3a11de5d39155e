' The stand-in's game state is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each feature of the real Radar, driven as the host drives it: game state, keys and frame steps.
''' </summary>
Public Class RadarTests

    ''' <summary>
    ''' Each NewGame call sets these, so after a second NewGame in one test they refer to the new
    ''' game's player and its character.
    ''' </summary>
    Dim player As Player
    Dim ped As Ped
    ReadOnly background As Integer = Color.DarkSlateGray.ToArgb()

    ' A fresh game at 1366 × 768 and 25 FPS, the player alive and in control with health 100,
    ' unarmed on foot, in a game folder of its own whose scripts folder holds the build's files,
    ' with the given text in place of VRadar.ini.
    Private Function NewGame(Optional ini As String = Nothing) As VRadar.Radar
        ' A random folder per game keeps an ini saved by one test from being read by the next.
        Dim scripts = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "scripts")
        Directory.CreateDirectory(scripts)
        ' A texture missing from the game's scripts folder makes Resources.GetTexture throw, so
        ' the build's files are copied in.
        For Each file In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "scripts"))
            IO.File.Copy(file, Path.Combine(scripts, Path.GetFileName(file)))
        Next
        ' The ini is written before the Radar is created, because the Script base constructor
        ' opens and loads it at once.
        If ini IsNot Nothing Then IO.File.WriteAllText(Path.Combine(scripts, "VRadar.ini"), ini)
        Game.InstallFolder = Path.GetDirectoryName(scripts)
        Game.Resolution = New Size(1366, 768)
        Game.FPS = 25
        ' The game state is shared, so values left by an earlier test are reset here.
        Game.TimeScale = 1
        Game.HeldKeys.Clear()
        player = New Player With {.CanControlCharacter = True}
        ped = player.Character
        ped.isAlive = True
        ped.Health = 100
        Game.LocalPlayer = player
        ' The Radar is created last: Script's constructor takes Game.LocalPlayer and reads the ini
        ' under InstallFolder, so both must already be set.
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

    Private Sub RunFrames(radar As VRadar.Radar, count As Integer)
        For i = 1 To count
            radar.RunFrame()
        Next
    End Sub

    ' The colour of the last frame at a point of the bars' row.
    Private Function Bar(radar As VRadar.Radar, x As Integer) As Integer
        Return radar.Frame.GetPixel(x, 719).ToArgb()
    End Function

    ' The five star slots, right to left: W a white star, G a grey one, . an empty slot, and a
    ' space where no slot is drawn.
    Private Function Stars(radar As VRadar.Radar) As String
        Dim row = ""
        For slot = 0 To 4
            ' Slots sit 20 pixels apart from the right edge: slot 0 is sampled at x 1366 - 67 + 10
            ' = 1309 and slot 4 at 1229, all at y 42.
            Dim colour = radar.Frame.GetPixel(1366 - 67 - 20 * slot + 10, 42).ToArgb()
            row &= If(colour = Color.White.ToArgb(), "W", If(colour = Color.FromArgb(128, 128, 128).ToArgb(), "G", If(colour = background, " ", ".")))
        Next
        Return row
    End Function

    <Fact>
    Public Sub OptionsMenuSavesTheChoiceThatANewRadarReadsBack()
        Dim radar = NewGame()
        ' The ini must already hold the choice after these keys, with no frame run, so the menu
        ' writes the file as the choice is made.
        Press(radar, Keys.F5, Keys.Return, Keys.Return)
        Assert.Contains("SpecialAbility=False", IniText())

        ' A second Radar in the same game folder loads the saved ini, and with the ability off,
        ' the T key leaves TimeScale at 1 after a frame.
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
        ' Without SpecialAbility=False in the ini, a charge bar is drawn at x 233.
        Assert.Equal(Color.FromArgb(212, 184, 74).ToArgb(), Bar(radar, 233))
        player.CanControlCharacter = False
        radar.RunFrame()
        Assert.Equal(background, Bar(radar, 60))
        player.CanControlCharacter = True
        ped.isAlive = False
        radar.RunFrame()
        Assert.Equal(background, Bar(radar, 60))
    End Sub

    <Fact>
    Public Sub WantedLevelsShowAsFiveStarsThatBlinkWhileGreyedOut()
        Dim radar = NewGame()
        radar.RunFrame()
        Assert.Equal("     ", Stars(radar))
        player.WantedLevel = 4
        radar.RunFrame()
        Assert.Equal("WWW..", Stars(radar))
        player.WantedLevel = 6
        radar.RunFrame()
        Assert.Equal("WWWWW", Stars(radar))

        player.WantedLevel = 2
        player.HasGreyedOutStars = True
        Dim seen As New List(Of String)
        ' Thirty frames at 25 FPS move the clock on 30 × 40 = 1200 ms, and both the white and the
        ' grey state must appear within that span.
        For i = 1 To 30
            radar.RunFrame()
            seen.Add(Stars(radar))
        Next
        Assert.Contains("WW...", seen)
        Assert.Contains("GG...", seen)
    End Sub

    <Fact>
    Public Sub AbilityKeySlowsTimeUntilTheChargeRunsOutThePlayerDiesOrTheKeyComesAgain()
        Dim radar = NewGame()
        Press(radar, Keys.T)
        radar.RunFrame()
        Assert.Equal(0.4F, Game.TimeScale)
        ' Three hundred frames add 300 × 40 = 12000 ms of game time, since RunFrame adds 1000 /
        ' FPS whatever the TimeScale; the charge is spent by then.
        RunFrames(radar, 300)
        Assert.Equal(1.0F, Game.TimeScale)

        radar = NewGame()
        Press(radar, Keys.T)
        radar.RunFrame()
        ' A second press of the key ends the slow motion before the charge runs out.
        Press(radar, Keys.T)
        radar.RunFrame()
        Assert.Equal(1.0F, Game.TimeScale)

        radar = NewGame()
        Press(radar, Keys.T)
        radar.RunFrame()
        ped.isAlive = False
        radar.RunFrame()
        Assert.Equal(1.0F, Game.TimeScale)
        ped.isAlive = True
        radar.RunFrame()
        Assert.Equal(1.0F, Game.TimeScale)
    End Sub

    <Fact>
    Public Sub SteeringAssistTurnsAMovingVehicleOnItsWheelsTowardsTheHeldKey()
        For Each turn In {GameKey.VehicleTurnLeft, GameKey.VehicleTurnRight}
            Dim radar = NewGame()
            Dim car As New Vehicle With {.isOnAllWheels = True, .Speed = 10}
            ped.CurrentVehicle = car
            Press(radar, Keys.T)
            Game.HeldKeys.Add(turn)
            ' Each of the three frames must move Z up for a left turn and down for a right one.
            For i = 1 To 3
                Dim before = car.Rotation.Z
                radar.RunFrame()
                Assert.Equal(If(turn = GameKey.VehicleTurnLeft, 1, -1), Math.Sign(car.Rotation.Z - before))
            Next
            car.isOnAllWheels = False
            Dim airborne = car.Rotation.Z
            radar.RunFrame()
            Assert.Equal(airborne, car.Rotation.Z)
            ' Once the key is let go, the turn eases off and stops.
            car.isOnAllWheels = True
            Game.HeldKeys.Remove(turn)
            ' Five frames, 200 ms of game time, are allowed for the turn to ease off.
            RunFrames(radar, 5)
            Dim settled = car.Rotation.Z
            radar.RunFrame()
            Assert.Equal(settled, car.Rotation.Z)
        Next
    End Sub

    <Fact>
    Public Sub AttackKeyMakesAnUnarmedPlayerOnFootFallInTheAir()
        Dim radar = NewGame()
        Press(radar, Keys.LButton)
        Assert.Equal(0, ped.RagdollTime)
        ped.isInAir = True
        ped.Weapons.Current = Weapon.Pistol
        Press(radar, Keys.LButton)
        Assert.Equal(0, ped.RagdollTime)
        ped.Weapons.Current = Weapon.Unarmed
        ped.CurrentVehicle = New Vehicle()
        Press(radar, Keys.LButton)
        Assert.Equal(0, ped.RagdollTime)
        ped.CurrentVehicle = Nothing
        Press(radar, Keys.LButton)
        Assert.Equal(2000, ped.RagdollTime)
        ' The force equals Vector3.RelativeBack, (0, -1, 0), scaled by 0.3.
        Assert.Equal(New Vector3(0, -0.3F, 0), ped.Force)

        ' PlayerFall=False in the ini turns the fall off, even for an unarmed player in the air on
        ' foot.
        radar = NewGame("[SETTINGS]" & vbLf & "PlayerFall=False")
        ped.isInAir = True
        Press(radar, Keys.LButton)
        Assert.Equal(0, ped.RagdollTime)
    End Sub

    <Fact>
    Public Sub AbilityKeyNamedInTheIniReplacesTheDefault()
        Dim radar = NewGame("[KEYS]" & vbLf & "UseAbility=Y")
        ' With UseAbility=Y under KEYS, the default T no longer starts the ability; Y does.
        Press(radar, Keys.T)
        radar.RunFrame()
        Assert.Equal(1.0F, Game.TimeScale)
        Press(radar, Keys.Y)
        radar.RunFrame()
        Assert.Equal(0.4F, Game.TimeScale)
    End Sub

End Class
