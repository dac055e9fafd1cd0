' Stand-in for the game's GTA.Math namespace: only what the mod calls.
Namespace GTA.Math
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property Zero As Vector3 = New Vector3(0, 0, 0)
        Public Shared ReadOnly Property RelativeLeft As Vector3 = New Vector3(-1, 0, 0)
        Public Shared ReadOnly Property RelativeRight As Vector3 = New Vector3(1, 0, 0)
        Public Shared ReadOnly Property RelativeFront As Vector3 = New Vector3(0, 1, 0)
        Public Shared ReadOnly Property RelativeBack As Vector3 = New Vector3(0, -1, 0)
        Public Shared ReadOnly Property RelativeTop As Vector3 = New Vector3(0, 0, 1)
        Public Shared ReadOnly Property RelativeBottom As Vector3 = New Vector3(0, 0, -1)

        Public Function DistanceTo(position As Vector3) As Single
            Return CSng(System.Math.Sqrt((X - position.X) ^ 2 + (Y - position.Y) ^ 2 + (Z - position.Z) ^ 2))
        End Function

        ''' <summary>Degrees from north (+Y), turning towards west (-X), 0 to 360.</summary>
        Public Function ToHeading() As Single
            Dim degrees As Double = System.Math.Atan2(-X, Y) * 180 / System.Math.PI
            Return CSng(If(degrees < 0, degrees + 360, degrees))
        End Function

        Public Overrides Function ToString() As String
            ' Bare comma-separated numbers, which the host's force and map lines print; the real
            ' Vector3 labels its parts X:, Y: and Z:.
            Return X & "," & Y & "," & Z
        End Function
    End Structure
End Namespace
