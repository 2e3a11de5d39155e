' Stand-in for the game's script hook: the game's state (root namespace GTA), which the host
' program sets and the script reads or changes.
Public NotInheritable Class Game
    Public Shared Property Resolution As Size
    Public Shared Property FPS As Integer
    Public Shared Property InstallFolder As String
    Public Shared Property TimeScale As Single = 1
    Public Shared Property LocalPlayer As Player
    ' The game clock in milliseconds, moved on by Script.RunFrame.
    Public Shared Property Time As Double
    ' The game keys the host holds down.
    Public Shared ReadOnly Property HeldKeys As New HashSet(Of GameKey)

    Public Shared Function isGameKeyPressed(key As GameKey) As Boolean
        Return HeldKeys.Contains(key)
    End Function
End Class

Public Class Player
    Public Property WantedLevel As Integer
    Public Property Character As New Ped()
    Public Property CanControlCharacter As Boolean
    Public Property Index As Integer
    Public Property HasGreyedOutStars As Boolean
End Class

Public Class Ped
    Public Property Health As Integer
    Public Property Armor As Integer
    Public Property isAlive As Boolean
    Public Property CurrentVehicle As Vehicle
    Public Property isInAir As Boolean
    Public ReadOnly Property Weapons As New WeaponCollection()
    ' What ForceRagdoll and ApplyForce were given last.
    Public ReadOnly Property RagdollTime As Integer
    Public ReadOnly Property Force As Vector3

    Public ReadOnly Property isInVehicle As Boolean
        Get
            Return CurrentVehicle IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only records the duration. The flag is ignored, and the ped does not go limp as it would in
    ''' the game.
    ''' </summary>
    Public Sub ForceRagdoll(duration As Integer, flag As Boolean)
        _RagdollTime = duration
    End Sub

    ''' <summary>
    ''' Only the direction is kept. The rotation is ignored, and the ped is not moved as it would be
    ''' in the game.
    ''' </summary>
    Public Sub ApplyForce(direction As Vector3, rotation As Vector3)
        _Force = direction
    End Sub
End Class

Public Class WeaponCollection
    Public Property Current As Weapon = Weapon.Unarmed
End Class

Public Class Vehicle
    Public Property isOnAllWheels As Boolean
    Public Property Speed As Single
    Public Property Rotation As Vector3
End Class

Public Structure Vector3
    Public X, Y, Z As Single

    Sub New(x As Single, y As Single, z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Shared ReadOnly Property RelativeBack As New Vector3(0, -1, 0)
    Public Shared ReadOnly Property WorldNorth As New Vector3(0, 1, 0)

    Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
        Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator *(a As Vector3, factor As Single) As Vector3
        Return New Vector3(a.X * factor, a.Y * factor, a.Z * factor)
    End Operator

    Public Overrides Function ToString() As String
        Return $"({X}, {Y}, {Z})"
    End Function
End Structure

Public Enum GameKey
    VehicleTurnLeft
    VehicleTurnRight
End Enum

Public Enum Weapon
    Unarmed
    Pistol
End Enum
