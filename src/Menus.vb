Imports GTA
Imports NativeUI
''' <summary>
''' Shop and info menus for the current car, held as shared fields. MenuStart fills them once;
''' MainStore then shows one at a time, picked by CurrentMenu, and turns selections into purchases
''' charged to Game.Player.Money.
''' </summary>
Public Class Menus
    ''' <summary>
    ''' Number of the menu MainStore shows: 0 main, 1 tires, 2 engine, 3 suspension, 4 brakes, 5
    ''' body, 6 brake info, 7 engine info, 8 ECU, 9 intercooler, 10 battery, 11 camshafts, 12
    ''' intake, 13 exhaust headers, 14 fuel rails, 15 flywheels. Every Back handler and every Select
    ''' that opens a menu writes one of these numbers, so renumbering means changing both sides.
    ''' </summary>
    Public Shared CurrentMenu As Integer = 0
    ''' <summary>
    ''' Each of the sixteen menus is created by a shared initializer the first time Menus is used.
    ''' They all get the same title and their own subtitle, and none has any rows until MenuStart
    ''' fills them. MainM is menu 0, the root. Its four rows lead to tires, engine, suspension and
    ''' body.
    ''' </summary>
    Public Shared MainM As New UIMenu("GlobalVMod", "Store")
    ''' <summary>
    ''' Menu 1. It has eight rows: a repair at index 0, then seven tire sets. MainStore prices and
    ''' installs each set by its index.
    ''' </summary>
    Public Shared TiresM As New UIMenu("GlobalVMod", "Tires")
    ''' <summary>
    ''' Menu 2. It has ten rows: one info page, two repairs that act in place, and seven part shops
    ''' numbered 9 to 15.
    ''' </summary>
    Public Shared EngineM As New UIMenu("GlobalVMod", "Engine")
    ''' <summary>
    ''' Menu 3. It has two rows, leading to menus 4 and 5.
    ''' </summary>
    Public Shared SuspensionM As New UIMenu("GlobalVMod", "Suspension")
    ''' <summary>
    ''' Menu 4. It is reached only from the suspension menu, and Back returns there rather than to
    ''' the root.
    ''' </summary>
    Public Shared BrakesM As New UIMenu("GlobalVMod", "Brakes")
    ''' <summary>
    ''' Menu 5. MenuStart adds no rows to this menu, so Select here only shows a notice.
    ''' </summary>
    Public Shared BodyM As New UIMenu("GlobalVMod", "Body")
    ''' <summary>
    ''' Menu 6. It is a read-only page whose three labels MainStore rewrites on every pass.
    ''' </summary>
    Public Shared BInfoM As New UIMenu("GlobalVMod", "Brakes info")
    ''' <summary>
    ''' Menu 7. Rows 0 to 3 are live readouts and row 4 opens the ECU page.
    ''' </summary>
    Public Shared EInfoM As New UIMenu("GlobalVMod", "Engine info")
    ''' <summary>
    ''' Menu 8. It is entered from engine info and returns there on Back.
    ''' </summary>
    Public Shared ECU As New UIMenu("GlobalVMod", "ECU")
    ''' <summary>
    ''' Menu 9. Buying here needs money and also the turbo toggle mod switched on.
    ''' </summary>
    Public Shared IntercoolerM As New UIMenu("GlobalVMod", "Intercooler")
    ''' <summary>
    ''' Menu 10. The index of the row bought is stored directly as Engine.Battery.
    ''' </summary>
    Public Shared BatteryM As New UIMenu("GlobalVMod", "Battery")
    ''' <summary>
    ''' Menus 11 to 15 share one shape: three paid rows, with a value stored in Engine that is the
    ''' row index plus one.
    ''' </summary>
    Public Shared CamshaftM As New UIMenu("GlobalVMod", "Camshafts")
    Public Shared IntakeMainfM As New UIMenu("GlobalVMod", "Intake mainfolds")
    Public Shared ExhaustHM As New UIMenu("GlobalVMod", "Exhaust headers")
    Public Shared FuelRailM As New UIMenu("GlobalVMod", "Fuel rails")
    Public Shared FlywheelM As New UIMenu("GlobalVMod", "Flywheels")
    ''' <summary>
    ''' Builds every menu's items once. Item order is the CurrentSelection index that MainStore
    ''' branches on, so reordering or inserting an AddItem line changes what each choice buys or
    ''' opens. A later call returns at once, so no item is added twice. The brake info labels
    ''' read Main.CurVeh, so it has to be set before this runs.
    ''' </summary>
    Public Shared Sub MenuStart()
        ' MainM's item count is the only sign that this routine has already run. MainM is the
        ' first menu filled below, so a nonzero count means the build has at least started once.
        If MainM.MenuItems.Count > 0 Then Return
        ' Indexes 0 to 3 open menus 1, 2, 3 and 5. Body uses 5 because 4 is the brakes menu.
        MainM.AddItem(New UIMenuItem("Tires"))
        MainM.AddItem(New UIMenuItem("Engine"))
        MainM.AddItem(New UIMenuItem("Suspension"))
        MainM.AddItem(New UIMenuItem("Body"))
        ' These three settings are repeated for every menu filled here except the ECU page. The
        ' menu is placed without the game's safe-zone offset, and the library may block game
        ' controls while the menu is open.
        MainM.ScaleWithSafezone = False
        ' Starting each cursor on row 0 means a first Select acts on the first item unless the
        ' player has moved first.
        MainM.CurrentSelection = 0
        MainM.ControlDisablingEnabled = True
        ' Index 0 repairs the tires. Indexes 1 to 7 each install one tire type, and MainStore
        ' branches on that same index.
        TiresM.AddItem(New UIMenuItem("Fix tires"))
        ' In MainStore, rows 1 to 7 cost 500, 1000, 1500, 3000, 1250, 800 and 5000, in that order.
        ' Each set also writes its own TiresScript wheel type.
        TiresM.AddItem(New UIMenuItem("Stock"))
        TiresM.AddItem(New UIMenuItem("Hard"))
        TiresM.AddItem(New UIMenuItem("Medium"))
        TiresM.AddItem(New UIMenuItem("Soft"))
        TiresM.AddItem(New UIMenuItem("Dirt"))
        TiresM.AddItem(New UIMenuItem("Muscle"))
        TiresM.AddItem(New UIMenuItem("Drift"))
        TiresM.ScaleWithSafezone = False
        TiresM.CurrentSelection = 0
        TiresM.ControlDisablingEnabled = True
        ' Index 0 opens engine info (7), 1 and 2 act in place, and 3 to 9 open menus 9 to 15 in
        ' the same order.
        EngineM.AddItem(New UIMenuItem("Engine info"))
        ' Rows 1 and 2 change the car directly and open no page.
        EngineM.AddItem(New UIMenuItem("Fix turbo"))
        EngineM.AddItem(New UIMenuItem("Fix engine"))
        ' From this row on, the menu opened is the row index plus six. Index 3 gives 9, and index
        ' 9 gives 15.
        EngineM.AddItem(New UIMenuItem("Intercooler"))
        EngineM.AddItem(New UIMenuItem("Battery"))
        EngineM.AddItem(New UIMenuItem("Camshafts"))
        EngineM.AddItem(New UIMenuItem("Intake mainfolds"))
        EngineM.AddItem(New UIMenuItem("Exhaust headers"))
        EngineM.AddItem(New UIMenuItem("Fuel rails"))
        EngineM.AddItem(New UIMenuItem("Flywheels"))
        EngineM.ScaleWithSafezone = False
        EngineM.CurrentSelection = 0
        EngineM.ControlDisablingEnabled = True
        ' For each three-row part menu below, MainStore stores the row index plus one as the
        ' part's value. Stage 1 records 1 and Stage 3 records 3.
        IntercoolerM.AddItem(New UIMenuItem("Stage 1"))
        IntercoolerM.AddItem(New UIMenuItem("Stage 2"))
        IntercoolerM.AddItem(New UIMenuItem("Stage 3"))
        IntercoolerM.ScaleWithSafezone = False
        IntercoolerM.CurrentSelection = 0
        IntercoolerM.ControlDisablingEnabled = True
        ' Row order gives the value written to Engine.Camshaft: Power 1, Torque 2, Balanced 3. All
        ' three cost the same.
        CamshaftM.AddItem(New UIMenuItem("Power"))
        CamshaftM.AddItem(New UIMenuItem("Torque"))
        CamshaftM.AddItem(New UIMenuItem("Balanced"))
        CamshaftM.ScaleWithSafezone = False
        CamshaftM.CurrentSelection = 0
        CamshaftM.ControlDisablingEnabled = True
        ' In MainStore, stages 1 to 3 cost 400, 500 and 700.
        IntakeMainfM.AddItem(New UIMenuItem("Stage 1"))
        IntakeMainfM.AddItem(New UIMenuItem("Stage 2"))
        IntakeMainfM.AddItem(New UIMenuItem("Stage 3"))
        IntakeMainfM.ScaleWithSafezone = False
        IntakeMainfM.CurrentSelection = 0
        IntakeMainfM.ControlDisablingEnabled = True
        ' Stages 1 to 3 cost 180, 250 and 320.
        ExhaustHM.AddItem(New UIMenuItem("Stage 1"))
        ExhaustHM.AddItem(New UIMenuItem("Stage 2"))
        ExhaustHM.AddItem(New UIMenuItem("Stage 3"))
        ExhaustHM.ScaleWithSafezone = False
        ExhaustHM.CurrentSelection = 0
        ExhaustHM.ControlDisablingEnabled = True
        ' Stages 1 to 3 cost 200, 350 and 580.
        FuelRailM.AddItem(New UIMenuItem("Stage 1"))
        FuelRailM.AddItem(New UIMenuItem("Stage 2"))
        FuelRailM.AddItem(New UIMenuItem("Stage 3"))
        FuelRailM.ScaleWithSafezone = False
        FuelRailM.CurrentSelection = 0
        FuelRailM.ControlDisablingEnabled = True
        ' Stages 1 to 3 cost 100, 120 and 160, the lowest prices of the stage menus.
        FlywheelM.AddItem(New UIMenuItem("Stage 1"))
        FlywheelM.AddItem(New UIMenuItem("Stage 2"))
        FlywheelM.AddItem(New UIMenuItem("Stage 3"))
        FlywheelM.ScaleWithSafezone = False
        FlywheelM.CurrentSelection = 0
        FlywheelM.ControlDisablingEnabled = True
        ' Indexes 0 to 3 are relabelled on every pass while menu 7 is shown, so these texts are
        ' only starting labels. Index 4 is the row that opens the ECU page.
        EInfoM.AddItem(New UIMenuItem("Engine tuning stage"))
        EInfoM.AddItem(New UIMenuItem("Turbo"))
        EInfoM.AddItem(New UIMenuItem("Antifreeze level"))
        EInfoM.AddItem(New UIMenuItem("Engine health"))
        EInfoM.AddItem(New UIMenuItem("ECU"))
        EInfoM.ScaleWithSafezone = False
        EInfoM.CurrentSelection = 0
        EInfoM.ControlDisablingEnabled = True
        ' All five texts are replaced on every pass while menu 8 is shown. MainStore writes them
        ' by position 0 to 4, so the count and order have to stay.
        ECU.AddItem(New UIMenuItem("Engine temperature"))
        ECU.AddItem(New UIMenuItem("RPM"))
        ECU.AddItem(New UIMenuItem("Accelerator"))
        ECU.AddItem(New UIMenuItem("Engine power multiplier"))
        ' The ECU page gets only its rows here. The safe-zone, cursor and control settings applied
        ' to the other menus are not set for it.
        ECU.AddItem(New UIMenuItem("Engine torque multiplier"))
        ' Row 0 opens brakes (4). Row 1 opens menu 5, the same page that the root menu's Body row
        ' opens.
        SuspensionM.AddItem(New UIMenuItem("Brakes"))
        SuspensionM.AddItem(New UIMenuItem("Shocks & springs"))
        SuspensionM.ScaleWithSafezone = False
        SuspensionM.CurrentSelection = 0
        SuspensionM.ControlDisablingEnabled = True
        ' Row 0 opens the brake info page and row 1 pays for new brakes. MainStore branches on
        ' these two positions.
        BrakesM.AddItem(New UIMenuItem("Info"))
        BrakesM.AddItem(New UIMenuItem("Fix brakes"))
        BrakesM.ScaleWithSafezone = False
        BrakesM.CurrentSelection = 0
        BrakesM.ControlDisablingEnabled = True
        ' These labels are rewritten on every pass of menu 6. Building them here reads Suspension
        ' and Main.CurVeh, which must already be set.
        BInfoM.AddItem(New UIMenuItem("Brakes health - " + Suspension.BrakeHealth.ToString))
        ' The temperature is printed here without rounding. MainStore later rounds it to one
        ' decimal when it rewrites the label.
        BInfoM.AddItem(New UIMenuItem("Brakes temperature (%) - " + Suspension.BrakeTemp.ToString))
        ' GetMod gives -1 when no brake mod is fitted, so this first label can read "Installed mod
        ' - -1". It keeps that text until menu 6 is shown and replaces it with a name.
        BInfoM.AddItem(New UIMenuItem("Installed mod - " + Main.CurVeh.GetMod(VehicleMod.Brakes).ToString))
        BInfoM.ScaleWithSafezone = False
        BInfoM.CurrentSelection = 0
        BInfoM.ControlDisablingEnabled = True
        ' Each position matches the Engine.Battery value set on purchase (0 to 3), and the label
        ' matches the Ah figure stored in Engine.BatteryA.
        BatteryM.AddItem(New UIMenuItem("55Ah"))
        BatteryM.AddItem(New UIMenuItem("70Ah"))
        BatteryM.AddItem(New UIMenuItem("90Ah"))
        BatteryM.AddItem(New UIMenuItem("110Ah"))
        BatteryM.ScaleWithSafezone = False
        BatteryM.CurrentSelection = 0
        BatteryM.ControlDisablingEnabled = True
        ' The pool is local and is processed once here. After this, drawing and input go through
        ' MainStore, which calls Draw and HasControlJustBeenPressed on each menu itself.
        Dim _menuPool As New MenuPool()
        ' Only the root, tires and engine menus join the pool. The other thirteen are never given
        ' to it.
        _menuPool.Add(MainM)
        _menuPool.Add(TiresM)
        _menuPool.Add(EngineM)
        ' ProcessMenus runs once here rather than on every frame, so after this the pool does no
        ' drawing or input handling.
        _menuPool.ProcessMenus()
        ' RefreshIndex puts each menu's cursor and visible row window back at the start. Fourteen
        ' menus are refreshed here; IntercoolerM and BodyM are not.
        MainM.RefreshIndex()
        TiresM.RefreshIndex()
        EngineM.RefreshIndex()
        SuspensionM.RefreshIndex()
        BrakesM.RefreshIndex()
        BInfoM.RefreshIndex()
        EInfoM.RefreshIndex()
        ECU.RefreshIndex()
        BatteryM.RefreshIndex()
        CamshaftM.RefreshIndex()
        IntakeMainfM.RefreshIndex()
        ExhaustHM.RefreshIndex()
        FuelRailM.RefreshIndex()
        FlywheelM.RefreshIndex()
    End Sub
    ''' <summary>
    ''' Handles one pass of the store: it draws the menu matching CurrentMenu and acts on the
    ''' control just pressed. The checks are separate Ifs, not ElseIf. A block that moves to a
    ''' higher number lets the later block draw the new menu in the same call (engine 2 to info 7),
    ''' while a move to a lower number shows on the next call. Every Script.Wait below pauses this
    ''' whole script, so nothing is drawn meanwhile; a tire change holds the menu for 10 to 30
    ''' seconds.
    ''' </summary>
    Public Shared Sub MainStore()
        ' Closing the store sends the next opening back to the root. Only the block for 0 also
        ' checks StoreToggle, so this reset is what keeps the submenu blocks below from running
        ' while the store is closed.
        If Not Main.StoreToggle Then
            CurrentMenu = 0
            MainM.CurrentSelection = 0
        End If
        ' The StoreToggle test is still needed after the reset above. Without it, a closed store
        ' would leave CurrentMenu at 0 and this block would draw the root on every pass.
        If CurrentMenu = 0 And Main.StoreToggle Then 'Main store menu
            ' Draw is called on every pass, so MainStore must run every frame for the page to stay
            ' on screen. Visible is set again each time because leaving a page sets it false.
            MainM.Draw()
            MainM.Visible = True
            ' MainStore moves the selection itself, one step per press.
            If MainM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                MainM.CurrentSelection = MainM.CurrentSelection + 1
            ElseIf MainM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                MainM.CurrentSelection = MainM.CurrentSelection - 1
            ElseIf MainM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                ' The 100 ms pause comes before the choice is acted on. During it this script
                ' draws nothing, and every Select in MainStore starts with the same pause.
                Script.Wait(100)
                ' Row 0 sets menu 1. Because 1 is higher than 0, the tires block below draws it in
                ' this same call.
                If MainM.CurrentSelection = 0 Then
                    CurrentMenu = 1
                    MainM.Visible = False
                ElseIf MainM.CurrentSelection = 1 Then
                    CurrentMenu = 2
                    MainM.Visible = False
                ElseIf MainM.CurrentSelection = 2 Then
                    CurrentMenu = 3
                    MainM.Visible = False
                ElseIf MainM.CurrentSelection = 3 Then
                    CurrentMenu = 5
                    MainM.Visible = False
                End If
            End If
        End If
        ' Menu 1. Back returns to the root but leaves MainM's cursor on Tires, unlike Back from
        ' the engine menu.
        If CurrentMenu = 1 Then
            TiresM.Draw()
            TiresM.Visible = True
            If TiresM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 0
                TiresM.Visible = False
            ElseIf TiresM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                TiresM.CurrentSelection = TiresM.CurrentSelection + 1
            ElseIf TiresM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                TiresM.CurrentSelection = TiresM.CurrentSelection - 1
            ElseIf TiresM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' A repair sets each tire to 200; a new set in the branches below sets 255.
                If TiresM.CurrentSelection = 0 Then
                    ' The repair costs 100 and the test is <, so exactly 100 is enough. It does
                    ' not burst or fix wheels and has no wait. It only writes the four health
                    ' fields and takes the money.
                    If Game.Player.Money < 100 Then
                        UI.Notify("You have not enough money!")
                    Else
                        ' Main holds one health value per tire, and all four get the same number
                        ' here.
                        Main.Tire1Health = 200
                        Main.Tire2Health = 200
                        Main.Tire3Health = 200
                        Main.Tire4Health = 200
                        Game.Player.Money -= 100
                    End If
                ElseIf TiresM.CurrentSelection = 1 Then
                    ' In the tires menu money equal to the price is enough. The other shop menus
                    ' require money strictly above the price.
                    If Game.Player.Money < 500 Then
                        UI.Notify("You have not enough money!")
                    Else
                        ' The notice is sent before the long wait, so it is the only feedback the
                        ' player gets during the change.
                        UI.Notify("Changing tires...")
                        ' The car is stopped and its four tires are burst for the length of the
                        ' change. The same wheel indexes 0, 1, 4 and 5 are fixed afterwards.
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        ' Waits a random whole number of milliseconds from 10000 to 30000. Rnd()
                        ' is in [0, 1), so Floor(20001 * Rnd()) is 0 to 20000; Rnd() = 0.5 gives
                        ' 10000 + 10000 = 20000 ms. Money is taken and the tires fixed only after
                        ' this wait.
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' The new type is recorded in TiresScript together with the TiresChanged
                        ' flag. This happens after the wait and before the money is taken.
                        TiresScript.WheelsType = TiresScript.WheelsTypeStock
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 500
                        ' 255 is the health of a fresh set, above the 200 that a repair gives.
                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        ' Fixing the tires undoes the bursts made before the wait.
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Stock tires installed!")
                        ' Driving is given back only after the tires are fixed, reversing the
                        ' steps taken before the wait.
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 2 Then
                    ' Each tire branch below repeats the stock branch with its own price and wheel
                    ' type, and uses the same < test. For example, hard tires are refused at 999
                    ' and bought at exactly 1000.
                    If Game.Player.Money < 1000 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        ' This is the same random wait as in the stock branch: 10 to 30 seconds,
                        ' drawn fresh on each purchase.
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the hard type and raises the changed flag, as the stock branch
                        ' does with its own type.
                        TiresScript.WheelsType = TiresScript.WheelsTypeHard
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 1000

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Hard tires installed!")
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 3 Then
                    ' Medium costs 1500 and follows the same order of steps: stop, burst, wait,
                    ' record, charge, fix, restore.
                    If Game.Player.Money < 1500 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the medium type before charging 1500.
                        TiresScript.WheelsType = TiresScript.WheelsTypeMedium
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 1500

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Medium tires installed!")
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 4 Then
                    ' Soft costs 3000, the highest price after drift.
                    If Game.Player.Money < 3000 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the soft type before charging 3000.
                        TiresScript.WheelsType = TiresScript.WheelsTypeSoft
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 3000

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Soft tires installed!")
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 5 Then
                    ' Dirt costs 1250, so it falls between hard and medium in price even though it
                    ' comes later in the list.
                    If Game.Player.Money < 1250 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the dirt type before charging 1250.
                        TiresScript.WheelsType = TiresScript.WheelsTypeDirt
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 1250

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Dirt tires installed!")
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 6 Then
                    ' Muscle costs 800, the cheapest new set in this menu.
                    If Game.Player.Money < 800 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.IsDriveable = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the muscle type before charging 800.
                        TiresScript.WheelsType = TiresScript.WheelsTypeMuscle
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 800

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Muscle tires installed!")
                        Main.CurVeh.IsDriveable = True
                        Main.CurVeh.EngineRunning = True
                    End If
                ElseIf TiresM.CurrentSelection = 7 Then
                    ' Drift costs 5000, the highest price in this menu. At 4999 the notice is
                    ' shown and nothing on the car changes.
                    If Game.Player.Money < 5000 Then
                        UI.Notify("You have not enough money!")
                    Else
                        UI.Notify("Changing tires...")
                        Main.CurVeh.EngineRunning = False
                        Main.CurVeh.BurstTire(0)
                        Main.CurVeh.BurstTire(1)
                        Main.CurVeh.BurstTire(4)
                        Main.CurVeh.BurstTire(5)
                        Script.Wait(CInt(System.Math.Floor(20001 * Rnd())) + 10000)
                        ' Records the drift type before charging 5000.
                        TiresScript.WheelsType = TiresScript.WheelsTypeDrift
                        TiresScript.TiresChanged = True
                        Game.Player.Money -= 5000

                        Main.Tire1Health = 255
                        Main.Tire2Health = 255
                        Main.Tire3Health = 255
                        Main.Tire4Health = 255
                        Main.CurVeh.FixTire(0)
                        Main.CurVeh.FixTire(1)
                        Main.CurVeh.FixTire(4)
                        Main.CurVeh.FixTire(5)
                        UI.Notify("Drift tires installed!")
                        Main.CurVeh.EngineRunning = True
                    End If
                End If
            End If
        End If
        ' Menu 2. Its rows either act at once (rows 1 and 2) or set CurrentMenu and hide this
        ' page.
        If CurrentMenu = 2 Then 'Engine stuff
            EngineM.Draw()
            EngineM.Visible = True
            ' Back from the engine menu also puts the main menu cursor at the top.
            If EngineM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 0
                MainM.CurrentSelection = 0
                EngineM.Visible = False
            ElseIf EngineM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                EngineM.CurrentSelection = EngineM.CurrentSelection + 1
            ElseIf EngineM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                EngineM.CurrentSelection = EngineM.CurrentSelection - 1
            ElseIf EngineM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Info is menu 7, which is higher than 2, so the info block later in this same
                ' call draws it at once.
                If EngineM.CurrentSelection = 0 Then
                    CurrentMenu = 7
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 1 Then
                    ' Only the broken flag is checked, so a car without a turbo and a car with a
                    ' working turbo get the same message.
                    If Engine.BrokenTurbo = True And Game.Player.Money > 3000 Then
                        ' The repair consists of switching the turbo toggle mod on. It costs 3000
                        ' and needs money strictly above that. Engine.BrokenTurbo is not written
                        ' here.
                        Main.CurVeh.ToggleMod(VehicleToggleMod.Turbo, True)
                        Game.Player.Money -= 3000
                    ElseIf Engine.BrokenTurbo = True Then
                        UI.Notify("You have not enough money")
                    Else
                        UI.Notify("Your turbo is OK or not installed")
                    End If
                ElseIf EngineM.CurrentSelection = 2 Then
                    ' The charge is the health the repair gives back, taken before it is restored.
                    If Game.Player.Character.LastVehicle.EngineHealth < 1000 Then
                        ' For example, MaxHealth 1000 and EngineHealth 640 take 360 from the
                        ' player, and engine health is then set to 1000. When the checked health
                        ' is already 1000, nothing happens and nothing is charged.
                        Game.Player.Money = Game.Player.Money - (Main.CurVeh.MaxHealth - Main.CurVeh.EngineHealth)
                        Main.CurVeh.EngineHealth = 1000
                        UI.Notify("Engine is fixed!")
                    End If
                ElseIf EngineM.CurrentSelection = 3 Then
                    ' Rows 3 to 9 all lead to part pages numbered above 2, so each new page draws
                    ' in this same call.
                    CurrentMenu = 9
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 4 Then
                    CurrentMenu = 10
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 5 Then
                    CurrentMenu = 11
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 6 Then
                    CurrentMenu = 12
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 7 Then
                    CurrentMenu = 13
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 8 Then
                    CurrentMenu = 14
                    EngineM.Visible = False
                ElseIf EngineM.CurrentSelection = 9 Then
                    CurrentMenu = 15
                    EngineM.Visible = False
                End If
            End If
        End If
        ' Menu 3. Back goes to the root without moving MainM's cursor, which stays on Suspension.
        If CurrentMenu = 3 Then 'Suspension
            SuspensionM.Draw()
            SuspensionM.Visible = True
            If SuspensionM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 0
                SuspensionM.Visible = False
            ElseIf SuspensionM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                SuspensionM.CurrentSelection = SuspensionM.CurrentSelection + 1
            ElseIf SuspensionM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                SuspensionM.CurrentSelection = SuspensionM.CurrentSelection - 1
            ElseIf SuspensionM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                If SuspensionM.CurrentSelection = 0 Then
                    ' Brakes is menu 4, higher than 3, so it draws in this call.
                    CurrentMenu = 4
                    SuspensionM.Visible = False
                ElseIf SuspensionM.CurrentSelection = 1 Then
                    ' Menu 5 can be reached from here as well as from the root. Its Back always
                    ' goes to the root, not to suspension.
                    CurrentMenu = 5
                    SuspensionM.Visible = False
                End If
            End If
        End If
        ' Menu 4. Back goes to suspension (3). Since 3 is lower than 4, the suspension page
        ' appears on the next call.
        If CurrentMenu = 4 Then 'Brakes
            BrakesM.Draw()
            BrakesM.Visible = True
            If BrakesM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 3
                BrakesM.Visible = False
            ElseIf BrakesM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                BrakesM.CurrentSelection = BrakesM.CurrentSelection + 1
            ElseIf BrakesM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                BrakesM.CurrentSelection = BrakesM.CurrentSelection - 1
            ElseIf BrakesM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Index 0 opens brake info (6); index 1 buys a replacement.
                If BrakesM.CurrentSelection = 0 Then
                    ' Brake info is menu 6, higher than 4, so it draws in this call.
                    CurrentMenu = 6
                    BrakesM.Visible = False
                ElseIf BrakesM.CurrentSelection = 1 Then
                    ' Money must be above 150; at exactly 150 the replacement is refused.
                    If Game.Player.Money > 150 Then
                        UI.Notify("Brakes replacing...")
                        ' Pauses this script for 10 seconds, then sets the brakes to full health
                        ' and a low temperature before charging.
                        Script.Wait(10000)
                        ' After a replacement the info page reads "Brakes health - 1000" and
                        ' "Brakes temperature (%) - 5".
                        Suspension.BrakeHealth = 1000
                        Suspension.BrakeTemp = 5
                        Game.Player.Money -= 150
                    Else
                        ' This notice is shown when money is 150 or less. Nothing is changed and
                        ' there is no wait.
                        UI.Notify("You got no $150 for it")
                    End If
                End If
            End If
        End If
        ' Menu 5. It has no rows, so moving the cursor and pressing Select only lead to the notice
        ' below.
        If CurrentMenu = 5 Then 'Body
            BodyM.Draw()
            BodyM.Visible = True
            If BodyM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                ' Back goes to the root whether menu 5 was entered from the root or from
                ' suspension.
                CurrentMenu = 0
            ElseIf BodyM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                BodyM.CurrentSelection = BodyM.CurrentSelection + 1
            ElseIf BodyM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                BodyM.CurrentSelection = BodyM.CurrentSelection - 1
            ElseIf BodyM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' The 100 ms pause comes before the notice, as in every other Select branch.
                UI.Notify("No menu yet...")
            End If
        End If
        ' Menu 6. Draw runs before the labels are rewritten, so each frame shows the values
        ' written on the previous pass. The first frame after opening shows the texts from
        ' MenuStart or from the last visit.
        If CurrentMenu = 6 Then 'Brake info
            BInfoM.Draw()
            BInfoM.Visible = True
            ' Health is rounded to a whole number and temperature to one decimal. Math.Round
            ' rounds halves to even, so 2.5 shows 2, and 73.46 shows 73.5.
            BInfoM.MenuItems(0).Text = "Brakes health - " + System.Math.Round(Suspension.BrakeHealth).ToString()
            BInfoM.MenuItems(1).Text = "Brakes temperature (%) - " + System.Math.Round(Suspension.BrakeTemp, 1).ToString()
            ' -1 means no brake mod. Any level above 2 keeps the text from the previous pass.
            Select Case Main.CurVeh.GetMod(VehicleMod.Brakes)
                Case -1
                    ' Mod level -1 (no brake mod) gets its own label instead of a number.
                    BInfoM.MenuItems(2).Text = "Stock brakes"
                Case 0
                    BInfoM.MenuItems(2).Text = "Street brakes"
                Case 1
                    BInfoM.MenuItems(2).Text = "Per-pro brakes"
                Case 2
                    BInfoM.MenuItems(2).Text = "Racing brakes"
            End Select
            ' This page reacts only to Back; its rows are read-only.
            If BInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                ' Back returns to brakes (4). Because 4 is lower than 6, that page draws on the
                ' next call.
                CurrentMenu = 4
                BInfoM.Visible = False
                ' Returning from brake info puts the brakes cursor back on Info.
                BrakesM.CurrentSelection = 0
            End If
        End If

        ' Menu 7. As on menu 6, Draw comes first and the labels below are rewritten after it, so
        ' they appear one frame late.
        If CurrentMenu = 7 Then 'Engine info
            EInfoM.Draw()
            EInfoM.Visible = True
            ' Back returns to the engine page (2), which draws on the next call.
            If EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                EInfoM.Visible = False
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                EInfoM.CurrentSelection = EInfoM.CurrentSelection + 1
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                EInfoM.CurrentSelection = EInfoM.CurrentSelection - 1
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Only index 4 leads anywhere; the other rows are display-only.
                Select Case EInfoM.CurrentSelection
                    Case 4
                        ' The ECU page is menu 8, higher than 7, so it draws later in this same
                        ' call.
                        CurrentMenu = 8
                        EInfoM.Visible = False
                End Select
            End If
            ' Levels above 3 keep whatever text was there before.
            Select Case Main.CurVeh.GetMod(VehicleMod.Engine)
                Case -1
                    EInfoM.MenuItems(0).Text = "Stock engine block"
                Case 0
                    EInfoM.MenuItems(0).Text = "Trimmed engine block"
                Case 1
                    EInfoM.MenuItems(0).Text = "Hard trimmed block"
                Case 2
                    EInfoM.MenuItems(0).Text = "Hard trimmed block and light-weight pistons/crankshaft"
                Case 3
                    EInfoM.MenuItems(0).Text = "Racing engine block"
            End Select
            ' The label follows the toggle mod on each pass, so a turbo repaired from the engine
            ' page shows as installed here.
            Select Case Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo)
                Case False
                    EInfoM.MenuItems(1).Text = "No turbo/compressor"
                Case True
                    EInfoM.MenuItems(1).Text = "Turbo/compressor installed"
            End Select
            ' AntiFreeze is a fraction, so 0.456 shows 46.
            EInfoM.MenuItems(2).Text = "Antifreeze level (%) - " + System.Math.Round(Engine.AntiFreeze * 100).ToString()
            ' Engine health is shown unscaled and rounded to a whole number, so 812.6 shows as
            ' 813.
            EInfoM.MenuItems(3).Text = "Engine health - " + System.Math.Round(Main.CurVeh.EngineHealth).ToString()
        End If
        ' Menu 8. It is entered only from engine info.
        If CurrentMenu = 8 Then 'Engine ECU
            ECU.Draw()
            ECU.Visible = True
            ' The handbrake is set on every pass while the ECU page is open and is released on
            ' Back.
            Main.CurVeh.HandbrakeOn = True
            If EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                ' Back returns to engine info (7). Because 7 is lower than 8, that page draws on
                ' the next call.
                CurrentMenu = 7
                ECU.Visible = False
                Main.CurVeh.HandbrakeOn = False
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                ECU.CurrentSelection = ECU.CurrentSelection + 1
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                ECU.CurrentSelection = ECU.CurrentSelection - 1
            ElseIf EInfoM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                ' Select here only pauses for 100 ms; no ECU row has an action.
                Script.Wait(100)

            End If
            ' The shown power and torque are the Engine multipliers plus bonuses for the engine
            ' mod level and the turbo. With EngPower 1.0, engine mod 2 (+0.06) and turbo on
            ' (+0.1), the line reads 116. Mod levels -1 and 0 add nothing.
            Dim _engPower As Single = Engine.EngPower
            Dim _engTorque As Single = Engine.EngTorque
            Select Case Main.CurVeh.GetMod(VehicleMod.Engine)
                ' The engine mod level adds the same bonus to both values: level 1 adds 0.04,
                ' level 2 adds 0.06, level 3 adds 0.07 and level 4 adds 0.08. Any other level adds
                ' nothing.
                Case 1
                    _engPower += 0.04
                    _engTorque += 0.04
                Case 2
                    _engPower += 0.06
                    _engTorque += 0.06
                Case 3
                    _engPower += 0.07
                    _engTorque += 0.07
                Case 4
                    _engPower += 0.08
                    _engTorque += 0.08
            End Select
            If Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) = True Then
                _engPower += 0.1
                ' The turbo adds more to power than to torque.
                _engTorque += 0.07
            End If
            ' The temperature is rounded to one decimal, so 92.347 shows as 92.3.
            ECU.MenuItems(0).Text = "Engine temperature (deg C) - " + System.Math.Round(Engine.EngTemp, 1).ToString
            ' CurrentRPM and Acceleration are multiplied by 100 so they read as percentages.
            ECU.MenuItems(1).Text = "RPM (%) - " + System.Math.Round(Main.CurVeh.CurrentRPM * 100).ToString()
            ECU.MenuItems(2).Text = "Accelerator paddle (%) - " + System.Math.Round(Main.CurVeh.Acceleration * 100).ToString()
            ' The value is scaled by 100 and then rounded to two decimals. For example, EngPower
            ' 1.05 with engine mod 3 and the turbo on gives 1.22, shown as 122. The rounding also
            ' hides the small remainders that Single arithmetic can leave.
            ECU.MenuItems(3).Text = "Engine power (% from stock) - " + System.Math.Round(_engPower * 100, 2).ToString()
            ' For the same car, torque is 1.05 + 0.07 + 0.07 = 1.19, shown as 119.
            ECU.MenuItems(4).Text = "Engine torque (% from stock) - " + System.Math.Round(_engTorque * 100, 2).ToString()
        End If
        ' Menu 9. Stages 1 to 3 cost 300, 500 and 800. Back returns to the engine page without
        ' moving its cursor, so it stays on Intercooler.
        If CurrentMenu = 9 Then 'Intercooler
            IntercoolerM.Draw()
            IntercoolerM.Visible = True
            If IntercoolerM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                IntercoolerM.Visible = False
            ElseIf IntercoolerM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                IntercoolerM.CurrentSelection = IntercoolerM.CurrentSelection + 1
            ElseIf IntercoolerM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                IntercoolerM.CurrentSelection = IntercoolerM.CurrentSelection - 1
            ElseIf IntercoolerM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Each purchase overwrites Engine.Intercooler. For example, buying stage 1 after
                ' stage 3 sets the value back to 1 and still charges 300.
                Select Case IntercoolerM.CurrentSelection
                    Case 0
                        ' Money must be strictly above the price and the turbo must be on.
                        If Game.Player.Money > 300 And Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) Then
                            Game.Player.Money -= 300
                            ' Money is taken first. The car is then held undriveable for half a
                            ' second while the stage is recorded, and driving is re-enabled
                            ' afterwards.
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            ' The half-second wait pauses the whole script, so no menu is drawn
                            ' during it.
                            Script.Wait(500)
                            ' The stored stage is the menu index plus one.
                            Engine.Intercooler = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            ' One message covers both failures: money at or below the price, or no
                            ' turbo fitted.
                            UI.Notify("You have not enough money or turbo is not installed")
                        End If
                    Case 1
                        ' Stage 2 costs 500. At money 500 it is refused; at 501 it is bought and
                        ' leaves 1.
                        If Game.Player.Money > 500 And Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) Then
                            Game.Player.Money -= 500
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Intercooler = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money or turbo is not installed")
                        End If
                    Case 2
                        ' Stage 3 costs 800 and sets Engine.Intercooler to 3.
                        If Game.Player.Money > 800 And Main.CurVeh.IsToggleModOn(VehicleToggleMod.Turbo) Then
                            Game.Player.Money -= 800
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Intercooler = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money or turbo is not installed")
                        End If
                End Select
            End If
        End If
        ' Menu 10. Back returns to the engine page (2) and, unlike the other part pages, also puts
        ' that page's cursor at the top.
        If CurrentMenu = 10 Then 'Battery
            BatteryM.Draw()
            BatteryM.Visible = True
            If BatteryM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                ' Returning from batteries puts the engine menu cursor back at the top.
                EngineM.CurrentSelection = 0
                BatteryM.Visible = False
            ElseIf BatteryM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                BatteryM.CurrentSelection = BatteryM.CurrentSelection + 1
            ElseIf BatteryM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                BatteryM.CurrentSelection = BatteryM.CurrentSelection - 1
            ElseIf BatteryM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' For example, with Engine.Battery at 2 and plenty of money, choosing 90Ah is
                ' refused with the notice and nothing is charged. Choosing 55Ah instead charges 50
                ' and sets Battery to 0 and BatteryA to 55.
                Select Case BatteryM.CurrentSelection
                    Case 0
                        ' A battery can be bought only if it is not the one already installed.
                        If Game.Player.Money > 50 And Engine.Battery <> 0 Then
                            ' A battery purchase changes only the two Engine fields. Unlike the
                            ' other part shops, the car is not stopped and there is no wait.
                            Game.Player.Money -= 50
                            Engine.Battery = 0
                            Engine.BatteryA = 55
                        Else
                            UI.Notify("You have no $50 for it or this battery already installed")
                        End If
                    Case 1
                        ' The 70Ah battery costs 120 and needs money strictly above that.
                        If Game.Player.Money > 120 And Engine.Battery <> 1 Then
                            Game.Player.Money -= 120
                            Engine.Battery = 1
                            Engine.BatteryA = 70
                        Else
                            UI.Notify("You have no $120 for it or this battery already installed")
                        End If
                    Case 2
                        ' The 90Ah battery costs 180.
                        If Game.Player.Money > 180 And Engine.Battery <> 2 Then
                            Game.Player.Money -= 180
                            Engine.Battery = 2
                            Engine.BatteryA = 90
                        Else
                            UI.Notify("You have no $180 for it or this battery already installed")
                        End If
                    Case 3
                        ' The 110Ah battery costs 250, the highest battery price.
                        If Game.Player.Money > 250 And Engine.Battery <> 3 Then
                            Game.Player.Money -= 250
                            Engine.Battery = 3
                            Engine.BatteryA = 110
                        Else
                            UI.Notify("You have no $250 for it or this battery already installed")
                        End If
                End Select
            End If
        End If
        ' Menu 11. Back returns to the engine page (2) and leaves its cursor on Camshafts.
        If CurrentMenu = 11 Then 'Camshaft
            CamshaftM.Draw()
            CamshaftM.Visible = True
            If CamshaftM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                CamshaftM.Visible = False
            ElseIf CamshaftM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                CamshaftM.CurrentSelection = CamshaftM.CurrentSelection + 1
            ElseIf CamshaftM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                CamshaftM.CurrentSelection = CamshaftM.CurrentSelection - 1
            ElseIf CamshaftM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                Select Case CamshaftM.CurrentSelection
                    ' Every camshaft costs 300. Camshaft is set to 1 for power, 2 for torque and 3
                    ' for balanced, following item order.
                    Case 0
                        ' At money 300 the purchase is refused; at 301 it goes through and leaves
                        ' 1.
                        If Game.Player.Money > 300 Then
                            Game.Player.Money -= 300
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Camshaft = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 1
                        ' Choosing Torque after Power simply replaces Engine.Camshaft with 2 and
                        ' charges another 300.
                        If Game.Player.Money > 300 Then
                            Game.Player.Money -= 300
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Camshaft = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 2
                        ' Balanced stores 3, the last value in the row order.
                        If Game.Player.Money > 300 Then
                            Game.Player.Money -= 300
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Camshaft = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                End Select
            End If
        End If

        ' Menu 12. Stages 1 to 3 cost 400, 500 and 700. Back keeps the engine cursor on Intake
        ' mainfolds.
        If CurrentMenu = 12 Then 'Intake mainfold
            IntakeMainfM.Draw()
            IntakeMainfM.Visible = True
            If IntakeMainfM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                IntakeMainfM.Visible = False
            ElseIf IntakeMainfM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                IntakeMainfM.CurrentSelection = IntakeMainfM.CurrentSelection + 1
            ElseIf IntakeMainfM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                IntakeMainfM.CurrentSelection = IntakeMainfM.CurrentSelection - 1
            ElseIf IntakeMainfM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' This follows the intercooler pattern without the turbo requirement: money
                ' strictly above the price, and the stage equals the index plus one.
                Select Case IntakeMainfM.CurrentSelection
                    Case 0
                        ' At money 400 stage 1 is refused; at 401 it is bought and leaves 1.
                        If Game.Player.Money > 400 Then
                            Game.Player.Money -= 400
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.IntakeMainfold = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 1
                        If Game.Player.Money > 500 Then
                            Game.Player.Money -= 500
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.IntakeMainfold = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 2
                        ' At money 700 stage 3 is refused; at 701 it is bought.
                        If Game.Player.Money > 700 Then
                            Game.Player.Money -= 700
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.IntakeMainfold = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                End Select
            End If
        End If
        ' Menu 13. Stages 1 to 3 cost 180, 250 and 320, with the same stop, wait and re-enable
        ' steps as the other stage menus.
        If CurrentMenu = 13 Then 'Exhaust header
            ExhaustHM.Draw()
            ExhaustHM.Visible = True
            If ExhaustHM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                ExhaustHM.Visible = False
            ElseIf ExhaustHM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                ExhaustHM.CurrentSelection = ExhaustHM.CurrentSelection + 1
            ElseIf ExhaustHM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                ExhaustHM.CurrentSelection = ExhaustHM.CurrentSelection - 1
            ElseIf ExhaustHM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Same pattern: money strictly above the price, and ExhaustHeader equals the index
                ' plus one.
                Select Case ExhaustHM.CurrentSelection
                    Case 0
                        ' At money 180 stage 1 is refused; at 181 it is bought.
                        If Game.Player.Money > 180 Then
                            Game.Player.Money -= 180
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.ExhaustHeader = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 1
                        If Game.Player.Money > 250 Then
                            Game.Player.Money -= 250
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.ExhaustHeader = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 2
                        ' Stage 3 is refused at exactly 320, because the test is strictly greater.
                        If Game.Player.Money > 320 Then
                            Game.Player.Money -= 320
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.ExhaustHeader = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                End Select
            End If
        End If
        ' Menu 14. Stages 1 to 3 cost 200, 350 and 580. Back keeps the engine cursor on Fuel
        ' rails.
        If CurrentMenu = 14 Then 'Fuel rail
            FuelRailM.Draw()
            FuelRailM.Visible = True
            If FuelRailM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                FuelRailM.Visible = False
            ElseIf FuelRailM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                FuelRailM.CurrentSelection = FuelRailM.CurrentSelection + 1
            ElseIf FuelRailM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                FuelRailM.CurrentSelection = FuelRailM.CurrentSelection - 1
            ElseIf FuelRailM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Same pattern: money strictly above the price, and FuelRail equals the index plus
                ' one.
                Select Case FuelRailM.CurrentSelection
                    Case 0
                        ' At money 200 stage 1 is refused; at 201 it is bought and leaves 1.
                        If Game.Player.Money > 200 Then
                            Game.Player.Money -= 200
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.FuelRail = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 1
                        If Game.Player.Money > 350 Then
                            Game.Player.Money -= 350
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.FuelRail = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 2
                        ' Stage 3 costs 580, so money from 581 upward is enough.
                        If Game.Player.Money > 580 Then
                            Game.Player.Money -= 580
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.FuelRail = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                End Select
            End If
        End If
        ' Menu 15. Stages 1 to 3 cost 100, 120 and 160. Back returns to the engine page with its
        ' cursor left on Flywheels.
        If CurrentMenu = 15 Then 'Flywheel
            FlywheelM.Draw()
            FlywheelM.Visible = True
            If FlywheelM.HasControlJustBeenPressed(UIMenu.MenuControls.Back) Then
                CurrentMenu = 2
                FlywheelM.Visible = False
            ElseIf FlywheelM.HasControlJustBeenPressed(UIMenu.MenuControls.Down) Then
                FlywheelM.CurrentSelection = FlywheelM.CurrentSelection + 1
            ElseIf FlywheelM.HasControlJustBeenPressed(UIMenu.MenuControls.Up) Then
                FlywheelM.CurrentSelection = FlywheelM.CurrentSelection - 1
            ElseIf FlywheelM.HasControlJustBeenPressed(UIMenu.MenuControls.Select) Then
                Script.Wait(100)
                ' Same pattern: money strictly above the price, and Flywheel equals the index plus
                ' one.
                Select Case FlywheelM.CurrentSelection
                    Case 0
                        ' At money 100 stage 1 is refused, because the test is strictly greater;
                        ' at 101 it is bought and leaves 1.
                        If Game.Player.Money > 100 Then
                            Game.Player.Money -= 100
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Flywheel = 1
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 1
                        If Game.Player.Money > 120 Then
                            Game.Player.Money -= 120
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Flywheel = 2
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                    Case 2
                        ' Stage 3 costs 160 and sets Engine.Flywheel to 3, the highest value this
                        ' menu writes.
                        If Game.Player.Money > 160 Then
                            Game.Player.Money -= 160
                            Main.CurVeh.EngineRunning = False
                            Main.CurVeh.IsDriveable = False
                            Script.Wait(500)
                            Engine.Flywheel = 3
                            Main.CurVeh.IsDriveable = True
                        Else
                            UI.Notify("You have not enough money")
                        End If
                End Select
            End If
        End If
    End Sub
End Class
