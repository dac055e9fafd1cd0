' Stand-in for the game and its .NET script host (GTA namespace): only the types and members that
' the mod calls, over a small world that keeps its state and records what a tick would show.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Math

Namespace GTA
    Public Enum Control
        VehicleAccelerate
        VehicleBrake
        VehicleHandbrake
        VehicleAim
        VehicleSelectNextWeapon
        FrontendUp
        FrontendDown
        FrontendAccept
        FrontendCancel
    End Enum

    ''' <summary>Classes before Motorcycles are cars.</summary>
    Public Enum VehicleClass
        Compacts
        Sedans
        SUVs
        Coupes
        Muscle
        SportsClassics
        Sports
        Super
        OffRoad
        Emergency
        ''' <summary>
        ''' Members here are numbered from zero in this order, whereas the game's VehicleClass gives
        ''' Motorcycles 8, straight after Super, with OffRoad and Emergency after it.
        ''' </summary>
        Motorcycles
    End Enum

    Public Enum VehicleMod
        Engine
        Brakes
        Suspension
        Armor
    End Enum

    Public Enum VehicleToggleMod
        Turbo
        XenonHeadlights
    End Enum

    Public Enum VehicleNeonLight
        Left
        Right
        Front
        Back
    End Enum

    Public Enum ForceType
        MinForce2
        ForceNoRot
    End Enum

    Public Enum Weather
        ExtraSunny
        Clear
        Clouds
        Smog
        Foggy
        Neutral
        Clearing
        Raining
        ThunderStorm
        Snowing
        Snowlight
        Blizzard
        Christmas
    End Enum

    Public Enum BlipSprite
        Garage
        RaceFlagWithArrow
    End Enum

    Public Enum BlipColor
        Red
    End Enum

    Public Enum Font
        ChaletLondon
        HouseScript
    End Enum

    ''' <summary>The host creates every class that inherits this and raises its events.</summary>
    Public MustInherit Class Script
        Public Event Tick As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Property Interval As Integer

        ''' <summary>Moves the game clock on, past the frame in which a control was just pressed.</summary>
        Public Shared Sub Wait(ms As Integer)
            ' The game's Script.Wait pauses the calling script while the game runs frames; this
            ' one returns at once after adding ms to the clock and forgetting the just-pressed
            ' controls.
            Game.Time += ms
            Game.JustPressed.Clear()
            Console.WriteLine("wait: " & ms & " ms")
        End Sub

        Friend Sub RaiseTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        Friend Sub RaiseKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub
    End Class

    Public NotInheritable Class Game
        Friend Shared Time As Integer
        ''' <summary>Controls held and their values; the just-pressed, disabled and keys sets last one tick.</summary>
        Friend Shared ReadOnly Held As New Dictionary(Of Control, Integer)
        Friend Shared ReadOnly JustPressed As New HashSet(Of Control)
        Friend Shared ReadOnly Disabled As New HashSet(Of Control)
        Friend Shared ReadOnly KeysPressed As New HashSet(Of Keys)

        Public Shared ReadOnly Property Player As New Player()

        ''' <summary>
        ''' GameTime moves only through Script.Wait in this stub, so ticks alone leave it unchanged,
        ''' while the game's timer advances on every frame.
        ''' </summary>
        Public Shared ReadOnly Property GameTime As Integer
            Get
                Return Time
            End Get
        End Property

        ''' <summary>
        ''' The index is ignored, so every input group reads the same state; the game takes it as
        ''' the input group the control belongs to.
        ''' </summary>
        Public Shared Function IsControlPressed(index As Integer, control As Control) As Boolean
            Return Held.ContainsKey(control) AndAlso Not Disabled.Contains(control)
        End Function

        Public Shared Function IsEnabledControlPressed(index As Integer, control As Control) As Boolean
            Return IsControlPressed(index, control)
        End Function

        Public Shared Function IsControlJustPressed(index As Integer, control As Control) As Boolean
            Return JustPressed.Contains(control) AndAlso IsControlPressed(index, control)
        End Function

        Public Shared Function GetControlValue(index As Integer, control As Control) As Integer
            Return If(IsControlPressed(index, control), Held(control), 127)
        End Function

        Public Shared Function GetControlNormal(index As Integer, control As Control) As Single
            Return (GetControlValue(index, control) - 127) / 127.0F
        End Function

        Public Shared Sub DisableControlThisFrame(index As Integer, control As Control)
            Disabled.Add(control)
        End Sub

        Public Shared Function IsKeyPressed(key As Keys) As Boolean
            Return KeysPressed.Contains(key)
        End Function
    End Class

    Public Class Player
        Public ReadOnly Property Character As New Ped()
        Public Property Money As Integer
    End Class

    Public Class Ped
        Friend Vehicle As Vehicle
        Friend InVehicle As Boolean
        Friend OnFootPosition As Vector3

        ''' <summary>A ped that never had a vehicle gives one that does not exist.</summary>
        Public ReadOnly Property LastVehicle As Vehicle
            Get
                Return If(Vehicle, New Vehicle())
            End Get
        End Property

        Public ReadOnly Property CurrentVehicle As Vehicle
            Get
                Return If(InVehicle, Vehicle, Nothing)
            End Get
        End Property

        Public Function IsInVehicle() As Boolean
            Return InVehicle
        End Function

        Public ReadOnly Property Position As Vector3
            Get
                Return If(InVehicle, Vehicle.Position, OnFootPosition)
            End Get
        End Property
    End Class

    Public Structure Model
        Friend ReadOnly Hash As Integer
        Friend ReadOnly ClassType As VehicleClass

        Friend Sub New(hash As Integer, classType As VehicleClass)
            Me.Hash = hash
            Me.ClassType = classType
        End Sub

        Public ReadOnly Property IsCar As Boolean
            Get
                ' Decided from the class order alone, whereas the real IsCar asks the game whether
                ' the model is a car.
                Return Hash <> 0 AndAlso ClassType < VehicleClass.Motorcycles
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "0x" & Hash.ToString("X")
        End Function
    End Structure

    ''' <summary>Every property keeps what was set; one that does not exist (handle 0) reads zero.</summary>
    Public Class Vehicle
        Friend ReadOnly Handle As Integer
        Friend ReadOnly Mods As New Dictionary(Of VehicleMod, Integer)
        Friend ReadOnly ToggleMods As New HashSet(Of VehicleToggleMod)
        Friend ReadOnly Neons As New HashSet(Of VehicleNeonLight)
        Friend ReadOnly BurstTires As New SortedSet(Of Integer)

        Friend Sub New()
        End Sub

        Friend Sub New(handle As Integer, hash As Integer, classType As VehicleClass, position As Vector3)
            Me.Handle = handle
            Model = New Model(hash, classType)
            Me.ClassType = classType
            Me.Position = position
            EngineHealth = 1000
            BodyHealth = 1000
            MaxHealth = 1000
            EngineRunning = True
            IsDriveable = True
            IsOnAllWheels = True
            ForwardVector = Vector3.RelativeFront
        End Sub

        Public ReadOnly Property Model As Model
        Public ReadOnly Property ClassType As VehicleClass
        Public Property Position As Vector3
        Public Property ForwardVector As Vector3
        Public Property Velocity As Vector3
        Public Property Speed As Single
        Public Property Acceleration As Single
        Public Property SteeringScale As Single
        Public Property MaxTraction As Single
        Public Property MaxSpeed As Single
        Public Property CurrentRPM As Single
        Public Property CurrentGear As Integer
        Public Property HighGear As Integer
        Public Property EngineHealth As Single
        Public Property BodyHealth As Single
        Public Property MaxHealth As Integer
        Public Property EngineTorqueMultiplier As Single
        Public Property EnginePowerMultiplier As Single
        Public Property EngineRunning As Boolean
        Public Property IsDriveable As Boolean
        Public Property IsStopped As Boolean
        Public Property IsOnAllWheels As Boolean
        Public Property IsFrontBumperBrokenOff As Boolean
        Public Property IsFireProof As Boolean
        Public Property IsExplosionProof As Boolean
        Public Property IsAxlesStrong As Boolean
        Public Property HandbrakeOn As Boolean
        Public Property LightsOn As Boolean
        Public Property HighBeamsOn As Boolean
        Public Property LeftIndicatorLightOn As Boolean
        Public Property RightIndicatorLightOn As Boolean

        Public Function Exists() As Boolean
            Return Handle <> 0
        End Function

        Public Function GetMod(modType As VehicleMod) As Integer
            Return If(Mods.ContainsKey(modType), Mods(modType), -1)
        End Function

        Public Function IsToggleModOn(toggleMod As VehicleToggleMod) As Boolean
            Return ToggleMods.Contains(toggleMod)
        End Function

        Public Sub ToggleMod(toggleMod As VehicleToggleMod, toggle As Boolean)
            If toggle Then ToggleMods.Add(toggleMod) Else ToggleMods.Remove(toggleMod)
        End Sub

        Public Function IsNeonLightsOn(light As VehicleNeonLight) As Boolean
            Return Neons.Contains(light)
        End Function

        Public Sub SetNeonLightsOn(light As VehicleNeonLight, isOn As Boolean)
            If isOn Then Neons.Add(light) Else Neons.Remove(light)
        End Sub

        Public Function IsTireBurst(wheel As Integer) As Boolean
            Return BurstTires.Contains(wheel)
        End Function

        Public Sub BurstTire(wheel As Integer)
            BurstTires.Add(wheel)
        End Sub

        Public Sub FixTire(wheel As Integer)
            BurstTires.Remove(wheel)
        End Sub

        Public Sub ApplyForce(direction As Vector3)
            ' Only records the call in World.Forces for the host to count; the real method pushes
            ' the vehicle.
            World.Forces.Add("ApplyForce " & direction.ToString())
        End Sub

        Public Sub ApplyForceRelative(direction As Vector3, offset As Vector3, forceType As ForceType)
            World.Forces.Add("ApplyForceRelative " & direction.ToString() & " " & offset.ToString() & " " & forceType.ToString())
        End Sub

        Public Shared Operator =(left As Vehicle, right As Vehicle) As Boolean
            If left Is Nothing OrElse right Is Nothing Then Return left Is right
            Return left.Handle = right.Handle
        End Operator

        Public Shared Operator <>(left As Vehicle, right As Vehicle) As Boolean
            Return Not left = right
        End Operator
    End Class

    ''' <summary>A removed or unknown blip does not exist and sits at the origin.</summary>
    Public Class Blip
        Friend ReadOnly Handle As Integer

        Public Sub New(handle As Integer)
            Me.Handle = handle
        End Sub

        Private ReadOnly Property Data As World.BlipData
            Get
                Return If(Exists(), World.Blips(Handle), New World.BlipData())
            End Get
        End Property

        Public Property Name As String
            Get
                Return Data.Name
            End Get
            Set(value As String)
                Data.Name = value
            End Set
        End Property

        Public Property Sprite As BlipSprite
            Get
                Return Data.Sprite
            End Get
            Set(value As BlipSprite)
                Data.Sprite = value
            End Set
        End Property

        Public Property Color As BlipColor
            Get
                Return Data.Color
            End Get
            Set(value As BlipColor)
                Data.Color = value
            End Set
        End Property

        Public Property IsShortRange As Boolean
            Get
                Return Data.IsShortRange
            End Get
            Set(value As Boolean)
                Data.IsShortRange = value
            End Set
        End Property

        Public Property ShowRoute As Boolean
            Get
                Return Data.ShowRoute
            End Get
            Set(value As Boolean)
                Data.ShowRoute = value
            End Set
        End Property

        Public ReadOnly Property Position As Vector3
            Get
                Return Data.Position
            End Get
        End Property

        Public Function Exists() As Boolean
            Return World.Blips.ContainsKey(Handle)
        End Function

        Public Sub Remove()
            World.Blips.Remove(Handle)
        End Sub

        ''' <summary>The stand-in's map shows no numbers on blips, so there is nothing to hide.</summary>
        Public Sub HideNumber()
        End Sub
    End Class

    Public NotInheritable Class World
        Friend Class BlipData
            Public Name As String = ""
            Public Sprite As BlipSprite
            Public Color As BlipColor
            Public IsShortRange As Boolean
            Public ShowRoute As Boolean
            Public Position As Vector3
        End Class

        ''' <summary>Handles start high, clear of the small numbers the mod gives its unplaced blips.</summary>
        Friend Shared NextHandle As Integer = 1000
        Friend Shared ReadOnly Blips As New SortedDictionary(Of Integer, BlipData)
        ''' <summary>Forces applied during the current tick.</summary>
        Friend Shared ReadOnly Forces As New List(Of String)

        Public Shared Property Weather As Weather = Weather.Clear
        Public Shared Property CurrentDayTime As TimeSpan = TimeSpan.FromHours(12)

        Public Shared Function CreateBlip(position As Vector3) As Blip
            NextHandle += 1
            Blips(NextHandle) = New BlipData With {.Position = position}
            Return New Blip(NextHandle)
        End Function
    End Class

    Public NotInheritable Class GameplayCamera
        Public Shared Property RelativePitch As Single
    End Class

    Public NotInheritable Class UI
        ''' <summary>Textures, texts and menus drawn during the current tick.</summary>
        Friend Shared ReadOnly Drawn As New List(Of String)

        Public Shared Sub Notify(message As String)
            Console.WriteLine("notify: " & message)
        End Sub

        ''' <summary>
        ''' The blinking flag is ignored here; the game shows a blinking notification when it is
        ''' set.
        ''' </summary>
        Public Shared Sub Notify(message As String, blinking As Boolean)
            Notify(message)
        End Sub

        Public Shared Sub ShowSubtitle(message As String)
            Console.WriteLine("subtitle: " & message)
        End Sub

        ''' <summary>
        ''' Index, level, time, size and rotation are ignored and only a line is recorded; the real
        ''' call draws the texture on screen for the given time.
        ''' </summary>
        Public Shared Sub DrawTexture(filename As String, index As Integer, level As Integer, time As Integer, pos As Point, size As Size, rotation As Single, color As System.Drawing.Color)
            If Not IO.File.Exists(filename) Then Throw New IO.FileNotFoundException("Texture not found", filename)
            Drawn.Add("texture: " & filename & " at " & pos.X & "," & pos.Y & " color " & color.A & "," & color.R & "," & color.G & "," & color.B)
        End Sub
    End Class

    Public Class UIText
        Public Property Caption As String
        Public Property Color As System.Drawing.Color = System.Drawing.Color.White
        Public Property Font As Font
        Public Property Enabled As Boolean = True

        ''' <summary>
        ''' Position and scale are dropped, and Draw records only caption and colour, whereas the
        ''' real UIText draws at that position and scale.
        ''' </summary>
        Public Sub New(caption As String, position As Point, scale As Single)
            Me.Caption = caption
        End Sub

        Public Sub New(caption As String, position As Point, scale As Single, color As System.Drawing.Color)
            Me.New(caption, position, scale)
            Me.Color = color
        End Sub

        Public Sub Draw()
            If Enabled Then UI.Drawn.Add("text: " & Caption & " (" & Color.Name & ")")
        End Sub
    End Class
End Namespace
