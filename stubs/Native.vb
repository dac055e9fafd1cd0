' Stand-in for the game's GTA.Native namespace: the one native call the mod makes.
Namespace GTA.Native
    Public Enum Hash
        ADD_BLIP_FOR_COORD
    End Enum

    Public NotInheritable Class [Function]
        Public Shared Function [Call](Of T)(hash As Hash, ParamArray arguments As Object()) As T
            Select Case hash
                Case Hash.ADD_BLIP_FOR_COORD
                    Return CType(CObj(World.CreateBlip(New GTA.Math.Vector3(CSng(arguments(0)), CSng(arguments(1)), CSng(arguments(2))))), T)
            End Select
            Throw New NotSupportedException(hash.ToString())
        End Function
    End Class
End Namespace
