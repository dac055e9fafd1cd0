' Stand-in for the NativeUI menu library: only what the mod calls. A menu draws while Visible,
' and its controls are the game's frontend controls.
Imports GTA

Namespace NativeUI
    Public Class UIMenuItem
        Public Property Text As String

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class UIMenu
        Public Enum MenuControls
            Up
            Down
            [Select]
            Back
        End Enum

        Private ReadOnly Title As String
        Private ReadOnly Subtitle As String
        Private Selection As Integer
        Public ReadOnly Property MenuItems As New List(Of UIMenuItem)
        Public Property Visible As Boolean
        Public Property ScaleWithSafezone As Boolean
        ''' <summary>
        ''' Only stored; NativeUI uses it to disable game controls while a menu shows.
        ''' </summary>
        Public Property ControlDisablingEnabled As Boolean

        Public Sub New(title As String, subtitle As String)
            Me.Title = title
            Me.Subtitle = subtitle
        End Sub

        ''' <summary>Wraps round the items, past the last back to the first.</summary>
        Public Property CurrentSelection As Integer
            Get
                If MenuItems.Count = 0 Then Return 0
                Return ((Selection Mod MenuItems.Count) + MenuItems.Count) Mod MenuItems.Count
            End Get
            Set(value As Integer)
                Selection = value
            End Set
        End Property

        Public Sub AddItem(item As UIMenuItem)
            MenuItems.Add(item)
        End Sub

        Public Sub RefreshIndex()
            Selection = 0
        End Sub

        Public Sub Draw()
            If Not Visible Then Return
            UI.Drawn.Add("menu: " & Title & " - " & Subtitle)
            For i As Integer = 0 To MenuItems.Count - 1
                UI.Drawn.Add(If(i = CurrentSelection, "  > ", "    ") & MenuItems(i).Text)
            Next
        End Sub

        Public Function HasControlJustBeenPressed(menuControl As MenuControls) As Boolean
            Dim frontend() As GTA.Control = {GTA.Control.FrontendUp, GTA.Control.FrontendDown, GTA.Control.FrontendAccept, GTA.Control.FrontendCancel}
            Return Game.IsControlJustPressed(0, frontend(menuControl))
        End Function
    End Class

    Public Class MenuPool
        Private ReadOnly Menus As New List(Of UIMenu)

        Public Sub Add(menu As UIMenu)
            Menus.Add(menu)
        End Sub

        ''' <summary>
        ''' Only draws the menus; NativeUI's ProcessMenus also reads the controls and moves the
        ''' selection, which this stub never does.
        ''' </summary>
        Public Sub ProcessMenus()
            For Each menu As UIMenu In Menus
                menu.Draw()
            Next
        End Sub
    End Class
End Namespace
