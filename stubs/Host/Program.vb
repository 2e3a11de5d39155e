' Stand-in for the game: a short host program that does the script hook's part. The game folder
' is this program's own folder; it creates the real Radar there and drives it with commands read
' from standard input, one a line (see the README).
Module Program

    Sub Main()
        Game.InstallFolder = AppDomain.CurrentDomain.BaseDirectory
        Game.Resolution = New Size(1366, 768)
        ' This is a fixed 25 FPS, so each RunFrame moves Game.Time on by exactly 40 ms, whereas
        ' the game's frame rate varies.
        Game.FPS = 25
        Dim player As New Player With {.CanControlCharacter = True}
        Dim ped = player.Character
        ped.isAlive = True
        ped.Health = 100
        Game.LocalPlayer = player
        Dim car As New Vehicle()

        Dim radar As New VRadar.Radar()

        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Try
                Select Case words.FirstOrDefault()
                    Case "" ' a blank line
                    Case "key" : radar.PressKey([Enum].Parse(GetType(Keys), words(1)))
                    Case "hold" : Game.HeldKeys.Add([Enum].Parse(GetType(GameKey), words(1)))
                    Case "release" : Game.HeldKeys.Remove([Enum].Parse(GetType(GameKey), words(1)))
                    Case "frames"
                        For i = 1 To CInt(words(1))
                            radar.RunFrame()
                        Next
                    Case "shot" : radar.Frame.Save(words(1), ImageFormat.Png)
                    Case "state" : Console.WriteLine($"TimeScale={Game.TimeScale} VehicleRotationZ={car.Rotation.Z} RagdollTime={ped.RagdollTime} Force={ped.Force}")
                    Case "set"
                        Dim value = words(2)
                        Select Case words(1)
                            Case "wanted" : player.WantedLevel = CInt(value)
                            Case "health" : ped.Health = CInt(value)
                            Case "armor" : ped.Armor = CInt(value)
                            Case "alive" : ped.isAlive = CBool(value)
                            Case "control" : player.CanControlCharacter = CBool(value)
                            Case "vehicle" : ped.CurrentVehicle = If(CBool(value), car, Nothing)
                            Case "wheels" : car.isOnAllWheels = CBool(value)
                            Case "speed" : car.Speed = CSng(value)
                            Case "air" : ped.isInAir = CBool(value)
                            Case "greyed" : player.HasGreyedOutStars = CBool(value)
                            Case "armed" : ped.Weapons.Current = If(CBool(value), Weapon.Pistol, Weapon.Unarmed)
                            Case Else : Console.WriteLine("unknown state: " & words(1))
                        End Select
                    Case Else : Console.WriteLine("unknown command: " & words(0))
                End Select
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub

End Module
