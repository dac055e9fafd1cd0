' Places and clears groups of map markers. BlipsDraw(1) creates fifteen red garage blips named
' "Tuning store", and BlipsDraw(2) creates three red race-flag blips named "Rally race", each at
' fixed world coordinates. The new blips are kept in shared fields so that a later BlipsRemove
' call with the same group number can reach and delete them. BlipsRemove(2) also deletes six blips
' held by the Rally class, and every BlipsRemove call clears Main.GotOffVeh. Group numbers other
' than 1 and 2 create or delete no blips.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports NativeUI
Imports NativeUI.UIMenu
Imports NativeUI.UIMenuItem
Imports NativeUI.UIMenuListItem

''' <summary>
''' All members are shared, so there is one set of blip fields per running script, and any class can
''' read or replace them.
''' </summary>
Public Class Blips

    ''' <summary>
    ''' Fields StoreBlip1 to StoreBlip15 each hold the latest marker for one tuning store.
    ''' BlipsDraw(1) overwrites all fifteen, and BlipsRemove(1) deletes whatever they hold at that
    ''' moment.
    ''' </summary>
    Public Shared StoreBlip1 As Blip = New Blip(32)

    Public Shared StoreBlip2 As Blip = New Blip(33)

    Public Shared StoreBlip3 As Blip = New Blip(34)

    Public Shared StoreBlip4 As Blip = New Blip(35)

    Public Shared StoreBlip5 As Blip = New Blip(36)

    Public Shared StoreBlip6 As Blip = New Blip(37)

    Public Shared StoreBlip7 As Blip = New Blip(38)

    Public Shared StoreBlip8 As Blip = New Blip(39)

    Public Shared StoreBlip9 As Blip = New Blip(40)

    Public Shared StoreBlip10 As Blip = New Blip(41)

    Public Shared StoreBlip11 As Blip = New Blip(42)

    Public Shared StoreBlip12 As Blip = New Blip(43)

    Public Shared StoreBlip13 As Blip = New Blip(44)

    Public Shared StoreBlip14 As Blip = New Blip(45)

    Public Shared StoreBlip15 As Blip = New Blip(46)

    ''' <summary>
    ''' The three rally fields work the same way for group 2: BlipsDraw(2) writes them and
    ''' BlipsRemove(2) deletes them.
    ''' </summary>
    Public Shared Rally1Blip As Blip = New Blip(47)

    Public Shared Rally2Blip As Blip = New Blip(48)

    Public Shared Rally3Blip As Blip = New Blip(49)

    ''' <summary>
    ''' BlipsType picks the group: 1 for stores and 2 for rallies. The two If blocks are
    ''' independent, so a value matches at most one of them, and BlipsDraw(0) returns without
    ''' creating a blip. Each field holds a single handle, so drawing a group twice with no remove
    ''' in between replaces the stored handles. The first set of blips can then no longer be deleted
    ''' through this class.
    ''' </summary>
    Public Shared Sub BlipsDraw(BlipsType As Integer)

        If BlipsType = 1 Then

            ' ADD_BLIP_FOR_COORD takes x, y and z world coordinates and returns the new blip,
            ' which is then set up one property at a time. The same five steps repeat for every
            ' store.
            StoreBlip1 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 2465.4, 4103.19, 37.71)
            StoreBlip1.Sprite = BlipSprite.Garage
            ' A short-range blip is shown on the minimap only while the player is nearby.
            StoreBlip1.IsShortRange = True
            StoreBlip1.Name = "Tuning store"
            StoreBlip1.Color = BlipColor.Red

            StoreBlip2 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -362.61, -122.29, 38.34)
            StoreBlip2.Sprite = BlipSprite.Garage
            StoreBlip2.IsShortRange = True
            StoreBlip2.Name = "Tuning store"
            StoreBlip2.Color = BlipColor.Red

            StoreBlip3 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 918.01, 3566.19, 33.2)
            StoreBlip3.Sprite = BlipSprite.Garage
            StoreBlip3.IsShortRange = True
            StoreBlip3.Name = "Tuning store"
            StoreBlip3.Color = BlipColor.Red

            StoreBlip4 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 258.82, 2588.81, 44.39)
            StoreBlip4.Sprite = BlipSprite.Garage
            StoreBlip4.IsShortRange = True
            StoreBlip4.Name = "Tuning store"
            StoreBlip4.Color = BlipColor.Red

            StoreBlip5 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 1182.77, 2652.44, 37.25)
            StoreBlip5.Sprite = BlipSprite.Garage
            StoreBlip5.IsShortRange = True
            StoreBlip5.Name = "Tuning store"
            StoreBlip5.Color = BlipColor.Red

            StoreBlip6 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 1216.27, -3001.27, 5.52)
            StoreBlip6.Sprite = BlipSprite.Garage
            StoreBlip6.IsShortRange = True
            StoreBlip6.Name = "Tuning store"
            StoreBlip6.Color = BlipColor.Red

            StoreBlip7 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 2563.0, 366.9, 107.64)
            StoreBlip7.Sprite = BlipSprite.Garage
            StoreBlip7.IsShortRange = True
            StoreBlip7.Name = "Tuning store"
            StoreBlip7.Color = BlipColor.Red

            StoreBlip8 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 131.85, 6628.52, 30.87)
            StoreBlip8.Sprite = BlipSprite.Garage
            StoreBlip8.IsShortRange = True
            StoreBlip8.Name = "Tuning store"
            StoreBlip8.Color = BlipColor.Red

            StoreBlip9 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -2078.48, -331.72, 12.32)
            StoreBlip9.Sprite = BlipSprite.Garage
            StoreBlip9.IsShortRange = True
            StoreBlip9.Name = "Tuning store"
            StoreBlip9.Color = BlipColor.Red

            StoreBlip10 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -1423.93, 437.67, 35.12)
            StoreBlip10.Sprite = BlipSprite.Garage
            StoreBlip10.IsShortRange = True
            StoreBlip10.Name = "Tuning store"
            StoreBlip10.Color = BlipColor.Red

            StoreBlip11 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -728.97, -909.37, 18.19)
            StoreBlip11.Sprite = BlipSprite.Garage
            StoreBlip11.IsShortRange = True
            StoreBlip11.Name = "Tuning store"
            StoreBlip11.Color = BlipColor.Red

            StoreBlip12 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 1774, 3336, 40.55)
            StoreBlip12.Sprite = BlipSprite.Garage
            StoreBlip12.IsShortRange = True
            StoreBlip12.Name = "Tuning store"
            StoreBlip12.Color = BlipColor.Red

            StoreBlip13 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 2530, 2617, 37.23)
            StoreBlip13.Sprite = BlipSprite.Garage
            StoreBlip13.IsShortRange = True
            StoreBlip13.Name = "Tuning store"
            StoreBlip13.Color = BlipColor.Red

            StoreBlip14 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 635, 253, 102.43)
            StoreBlip14.Sprite = BlipSprite.Garage
            StoreBlip14.IsShortRange = True
            StoreBlip14.Name = "Tuning store"
            StoreBlip14.Color = BlipColor.Red

            StoreBlip15 = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 1145, -776, 56.88)
            StoreBlip15.Sprite = BlipSprite.Garage
            StoreBlip15.IsShortRange = True
            StoreBlip15.Name = "Tuning store"
            StoreBlip15.Color = BlipColor.Red

        End If

        If BlipsType = 2 Then
            ' Rally markers use the race-flag sprite but otherwise get the same short-range, red
            ' setup as the stores.
            Rally1Blip = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, 2842.42, 3690.38, 49.22)
            Rally1Blip.Sprite = BlipSprite.RaceFlagWithArrow
            Rally1Blip.IsShortRange = True
            Rally1Blip.Name = "Rally race"
            Rally1Blip.Color = BlipColor.Red

            Rally2Blip = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -216.77, 4224.81, 44.26)
            Rally2Blip.Sprite = BlipSprite.RaceFlagWithArrow
            Rally2Blip.IsShortRange = True
            Rally2Blip.Name = "Rally race"
            Rally2Blip.Color = BlipColor.Red

            Rally3Blip = [Function].Call(Of Blip)(Hash.ADD_BLIP_FOR_COORD, -2258.16, 4333.32, 43.74)
            Rally3Blip.Sprite = BlipSprite.RaceFlagWithArrow
            Rally3Blip.IsShortRange = True
            Rally3Blip.Name = "Rally race"
            Rally3Blip.Color = BlipColor.Red
        End If

    End Sub

    ''' <summary>
    ''' The group number must match the one passed to BlipsDraw, because each block deletes only the
    ''' fields of its own group. For each stored blip, Remove is called first and then HideNumber on
    ''' the same object.
    ''' </summary>
    Public Shared Sub BlipsRemove(BlipsType As Integer)

        If BlipsType = 1 Then

            StoreBlip1.Remove()
            StoreBlip1.HideNumber()
            StoreBlip2.Remove()
            StoreBlip2.HideNumber()
            StoreBlip3.Remove()
            StoreBlip3.HideNumber()
            StoreBlip4.Remove()
            StoreBlip4.HideNumber()
            StoreBlip5.Remove()
            StoreBlip5.HideNumber()
            StoreBlip6.Remove()
            StoreBlip6.HideNumber()
            StoreBlip7.Remove()
            StoreBlip7.HideNumber()
            StoreBlip8.Remove()
            StoreBlip8.HideNumber()
            StoreBlip9.Remove()
            StoreBlip9.HideNumber()
            StoreBlip10.Remove()
            StoreBlip10.HideNumber()
            StoreBlip11.Remove()
            StoreBlip11.HideNumber()
            StoreBlip12.Remove()
            StoreBlip12.HideNumber()
            StoreBlip13.Remove()
            StoreBlip13.HideNumber()
            StoreBlip14.Remove()
            StoreBlip14.HideNumber()
            StoreBlip15.Remove()
            StoreBlip15.HideNumber()

        End If

        If BlipsType = 2 Then
            Rally1Blip.Remove()
            Rally1Blip.HideNumber()
            Rally2Blip.Remove()
            Rally2Blip.HideNumber()
            Rally3Blip.Remove()
            Rally3Blip.HideNumber()
            ' Group 2 also deletes Rally.Blip1 through Rally.Blip6, the six blips kept by the
            ' Rally class, so they go in the same call as the three start markers.
            Rally.Blip1.Remove()
            Rally.Blip1.HideNumber()
            Rally.Blip2.Remove()
            Rally.Blip2.HideNumber()
            Rally.Blip3.Remove()
            Rally.Blip3.HideNumber()
            Rally.Blip4.Remove()
            Rally.Blip4.HideNumber()
            Rally.Blip5.Remove()
            Rally.Blip5.HideNumber()
            Rally.Blip6.Remove()
            Rally.Blip6.HideNumber()
        End If

        ' This runs after either block and also for any other group number, so BlipsRemove(5)
        ' deletes no blip but still sets Main.GotOffVeh to False.
        Main.GotOffVeh = False

    End Sub

End Class
