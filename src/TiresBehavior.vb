' Makes worn tires change how the car handles by nudging it with many small relative forces on top
' of the game's own physics. MainBeh is the entry point: when the vehicle held in the shared
' CurVeh variable has all wheels on the ground, it picks a side-force level from
' TiresScript.WheelsType and runs the four tire methods. Each tire method reads its own
' TireNHealth value, maps it to a wear band, and asks Forces for a push count. Forces is the
' single place that turns a direction code and a count into repeated ApplyForceRelative calls.
' VehAccDec and the four *ForceMod helpers add forward and backward pushes based on tire type,
' speed and brake input. Every method reads CurVeh or the player's vehicle directly, so one of
' them must exist before any call.
Imports NativeUI
Imports GTA
Imports GTA.Native
Imports GTA.Math

''' <summary>
''' All members are Shared and read module-level state (CurVeh, Tire1Health to Tire4Health), so the
''' class is used without creating an instance.
''' </summary>
Public Class TiresBehavior

    ' Остальные переменные находятся в Modules\MainVariables.vb

    Public Shared AngleY
    '----------------------------------Методы--------------------------------------

    '=================================Внедрить в TickEvent=================================
    Public Shared Function Forces(Value As Integer, ParamArray Direction As Char())

        ' ParamArray Direction is a Char array, and matching it against string cases joins the
        ' characters into one code. For example, Forces(4, "T", "F") arrives as {"T"c, "F"c} and
        ' matches "TF". A code or a Value with no matching Case applies nothing and still returns
        ' 0.
        Select Case Direction
            ' Side pushes pass a zero first vector and the relative side as the second vector.
            ' Value is a repeat count from 1 to 4, so Forces(3, "L") makes three identical calls
            ' in the same tick. A count of 0 or less, or 5 or more, makes no call.
            Case "L"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeLeft, ForceType.MinForce2)
                End Select
            ' Mirror of "L" with RelativeRight. Tire1RBeh and Tire3RBeh send it for healthier wear
            ' bands, and Tire2LBeh and Tire4LBeh send it for worn bands.
            Case "R"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.Zero, Vector3.RelativeRight, ForceType.MinForce2)
                End Select
            ' Bottom/back pairing with Value from 1 to 5. The tire methods in this class never
            ' send "BB" or "BF"; only direct callers can reach these cases.
            Case "BB"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 5
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeBack, ForceType.MinForce2)
                End Select
            ' Bottom/front counterpart of "BB", with the same range of Value from 1 to 5.
            Case "BF"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 5
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeFront, ForceType.MinForce2)
                End Select
            ' Top/back pushes with Value from 1 to 7, each applying exactly Value calls. The rear
            ' tire methods (Tire3RBeh, Tire4LBeh) send this code, one step per wear band, so the
            ' worst band gives seven pushes.
            Case "TB"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 5
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 6
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                    Case 7
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeBack, ForceType.MinForce2)
                End Select
            ' Top/front pushes, sent by the front tire methods (Tire1RBeh, Tire2LBeh) with the
            ' same band-to-count mapping as "TB". A tire at health 100 (the 90 to 120 band) gets
            ' four pushes per call.
            Case "TF"
                Select Case Value
                    Case 1
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 2
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 3
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 4
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 5
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 6
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                    Case 7
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)
                        CurVeh.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeFront, ForceType.MinForce2)

                End Select
        End Select

        ' The function has no declared return type, so it returns Object. Every caller in this
        ' class discards the 0.
        Return 0
    End Function

    ''' <summary>
    ''' Runs nothing while the vehicle is airborne or tipped, because the IsOnAllWheels check wraps
    ''' the whole body. It calls the tires in the order front-right, front-left, rear-right,
    ''' rear-left. Each of them recomputes AngleY before it tests it.
    ''' </summary>
    Public Shared Sub MainBeh()
        If CurVeh.IsOnAllWheels
            ' Heading difference in degrees between where the car points and where it moves,
            ' wrapped into -180..180. Each tire method recomputes it, so they can also be called
            ' without this line.
            AngleY = (CurVeh.ForwardVector.ToHeading - CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
            ' The argument passed to every tire method is its TurnForce level: 0 for Stock, Dirt,
            ' Muscle and Drift, 1 for Hard, 2 for Medium and 3 for Soft. A WheelsType value not
            ' listed here runs no tire method.
            Select Case TiresScript.WheelsType
                Case TiresScript.WheelsTypeStock
                    Forces(3, "T")
                    Forces(3, "T")
                    Tire1RBeh(0)
                    Tire2LBeh(0)
                    Tire3RBeh(0)
                    Tire4LBeh(0)
                Case TiresScript.WheelsTypeHard
                    Forces(1, "T")
                    Forces(1, "T")
                    ' With TurnForce 1, a front-right tire at health 100 sends Forces(0, "R"),
                    ' which pushes nothing. At health 200 it sends Forces(2, "R"), which pushes
                    ' twice.
                    Tire1RBeh(1)
                    Tire2LBeh(1)
                    Tire3RBeh(1)
                    Tire4LBeh(1)
                Case TiresScript.WheelsTypeMedium
                    Forces(1, "T")
                    Forces(1, "T")
                    Tire1RBeh(2)
                    Tire2LBeh(2)
                    Tire3RBeh(2)
                    Tire4LBeh(2)
                Case TiresScript.WheelsTypeSoft
                    Forces(1, "B")
                    Forces(1, "B")
                    ' With TurnForce 3, the rear tires in their worst band ask Forces for 6 pushes
                    ' on one side. Forces only handles 1 to 4 for "L" and "R", so these side
                    ' pushes are dropped.
                    Tire1RBeh(3)
                    Tire2LBeh(3)
                    Tire3RBeh(3)
                    Tire4LBeh(3)
                Case TiresScript.WheelsTypeDirt
                    Forces(2, "B")
                    Forces(1, "T")
                    Tire1RBeh(0)
                    Tire2LBeh(0)
                    Tire3RBeh(0)
                    Tire4LBeh(0)
                Case TiresScript.WheelsTypeMuscle
                    Forces(1, "T")
                    Forces(1, "B")
                    Tire1RBeh(0)
                    Tire2LBeh(0)
                    Tire3RBeh(0)
                    Tire4LBeh(0)
                Case TiresScript.WheelsTypeDrift
                    Forces(2, "B")
                    Forces(1, "T")
                    Tire1RBeh(0)
                    Tire2LBeh(0)
                    Tire3RBeh(0)
                    Tire4LBeh(0)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Pushes the player's LastVehicle rather than CurVeh, so it acts on whatever the game last
    ''' recorded for the player. i is a repeat count from 1 to 3. Any other value applies nothing.
    ''' </summary>
    Public Shared Sub AccForceMod(i As Integer)
        Select Case i
            Case 1
                ' RelativeFront is the first vector and Zero the second, the reverse of the side
                ' pushes in Forces.
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
            Case 2
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
            Case 3
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeFront, Vector3.Zero, ForceType.MinForce2)
        End Select
    End Sub

    ''' <summary>
    ''' Braking counterpart of AccForceMod: RelativeBack as the first vector on LastVehicle, with i
    ''' from 1 to 3 repeats.
    ''' </summary>
    Public Shared Sub DecForceMod(i As Integer)
        Select Case i
            Case 1
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
            Case 2
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
            Case 3
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeBack, Vector3.Zero, ForceType.MinForce2)
        End Select
    End Sub

    ''' <summary>
    ''' Uses CurrentVehicle, unlike its siblings that use LastVehicle, so it expects the player to
    ''' be seated when called. It pushes with ForceNoRot instead of MinForce2, with i from 1 to 3.
    ''' </summary>
    Public Shared Sub RForceMod(i As Integer)
        Select Case i
            Case 1
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
            Case 2
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
            Case 3
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
                Game.Player.Character.CurrentVehicle.ApplyForceRelative(Vector3.RelativeBottom, Vector3.RelativeLeft, ForceType.ForceNoRot)
        End Select
    End Sub

    ''' <summary>
    ''' Pairs RelativeTop with RelativeRight, whereas RForceMod pairs RelativeBottom with
    ''' RelativeLeft. It acts on LastVehicle, with i from 1 to 3.
    ''' </summary>
    Public Shared Sub LForceMod(i As Integer)
        Select Case i
            Case 1
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
            Case 2
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
            Case 3
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
                Game.Player.Character.LastVehicle.ApplyForceRelative(Vector3.RelativeTop, Vector3.RelativeRight, ForceType.ForceNoRot)
        End Select
    End Sub

    ''' <summary>
    ''' Front-right tire. It reacts only while the car is moving and turning or sliding toward
    ''' negative values. As Tire1Health falls through 30-wide bands, the top/front push rises from 1
    ''' to 7. The side push goes from right to left. TurnForce shifts how strong that side push is
    ''' in every band.
    ''' </summary>
    Public Shared Sub Tire1RBeh(Optional TurnForce As Integer = 0)
        ' Stored in the shared AngleY, so after MainBeh the value left behind is the one computed
        ' by the last tire method.
        AngleY = (CurVeh.ForwardVector.ToHeading - CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
        ' Negative SteeringScale or a negative slip angle triggers this tire, and the left-side
        ' tires test the positive side instead. Both sides can fire in one tick when steering and
        ' slip point opposite ways. VB's And evaluates both operands here.
        If CurVeh.Speed > 1 And (CurVeh.SteeringScale < -0.1 Or AngleY < -5) Then
            ' The bands are open intervals. Health of exactly 180, 150, 120, 90, 60 or 30, health
            ' of 210 or more, and health of 0 or less match no band, so no force is applied.
            If (Tire1Health < 210 And Tire1Health > 180) Then
                Forces(1, "T", "F")
                Forces(TurnForce + 1, "R")
            ElseIf ((Tire1Health < 180) And (Tire1Health > 150))
                Forces(2, "T", "F")
                Forces(TurnForce + 1, "R")
            ElseIf ((Tire1Health < 150) And (Tire1Health > 120))
                Forces(3, "T", "F")
                Forces(TurnForce, "R")
            ElseIf ((Tire1Health < 120) And (Tire1Health > 90))
                Forces(4, "T", "F")
                ' With TurnForce 0 this sends Forces(-1, "R"), which Forces ignores, so only the
                ' four top/front pushes act. With TurnForce 2 it becomes one right push.
                Forces(TurnForce - 1, "R")
            ElseIf ((Tire1Health < 90) And (Tire1Health > 60))
                Forces(5, "T", "F")
                ' From here down, the side push flips to the left. With TurnForce 0 the counts run
                ' -1, 0 and 1, so only the last band (health 1 to 29) adds a left push.
                Forces(TurnForce - 1, "L")
            ElseIf ((Tire1Health < 60) And (Tire1Health > 30))
                Forces(6, "T", "F")
                Forces(TurnForce, "L")
            ElseIf ((Tire1Health < 30) And (Tire1Health > 0))
                Forces(7, "T", "F")
                Forces(TurnForce + 1, "L")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Front-left mirror of Tire1RBeh. It has the same bands and top/front counts, and it swaps "L"
    ''' and "R" for the side push.
    ''' </summary>
    Public Shared Sub Tire2LBeh(Optional TurnForce As Integer = 0)
        AngleY = (CurVeh.ForwardVector.ToHeading - CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
        ' Triggers on positive SteeringScale or a positive slip angle. Example: a forward heading
        ' of 10 and a velocity heading of 350 give (10 - 350 + 540) Mod 360 - 180 = 20, so this
        ' tire reacts.
        If CurVeh.Speed > 1 And (CurVeh.SteeringScale > 0.1 Or AngleY > 5) Then
            If (Tire2Health < 210 And Tire2Health > 180) Then
                Forces(1, "T", "F")
                Forces(TurnForce + 1, "L")
            ElseIf ((Tire2Health < 180) And (Tire2Health > 150))
                Forces(2, "T", "F")
                Forces(TurnForce + 1, "L")
            ElseIf ((Tire2Health < 150) And (Tire2Health > 120))
                Forces(3, "T", "F")
                Forces(TurnForce, "L")
            ElseIf ((Tire2Health < 120) And (Tire2Health > 90))
                Forces(4, "T", "F")
                Forces(TurnForce - 1, "L")
            ElseIf ((Tire2Health < 90) And (Tire2Health > 60))
                Forces(5, "T", "F")
                ' The side push switches to the right once health drops below 90. With TurnForce
                ' 0, Forces(-1, "R") applies nothing in this band.
                Forces(TurnForce - 1, "R")
            ElseIf ((Tire2Health < 60) And (Tire2Health > 30))
                Forces(6, "T", "F")
                Forces(TurnForce, "R")
            ElseIf ((Tire2Health < 30) And (Tire2Health > 0))
                Forces(7, "T", "F")
                Forces(TurnForce + 1, "R")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rear-right tire. It uses top/back pushes, and its side-push count climbs faster than the
    ''' front's once worn, reaching TurnForce + 3 in the last band.
    ''' </summary>
    Public Shared Sub Tire3RBeh(Optional TurnForce As Integer = 0)
        AngleY = (CurVeh.ForwardVector.ToHeading - CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
        ' Same trigger as Tire1RBeh. Example: a forward heading of 350 and a velocity heading of
        ' 10 give (350 - 10 + 540) Mod 360 - 180 = -20, which is below -5.
        If CurVeh.Speed > 1 And (CurVeh.SteeringScale < -0.1 Or AngleY < -5) Then
            If (Tire3Health < 210 And Tire3Health > 180) Then
                Forces(1, "T", "B")
                Forces(TurnForce + 1, "R")
            ElseIf ((Tire3Health < 180) And (Tire3Health > 150))
                Forces(2, "T", "B")
                Forces(TurnForce, "R")
            ElseIf ((Tire3Health < 150) And (Tire3Health > 120))
                Forces(3, "T", "B")
                ' This is the only rear band where the side count is TurnForce - 1. Below 120 the
                ' pushes switch to the left and grow by one per band.
                Forces(TurnForce - 1, "R")
            ElseIf ((Tire3Health < 120) And (Tire3Health > 90))
                Forces(4, "T", "B")
                Forces(TurnForce, "L")
            ElseIf ((Tire3Health < 90) And (Tire3Health > 60))
                Forces(5, "T", "B")
                Forces(TurnForce + 1, "L")
            ElseIf ((Tire3Health < 60) And (Tire3Health > 30))
                Forces(6, "T", "B")
                Forces(TurnForce + 2, "L")
            ElseIf ((Tire3Health < 30) And (Tire3Health > 0))
                Forces(7, "T", "B")
                ' With TurnForce 0 this gives three left pushes. With TurnForce 2 or more the
                ' count exceeds 4, and Forces applies no side push.
                Forces(TurnForce + 3, "L")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rear-left mirror of Tire3RBeh, using "TB" with the opposite sides, triggered by positive
    ''' steering or slip.
    ''' </summary>
    Public Shared Sub Tire4LBeh(Optional TurnForce As Integer = 0)
        AngleY = (CurVeh.ForwardVector.ToHeading - CurVeh.Velocity.ToHeading + 540) Mod 360 - 180
        If CurVeh.Speed > 1 And (CurVeh.SteeringScale > 0.1 Or AngleY > 5) Then
            If (Tire4Health < 210 And Tire4Health > 180) Then
                Forces(1, "T", "B")
                Forces(TurnForce + 1, "L")
            ElseIf ((Tire4Health < 180) And (Tire4Health > 150))
                Forces(2, "T", "B")
                Forces(TurnForce, "L")
            ElseIf ((Tire4Health < 150) And (Tire4Health > 120))
                Forces(3, "T", "B")
                Forces(TurnForce - 1, "L")
            ElseIf ((Tire4Health < 120) And (Tire4Health > 90))
                Forces(4, "T", "B")
                ' From the 90 to 120 band down, the rear-left tire pushes right with counts
                ' TurnForce, then +1, +2 and +3.
                Forces(TurnForce, "R")
            ElseIf ((Tire4Health < 90) And (Tire4Health > 60))
                Forces(5, "T", "B")
                Forces(TurnForce + 1, "R")
            ElseIf ((Tire4Health < 60) And (Tire4Health > 30))
                Forces(6, "T", "B")
                Forces(TurnForce + 2, "R")
            ElseIf ((Tire4Health < 30) And (Tire4Health > 0))
                Forces(7, "T", "B")
                Forces(TurnForce + 3, "R")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Not called from MainBeh. It must be called on its own and, unlike MainBeh, does not check
    ''' IsOnAllWheels. Stock and any unlisted type add nothing. The first three cases read
    ''' CurVeh.Speed, while Dirt, Muscle and Drift read LastVehicle.Speed.
    ''' </summary>
    Public Shared Sub VehAccDec()
        Select Case TiresScript.WheelsType
            Case TiresScript.WheelsTypeHard
                ' One forward push only in a low-speed window, which widens with softer tires:
                ' below 4 for Hard, 6 for Medium and 8 for Soft, always above 1.
                If (CurVeh.Speed > 1 And CurVeh.Speed < 4) Then
                    AccForceMod(1)
                End If
                If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                    DecForceMod(1)
                End If
            Case TiresScript.WheelsTypeMedium
                If (CurVeh.Speed > 1 And CurVeh.Speed < 6) Then
                    AccForceMod(1)
                End If
                If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                    DecForceMod(1)
                End If
            Case TiresScript.WheelsTypeSoft
                If (CurVeh.Speed > 1 And CurVeh.Speed < 8) Then
                    AccForceMod(1)
                End If
                If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                    ' Soft tires brake with two backward pushes per call, where Hard and Medium
                    ' use one.
                    DecForceMod(2)
                End If
            Case TiresScript.WheelsTypeDirt
                ' Dirt adds drag that grows with speed. Select Case takes the first true branch,
                ' so 50 gives three back pushes, 40 gives two, 30 gives one, and 25 or less gives
                ' none. Braking then adds one more.
                Select Case Game.Player.Character.LastVehicle.Speed
                    Case Is > 45
                        DecForceMod(3)
                    Case Is > 35
                        DecForceMod(2)
                    Case Is > 25
                        DecForceMod(1)
                End Select
                If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                    DecForceMod(1)
                End If
            Case TiresScript.WheelsTypeMuscle
                Select Case Game.Player.Character.LastVehicle.Speed
                    ' Any speed above 1 enters here, and the inner If narrows it to the 1 to 6
                    ' window for the forward push. At 1 or below nothing is pushed by this Select.
                    Case Is > 1
                        If Game.Player.Character.LastVehicle.Speed < 6
                            AccForceMod(1)
                        End If
                End Select
                If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                    DecForceMod(1)
                End If
            Case TiresScript.WheelsTypeDrift
                ' Unlike the other types, Drift's brake and handbrake checks sit inside the speed
                ' test, so below speed 1 pressing them adds nothing.
                Select Case Game.Player.Character.LastVehicle.Speed
                    Case Is > 1
                        If Game.Player.Character.LastVehicle.Speed < 5
                            AccForceMod(1)
                        End If
                        If Game.IsControlPressed(2, GTA.Control.VehicleBrake) Then
                            DecForceMod(1)
                        End If
                        ' Holding the handbrake adds a forward push. Below speed 5 this stacks
                        ' with the push just above, for two forward pushes in that tick.
                        If Game.IsControlPressed(3, GTA.Control.VehicleHandbrake) Then
                            AccForceMod(1)
                        End If
                End Select
        End Select

    End Sub

End Class
