' Stand-in for the game's script hook: the Script base class that a script inherits, its timers
' and event arguments (root namespace GTA), and the host's side that raises its events frame by frame.
Public Class Script

    Public Event KeyDown(sender As Object, e As KeyEventArgs)
    Public Event Tick(sender As Object, e As EventArgs)
    Public Event PerFrameDrawing(sender As Object, e As GraphicsEventArgs)

    ' Milliseconds of game time between two Tick events.
    Public Property Interval As Integer
    Public ReadOnly Property Player As Player
    Public ReadOnly Property Settings As SettingsFile
    Public ReadOnly Property Resources As New Resources()
    ' The last frame drawn by RunFrame, for the host to save.
    Public ReadOnly Property Frame As Bitmap

    Dim lastTick As Double

    ' Runs before the derived class's field initialisers, so they can use Player.
    Sub New()
        Player = Game.LocalPlayer
        Settings = SettingsFile.Open(Path.Combine(Game.InstallFolder, "scripts", [GetType]().Assembly.GetName().Name & ".ini"))
        Settings.Load()
    End Sub

    ' The host's frame step: the clock moves on one frame, Tick and the timers fire when due,
    ' and the script draws on a fresh frame.
    Public Sub RunFrame()
        Game.Time += 1000 / Game.FPS
        If Game.Time - lastTick >= Interval Then
            lastTick = Game.Time
            RaiseEvent Tick(Me, EventArgs.Empty)
        End If
        Timer.TickDue()
        _Frame?.Dispose()
        _Frame = New Bitmap(Game.Resolution.Width, Game.Resolution.Height)
        Using g As New Graphics(_Frame)
            RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs(g))
        End Using
    End Sub

    Public Sub PressKey(key As Keys)
        RaiseEvent KeyDown(Me, New KeyEventArgs(key))
    End Sub

End Class

Public Class Resources
    ' Loads a PNG from the game's scripts folder; a missing file throws.
    Public Function GetTexture(file As String) As Texture
        Return New Texture(Image.FromFile(Path.Combine(Game.InstallFolder, "scripts", file)))
    End Function
End Class

Public Class Texture
    Public ReadOnly Property Image As Image
    Sub New(image As Image)
        Me.Image = image
    End Sub
End Class

Public Class Camera
End Class

Public Class KeyEventArgs
    Inherits EventArgs
    Public ReadOnly Property Key As Keys
    Sub New(key As Keys)
        Me.Key = key
    End Sub
End Class

Public Class GraphicsEventArgs
    Inherits EventArgs
    Public ReadOnly Property Graphics As Graphics
    Sub New(graphics As Graphics)
        Me.Graphics = graphics
    End Sub
End Class

' A timer on the game clock, ticked by the frame step while it runs.
Public Class Timer

    Shared ReadOnly all As New List(Of Timer)

    Public Event Tick(sender As Object, e As EventArgs)
    Public Property Interval As Integer
    Public ReadOnly Property isRunning As Boolean

    Dim lastTick As Double

    Sub New()
        all.Add(Me)
    End Sub

    Public Sub Start()
        _isRunning = True
        lastTick = Game.Time
    End Sub

    Public Sub [Stop]()
        _isRunning = False
    End Sub

    Friend Shared Sub TickDue()
        For Each t In all.ToArray()
            t.TickIfDue()
        Next
    End Sub

    Private Sub TickIfDue()
        If isRunning AndAlso Game.Time - lastTick >= Interval Then
            lastTick = Game.Time
            RaiseEvent Tick(Me, EventArgs.Empty)
        End If
    End Sub

End Class

