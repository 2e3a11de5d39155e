' Stand-in for the game's script hook: calls into the game's native functions by name (namespace
' GTA.Native). Only the natives that the script uses are known; any other name throws.
Namespace Native

    Public NotInheritable Class [Function]

        Shared lastHandle As Integer

        Public Shared Sub [Call](name As String, ParamArray arguments() As Object)
            Run(name, arguments)
        End Sub

        Public Shared Function [Call](Of T)(name As String, ParamArray arguments() As Object) As T
            Return Run(name, arguments)
        End Function

        Private Shared Function Run(name As String, arguments() As Object) As Object
            Select Case name
                Case "LOAD_TXD", "GET_TEXTURE"
                    lastHandle += 1
                    Return lastHandle
                Case "PLAYER_HAS_GREYED_OUT_STARS"
                    Return Game.LocalPlayer.Index = arguments(0) AndAlso Game.LocalPlayer.HasGreyedOutStars
                Case "IS_CHAR_IN_AIR"
                    Return CType(arguments(0), Ped).isInAir
                Case "PRINT_STRING_WITH_LITERAL_STRING_NOW"
                    ' Arguments: "STRING", the message, its time on screen in ms, a flag.
                    Console.WriteLine(arguments(1))
                    Return Nothing
            End Select
            Throw New NotSupportedException("Native function not in the stand-in: " & name)
        End Function

    End Class

End Namespace
