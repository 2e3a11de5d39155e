' Draws a custom HUD over the game: a row of wanted stars, a strip of health and armour bars with
' an optional charge bar, and a full-screen tint. It also runs a toggled slow-motion ability and a
' ragdoll fall triggered by the attack key while airborne. Radar_Tick derives the state that the
' draw handlers read each frame: WantedLevel, starvis, showHud, vita, armorWidth, abil and Alpha.
' Key handlers flip SAbility and the two settings, and the menu writes those settings back to
' VRadar.ini. WStars only toggles starvis, and Radar_Tick starts or stops it depending on whether
' the stars are greyed out. Layout numbers are in a 1366×768 space scaled by CoefWidth and
' CoefHeight.
Imports GTA
Imports GTA.Native
Imports System
Imports System.Drawing

Public Class Radar
    Inherits Script


    'Enable/Disable
    Dim SAbility As Boolean
    Dim showHud As Boolean = True
    ''' <summary>
    ''' SAEnabled gates the ability key and also switches the HUD between the two-slot layout and
    ''' the three-slot layout with the charge bar. It is saved as SETTINGS/SpecialAbility.
    ''' </summary>
    Dim SAEnabled As Boolean
    Dim normalSpeed As Boolean = True
    ''' <summary>
    ''' fall gates PlayerFall_KeyDown and is saved as SETTINGS/PlayerFall.
    ''' </summary>
    Dim fall As Boolean = True
    Dim d As Boolean = False
    Dim d1 As Boolean = False
    Dim b As Boolean = False
    Dim b1 As Boolean = False
    Dim a3max As Boolean = False
    ''' <summary>
    ''' starvis picks white (True) or gray (False) for the filled star sprites. StarFlash_Tick flips
    ''' it, and Radar_Tick forces it True whenever the stars should stay solid.
    ''' </summary>
    Dim starvis As Boolean = True
    Dim playervis As Boolean = False

    'Options
    Dim vita As Double
    Dim armorWidth As Double
    Dim lung As Double
    Dim lung2 As Double
    ''' <summary>
    ''' charge is the ability's reserve on a 0 to 100 scale. It drains while SAbility is on and
    ''' refills otherwise, and abil is its on-screen width, charge × 0.55.
    ''' </summary>
    Dim charge As Double
    Dim abil As Double
    Dim CoefWidth As Double
    Dim CoefHeight As Double
    Dim CoefFPS As Double
    ''' <summary>
    ''' Alpha is the tint opacity, stepped by 5 per tick between 0 and 50, so a full fade in or out
    ''' takes 10 ticks.
    ''' </summary>
    Dim Alpha As Double
    Dim Alpha2 As Double
    Dim Alpha3 As Double
    ''' <summary>
    ''' CurvL is the yaw step added to the vehicle each tick during slow motion, kept between about
    ''' -1.2 and 1.2.
    ''' </summary>
    Dim CurvL As Double
    Dim TXD As Int32
    Dim Wasted As Int32
    Dim TimePass As Int32
    Dim EscapeTime As Int32
    ''' <summary>
    ''' WantedLevel is the number of stars to draw, 0 to 5, mapped from the game's wanted level in
    ''' Radar_Tick.
    ''' </summary>
    Dim WantedLevel As Int32

    'Key
    Dim keysAbility As Windows.Forms.Keys
    Dim keysMenu As Windows.Forms.Keys
    Dim keysClose As Windows.Forms.Keys
    Dim KeyAttack As Windows.Forms.Keys

    Dim WithEvents HBar As GTA.Timer
    Dim WithEvents Death As GTA.Timer
    Dim WithEvents Health As GTA.Timer
    ''' <summary>
    ''' WStars only flips starvis. Its interval is set again from CoefFPS on each tick while the
    ''' stars are greyed.
    ''' </summary>
    Dim WithEvents WStars As GTA.Timer

    ''' <summary>
    ''' mainMenu holds one entry at index 0, which opens subMenu. Indexes 0 and 1 of subMenu are the
    ''' two toggles handled in Menu_keyDown.
    ''' </summary>
    Dim mainMenu As Menuz = New Menuz("V Style Radar", Player)
    Dim subMenu As Menuz = New Menuz("Options", Player)

    ''' <summary>
    ''' ini is the file that menu changes are saved to, while the values read at startup come from
    ''' Settings.
    ''' </summary>
    Dim ini As SettingsFile


    Dim DCam As Camera

    Dim Stars As Texture
    Dim StarsBack As Texture


    Sub New()


        ' Both textures load from the script's resources; StarsBack is drawn at every star slot
        ' and Stars on top of it for each star held.
        Stars = Resources.GetTexture("star_front.png")
        StarsBack = Resources.GetTexture("star_back.png")
        ' An Interval of 1 runs the Tick handler as often as the host allows, so charge, Alpha and
        ' CurvL step per tick rather than per unit of time.
        Interval = 1

        TXD = Native.Function.Call(Of Int32)("LOAD_TXD", "binoculars")
        Wasted = Native.Function.Call(Of Int32)("GET_TEXTURE", TXD, "binoculars")

        ' Layout constants assume a 1366×768 screen. At 1920×1080 both coefficients are about
        ' 1.406, so a 110-unit bar is about 155 pixels wide.
        CoefWidth = Game.Resolution.Width / 1366
        CoefHeight = Game.Resolution.Height / 768
        ' CoefFPS is sampled only once here, so the star flash interval of 500 × CoefFPS reflects
        ' the frame rate at load: 50 FPS gives 1000.
        CoefFPS = Game.FPS / 25
        HBar = New GTA.Timer()
        HBar.Interval = 600
        Health = New GTA.Timer()
        Health.Interval = 1
        Death = New GTA.Timer()
        Death.Interval = 1
        Death.Start()
        WStars = New GTA.Timer()
        WStars.Interval = 400

        ' The file is opened by path under the install folder for the menu's writes, and Load
        ' reads it in before any SetValue.
        ini = SettingsFile.Open(Game.InstallFolder & "/scripts/VRadar.ini")
        ini.Load()

        ' The third argument of each read is its default: T, left mouse, F5 and Delete for the
        ' keys, and True for both toggles.
        keysAbility = Settings.GetValueKey("UseAbility", "KEYS", Windows.Forms.Keys.T)
        KeyAttack = Settings.GetValueKey("AttackKey", "KEYS", Windows.Forms.Keys.LButton)
        keysMenu = Settings.GetValueKey("OpenMenu", "KEYS", Windows.Forms.Keys.F5)
        keysClose = Settings.GetValueKey("MenuClose", "KEYS", Windows.Forms.Keys.Delete)
        SAEnabled = Settings.GetValueBool("SpecialAbility", "SETTINGS", True)
        fall = Settings.GetValueBool("PlayerFall", "SETTINGS", True)


        ' The third argument is the flag's current value, which updateAdditionalDescription
        ' replaces after each toggle.
        mainMenu.addItem("Options", "Options", "", "")
        subMenu.addItem("Special Ability", "Special Ability Enabled= ", SAEnabled, "")
        subMenu.addItem("Player Fall", "Player Fall Enabled= ", fall, "")

        ' lung = 63 is a fixed term in the health-bar position formula used in
        ' DisplayRadar_PerFrameDrawing.
        lung = 63
        Alpha = 0
        Alpha2 = 0
        Alpha3 = 0
        CurvL = 0
        ' charge starts full, so the ability can be used at once.
        charge = 100

    End Sub

    ''' <summary>
    ''' Each matching press flips SAbility, but presses are ignored while the player is dead or the
    ''' feature is disabled. Radar_Tick clears the flag again on death or when charge runs out.
    ''' </summary>
    Private Sub SAbility_KeyDown(ByVal sender As System.Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        If Player.Character.isAlive AndAlso SAEnabled AndAlso e.Key = keysAbility Then

            If SAbility = False Then
                SAbility = True
            Else
                SAbility = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows smsg on screen at once for the given time, passed straight to the native with the
    ''' STRING label.
    ''' </summary>
    Private Sub msg(smsg As String, time As Integer)
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, time, 1)
    End Sub
    ''' <summary>
    ''' keysMenu always reopens the main menu and closes the sub menu. Main-menu keys are handled
    ''' first, and Return stops the same press from also reaching the sub-menu block.
    ''' </summary>
    Private Sub Menu_keyDown(ByVal sender As System.Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown

        If e.Key = keysMenu Then
            mainMenu.bMenuON = True
            subMenu.bMenuON = False
        End If

        If mainMenu.bMenuON Then
            If mainMenu.keydown(e.Key) Then

                ' Index 0 is the only main-menu item, Options, and accepting it swaps to subMenu.
                If mainMenu.index = 0 Then
                    mainMenu.bMenuON = False
                    subMenu.bMenuON = True
                    Return
                End If

                Return

            Else


                ' keysClose closes the main menu only when mainMenu.keydown returned False for the
                ' key.
                If e.Key = keysClose Then mainMenu.bMenuON = False

            End If

        End If

        If subMenu.bMenuON Then
            ' keysClose closes the sub menu here. If subMenu.keydown then returns False, the Else
            ' branch below reopens the main menu, so the net effect is stepping back one level.
            If e.Key = keysClose Then subMenu.bMenuON = False

            ' NumPad0 steps back from the sub menu to the main menu.
            If e.Key = Windows.Forms.Keys.NumPad0 Then
                subMenu.bMenuON = False
                mainMenu.bMenuON = True
            End If

            If subMenu.keydown(e.Key) Then

                Select Case subMenu.index

                    ' Each toggle flips its flag, shows a message for 2000, saves to VRadar.ini at
                    ' once, refreshes the item text and closes both menus.
                    Case 0

                        If SAEnabled = False Then
                            SAEnabled = True
                            msg("Special Ability Enabled", 2000)
                        Else
                            SAEnabled = False
                            msg("Special Ability Disabled", 2000)
                        End If

                        ini.SetValue("SpecialAbility", "SETTINGS", SAEnabled)
                        ini.Save()
                        subMenu.updateAdditionalDescription("", SAEnabled)

                        subMenu.bMenuON = False
                        mainMenu.bMenuON = False

                    Case 1

                        If fall = False Then
                            fall = True
                            msg("Player Fall Enabled", 2000)
                        Else
                            fall = False
                            msg("Player Fall Disabled", 2000)
                        End If

                        ini.SetValue("PlayerFall", "SETTINGS", fall)
                        ini.Save()
                        subMenu.updateAdditionalDescription("", fall)
                        subMenu.bMenuON = False
                        mainMenu.bMenuON = False

                End Select

            Else

                If e.Key = keysClose Then
                    subMenu.bMenuON = False
                    mainMenu.bMenuON = True
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Flips starvis on every WStars tick, so the filled stars alternate between white and gray
    ''' while greyed.
    ''' </summary>
    Public Sub StarFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WStars.Tick
        If starvis = False Then
            starvis = True
        Else
            starvis = False
        End If
    End Sub
    Public Sub Radar_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Tick

        ' The game's wanted levels 0 to 6 fold into at most five stars: 0 to 3 stay the same, 4
        ' shows 3, 5 shows 4 and 6 shows 5. Any other value leaves the previous WantedLevel in
        ' place.
        If Player.WantedLevel = 0 Then
            WantedLevel = 0
        ElseIf Player.WantedLevel = 1 Then
            WantedLevel = 1
        ElseIf Player.WantedLevel = 2 Then
            WantedLevel = 2
        ElseIf Player.WantedLevel = 3 Then
            WantedLevel = 3
        ElseIf Player.WantedLevel = 4 Then
            WantedLevel = 3
        ElseIf Player.WantedLevel = 5 Then
            WantedLevel = 4
        ElseIf Player.WantedLevel = 6 Then
            WantedLevel = 5
        End If

        If WantedLevel > 0 Then

            ' TimePass adds Interval on each tick while the player is wanted and not in slow
            ' motion, and it is reset to 0 only on death.
            If Not SAbility Then TimePass += Interval

            ' Greyed stars make the row flash. The timer is started only if it is not already
            ' running, so it keeps its phase across ticks.
            If Native.Function.Call(Of Boolean)("PLAYER_HAS_GREYED_OUT_STARS", Game.LocalPlayer.Index) Then

                If Not WStars.isRunning Then
                    WStars.Start()
                End If

                WStars.Interval = 500 * CoefFPS

                ' EscapeTime is picked by star count, from 20000 at one star up to 90000 at five.
                If WantedLevel = 1 Then
                    EscapeTime = 20000
                ElseIf WantedLevel = 2 Then
                    EscapeTime = 30000
                ElseIf WantedLevel = 3 Then
                    EscapeTime = 45000
                ElseIf WantedLevel = 4 Then
                    EscapeTime = 60000
                ElseIf WantedLevel = 5 Then
                    EscapeTime = 90000
                End If


            Else

                ' Without greyed stars the flash stops, and starvis is forced True so the stars do
                ' not stay gray after the last toggle.
                If WStars.isRunning Then
                    WStars.Stop()
                End If

                starvis = True

            End If
        Else

            ' At zero stars the flash is also stopped and starvis reset, so the next wanted spell
            ' starts white.
            starvis = True
            WStars.Stop()
        End If

        ' Bar widths match the slot widths of each layout. Without the ability, health and armour
        ' share 110-unit slots, so health 100 gives vita 110. With it, health gets a 105 slot and
        ' armour a 55 slot, so armour 100 gives 55, and abil reaches 55 at full charge.
        If SAEnabled = False Then

            vita = Player.Character.Health * 1.1
            armorWidth = Player.Character.Armor * 1.1
            abil = charge * 0.55

        Else

            vita = Player.Character.Health * 1.05
            armorWidth = Player.Character.Armor * 0.55
            abil = charge * 0.55

        End If

        If Player.Character.isAlive Then
            If Player.CanControlCharacter Then

                showHud = True

            Else

                showHud = False

            End If
        Else

            showHud = False

        End If


        ' While the ability is active and charge remains, time runs at 0.4 and charge drains 0.35
        ' per tick. A full 100 lasts about 286 ticks, and refilling from empty at 0.2 per tick
        ' takes 500. Each check comes before its step, so charge can end slightly below 0 or above
        ' 100.
        If Player.Character.isAlive Then
            If SAbility Then

                ' When charge reaches 0, the Else branch clears SAbility, so the key must be
                ' pressed again after recharging.
                If charge > 0 Then

                    Game.TimeScale = 0.4F
                    ' normalSpeed = False records that this script changed TimeScale. Speed is set
                    ' back to 1.0 only once, so it is not forced on every tick.
                    normalSpeed = False
                    charge -= 0.35

                    ' Alpha rises by 5 per tick up to 50 to fade the tint in.
                    If Alpha < 50 Then
                        Alpha += 5
                    End If

                    If Player.Character.isInVehicle Then

                        ' Steering is applied only while the vehicle is on all wheels and its
                        ' speed is above 1.
                        If Player.Character.CurrentVehicle.isOnAllWheels AndAlso Player.Character.CurrentVehicle.Speed > 1 Then

                            ' Holding a turn key moves CurvL by 0.2 per tick toward about ±1.2,
                            ' and the current step is added to the vehicle's Z rotation each tick.
                            ' Starting from 0, three ticks of left turn add 0.2, 0.4 and 0.6.
                            If Game.isGameKeyPressed(GameKey.VehicleTurnLeft) Then

                                If CurvL < 1.2 Then
                                    CurvL += 0.2
                                End If

                                Player.Character.CurrentVehicle.Rotation += New Vector3(0, 0, CurvL)

                            ElseIf Game.isGameKeyPressed(GameKey.VehicleTurnRight) Then

                                If CurvL > -1.2 Then
                                    CurvL -= 0.2
                                End If

                                Player.Character.CurrentVehicle.Rotation += New Vector3(0, 0, CurvL)

                            ElseIf Not Game.isGameKeyPressed(GameKey.VehicleTurnLeft) And Not Game.isGameKeyPressed(GameKey.VehicleTurnRight) Then

                                ' With no turn key held, the current step is still applied, then
                                ' CurvL moves 0.3 towards zero and stops there.
                                Player.Character.CurrentVehicle.Rotation += New Vector3(0, 0, CurvL)

                                If CurvL < 0 Then
                                    CurvL = Math.Min(CurvL + 0.3, 0)
                                End If
                                If CurvL > 0 Then
                                    CurvL = Math.Max(CurvL - 0.3, 0)
                                End If

                            End If

                        End If
                    End If
                Else

                    ' Restores TimeScale once when charge runs out mid-ability.
                    If normalSpeed = False Then
                        Game.TimeScale = 1.0F
                        normalSpeed = True
                    End If

                    SAbility = False

                    If Alpha > 0 Then
                        Alpha -= 5
                    End If

                End If
            Else

                If normalSpeed = False Then
                    Game.TimeScale = 1.0F
                    normalSpeed = True
                End If

                ' Refilling while idle stops at or just above 100.
                If charge < 100 Then
                    charge += 0.2
                End If

                If Alpha > 0 Then
                    Alpha -= 5
                End If

            End If
        Else

            ' On death the ability is ended and time restored, charge keeps refilling and TimePass
            ' is cleared.
            If normalSpeed = False Then
                Game.TimeScale = 1.0F
                normalSpeed = True
            End If

            If charge < 100 Then
                charge += 0.2
            End If

            showHud = False
            SAbility = False
            If Alpha > 0 Then
                Alpha -= 5
            End If
            TimePass = 0

        End If

    End Sub

    Private Sub PlayerFall_KeyDown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        ' Fires only when fall is on, the player is on foot and unarmed, the attack key is pressed
        ' and IS_CHAR_IN_AIR reports the character airborne.
        If fall AndAlso Not Player.Character.isInVehicle AndAlso Player.Character.Weapons.Current = Weapon.Unarmed AndAlso e.Key = KeyAttack _
        AndAlso Native.Function.Call(Of Boolean)("IS_CHAR_IN_AIR", Player.Character) Then
            ' The ragdoll lasts 2000, followed by a push built from RelativeBack × 0.3 with
            ' WorldNorth × 1.0 as the second vector.
            Player.Character.ForceRagdoll(2000, True)
            Player.Character.ApplyForce(Vector3.RelativeBack * 0.3F, Vector3.WorldNorth * 1.0F)
        End If
    End Sub
    ''' <summary>
    ''' Rectangles are placed by their centre, so Width / 2, Height / 2 at full screen size covers
    ''' the whole screen.
    ''' </summary>
    Private Sub WastBust_PerFrameDrawing(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        ' This full-screen tint is drawn only while d is set, with its alpha taken from Alpha3.
        If d Then
            e.Graphics.DrawRectangle(Game.Resolution.Width / 2, Game.Resolution.Height / 2, Game.Resolution.Width, Game.Resolution.Height, System.Drawing.Color.FromArgb(Alpha3, 84, 126, 90))
        End If

        ' Once the player is wanted, all five StarsBack sprites are drawn. They sit 20 units
        ' apart, from 67 to 147 in from the right edge and 737 up from the bottom, each 23×23
        ' units.
        If WantedLevel > 0 Then

            e.Graphics.DrawSprite(StarsBack, New RectangleF(Game.Resolution.Width - (67 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            e.Graphics.DrawSprite(StarsBack, New RectangleF(Game.Resolution.Width - (87 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            e.Graphics.DrawSprite(StarsBack, New RectangleF(Game.Resolution.Width - (107 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            e.Graphics.DrawSprite(StarsBack, New RectangleF(Game.Resolution.Width - (127 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            e.Graphics.DrawSprite(StarsBack, New RectangleF(Game.Resolution.Width - (147 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)

        End If

        ' Filled stars are added right to left over the backs, one more for each WantedLevel step.
        ' Each is white when starvis is True and gray otherwise, which produces the flash.
        If WantedLevel >= 1 Then

            If starvis Then
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (67 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            Else
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (67 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.Gray)
            End If

        End If

        If WantedLevel >= 2 Then

            If starvis Then
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (87 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            Else
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (87 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.Gray)
            End If

        End If

        If WantedLevel >= 3 Then

            If starvis Then
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (107 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            Else
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (107 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.Gray)
            End If

        End If

        If WantedLevel >= 4 Then

            If starvis Then
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (127 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            Else
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (127 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.Gray)
            End If

        End If

        If WantedLevel >= 5 Then

            If starvis Then
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (147 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.White)
            Else
                e.Graphics.DrawSprite(Stars, New RectangleF(Game.Resolution.Width - (147 * CoefWidth), Game.Resolution.Height - (737 * CoefHeight), 23 * CoefWidth, 23 * CoefHeight), Color.Gray)
            End If

        End If
    End Sub
    Private Sub DisplayRadar_PerFrameDrawing(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs) Handles MyBase.PerFrameDrawing

        ' showHud is True only while the player is alive and can control the character. Otherwise
        ' nothing in this handler is drawn.
        If showHud Then
            ' The tint colour depends on whether the player is in a vehicle, and its opacity is
            ' Alpha, so at 0 nothing shows.
            If Player.Character.isInVehicle Then
                e.Graphics.DrawRectangle(Game.Resolution.Width / 2, Game.Resolution.Height / 2, Game.Resolution.Width, Game.Resolution.Height, System.Drawing.Color.FromArgb(Alpha, 0, 175, 100))

            Else
                e.Graphics.DrawRectangle(Game.Resolution.Width / 2, Game.Resolution.Height / 2, Game.Resolution.Width, Game.Resolution.Height, System.Drawing.Color.FromArgb(Alpha, 97, 180, 214))

            End If

            ' Width - n × CoefWidth equals (1366 - n) × CoefWidth, so this panel is centred 151
            ' units from the left; its opacity comes from Alpha2.
            e.Graphics.DrawRectangle(Game.Resolution.Width - (1215 * CoefWidth), Game.Resolution.Height - (122 * CoefHeight), 222 * CoefWidth, 129 * CoefHeight, System.Drawing.Color.FromArgb(Alpha2, 179, 0, 4))

            ' Two black vertical edges, at 263 and 38 units from the left, frame the area.
            e.Graphics.DrawRectangle(Game.Resolution.Width - (1103 * CoefWidth), Game.Resolution.Height - (117 * CoefHeight), 4 * CoefWidth, 149 * CoefHeight, System.Drawing.Color.FromArgb(255, 0, 0, 0))
            e.Graphics.DrawRectangle(Game.Resolution.Width - (1328 * CoefWidth), Game.Resolution.Height - (117 * CoefHeight), 4 * CoefWidth, 149 * CoefHeight, System.Drawing.Color.FromArgb(255, 0, 0, 0))

            e.Graphics.DrawRectangle(Game.Resolution.Width - (1215 * CoefWidth), Game.Resolution.Height - (190 * CoefHeight), 227 * CoefWidth, 4 * CoefHeight, System.Drawing.Color.FromArgb(255, 0, 0, 0))
            ' This 16-unit black strip sits at the same height as the bars, 49 up from the bottom,
            ' and backs them.
            e.Graphics.DrawRectangle(Game.Resolution.Width - (1215 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 226 * CoefWidth, 16 * CoefHeight, System.Drawing.Color.FromArgb(255, 0, 0, 0))

            ' Two-slot layout: the health background is centred at 95 and the armour background at
            ' 207, each 110 wide, together covering 40 to 262.
            If SAEnabled = False Then

                e.Graphics.DrawRectangle(Game.Resolution.Width - (1271 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 110 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 29, 38, 33))
                e.Graphics.DrawRectangle(Game.Resolution.Width - (1159 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 110 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 18, 51, 70))

                ' Health is drawn only above 1, and under 30 it turns red. At CoefWidth 1 with
                ' vita 55 (health 50), the centre is 29 + 33 + (63 - 33) / 5.727 ≈ 67.2. The left
                ' edge is then 67.2 - 27.5 ≈ 39.7, close to the slot's left edge of 40, so the bar
                ' grows rightward.
                If Player.Character.Health > 1 Then
                    If Player.Character.Health < 30 Then
                        e.Graphics.DrawRectangle((29 + (vita / 1.666666666666667) + ((lung - (vita / 1.666666666666667)) / (lung / 11 * CoefWidth))) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), vita * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 179, 0, 4))
                    ElseIf vita <= 110 Then
                        e.Graphics.DrawRectangle((29 + (vita / 1.666666666666667) + ((lung - (vita / 1.666666666666667)) / (lung / 11 * CoefWidth))) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), vita * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 84, 126, 90))
                    ElseIf vita > 110 Then
                        ' Above 110 the bar is clamped to the full slot instead of overflowing it.
                        e.Graphics.DrawRectangle(Game.Resolution.Width - (1271 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 110 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 84, 126, 90))
                    End If
                End If

                If Player.Character.Armor > 1 Then
                    If Player.Character.Armor <= 100 Then
                        ' The centre is about 152 + 0.495 × armorWidth on the 1366 layout, which is
                        ' the left edge of the 110-wide armour background.
                        e.Graphics.DrawRectangle((141 + (armorWidth / 1.666666666666667) + ((lung - (armorWidth / 1.666666666666667)) / (lung / 11 * CoefWidth))) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), armorWidth * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 53, 149, 200))
                    ElseIf Player.Character.Armor > 100 Then
                        ' Armour over 100 likewise fills the whole 110 slot.
                        e.Graphics.DrawRectangle(Game.Resolution.Width - (1159 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 110 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 53, 149, 200))
                    End If
                End If
            Else

                ' Three-slot layout: health is centred at 92 and 105 wide, while armour at 175 and
                ' charge at 233 are each 55 wide.
                e.Graphics.DrawRectangle(Game.Resolution.Width - (1274 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 105 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 29, 38, 33))
                e.Graphics.DrawRectangle(Game.Resolution.Width - (1191 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 55 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 18, 51, 70))
                e.Graphics.DrawRectangle(Game.Resolution.Width - (1133 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 55 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 63, 60, 25))

                If Player.Character.Health > 1 Then
                    ' Uses the same formula as the two-slot health bar, with lung / 10 to fit the
                    ' 105 slot. vita 105 gives 29 + 63 + 0 = 92, exactly the slot centre.
                    If Player.Character.Health < 30 Then
                        e.Graphics.DrawRectangle((29 + (vita / 1.666666666666667) + ((lung - (vita / 1.666666666666667)) / (lung / 10 * CoefWidth))) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), vita * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 179, 0, 4))
                    ElseIf vita <= 105 Then
                        e.Graphics.DrawRectangle((29 + (vita / 1.666666666666667) + ((lung - (vita / 1.666666666666667)) / (lung / 10 * CoefWidth))) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), vita * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 84, 126, 90))
                    ElseIf vita > 105 Then
                        e.Graphics.DrawRectangle(Game.Resolution.Width - (1274 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 105 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 84, 126, 90))
                    End If
                End If

                If Player.Character.Armor > 1 Then
                    If Player.Character.Armor <= 100 Then
                        ' The centre is 148 + armorWidth / 2.037, about half the bar width past 148,
                        ' so the bar grows rightward from the left edge of the 55-wide armour slot.
                        e.Graphics.DrawRectangle((148 + (armorWidth / 2.037037037037037)) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), armorWidth * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 53, 149, 200))
                    ElseIf Player.Character.Armor > 100 Then
                        e.Graphics.DrawRectangle(Game.Resolution.Width - (1191 * CoefWidth), Game.Resolution.Height - (49 * CoefHeight), 55 * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 53, 149, 200))
                    End If
                End If

                ' With abil 55 the bar centres at 206 + 27 = 233, the charge slot's centre, and it
                ' shrinks toward the slot's left edge as charge falls. Below abil 1 (charge about
                ' 1.8) it is hidden.
                If abil > 1 Then
                    e.Graphics.DrawRectangle((206 + (abil / 2.037037037037037)) * CoefWidth, Game.Resolution.Height - (49 * CoefHeight), abil * CoefWidth, 8 * CoefHeight, System.Drawing.Color.FromArgb(255, 212, 184, 74))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Both menus are ticked with this frame's Graphics on every frame, whichever of them is open.
    ''' </summary>
    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        mainMenu.Tick(e.Graphics)
        subMenu.Tick(e.Graphics)
    End Sub
End Class
