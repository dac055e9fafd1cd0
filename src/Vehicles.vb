Imports System.IO
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports NativeUI
Imports NativeUI.UIMenu
Imports NativeUI.UIMenuItem

Public Class Vehicles

    ''' <summary>
    ''' Returns the text after InputPar in the [InputGrp] section of CarsDB.ini. Returns Nothing
    ''' when that section or the parameter in it is not found.
    ''' </summary>
    Public Shared Function StatsINI(InputGrp As String, InputPar As Object)
        Dim Result As Object
        Dim StatsRead As New StreamReader(".\Scripts\CarsDB.ini", System.Text.Encoding.UTF8)
        Dim Rec As String
        Dim StatName As String = "NULL"
        Dim Stats As New Hashtable

        Do
            Rec = StatsRead.ReadLine
            If Len(Rec) > 1 Then
                ' Drops the first and last character, so "[Sultan]" compares as "Sultan".
                Rec = Mid(Rec, 2, Len(Rec) - 2)
            End If
        Loop Until Rec = InputGrp Or StatsRead.EndOfStream

        If StatsRead.EndOfStream = True Then
            UI.ShowSubtitle("Group " & InputGrp & " not found in .ini")
            Main.CurVeh.MaxSpeed = 42
            Main.CurVeh.HighGear = 5
            StatsRead.Close()
            Return Nothing
        End If

        ' The search stops at the next group header or the end of the file, and then the result is
        ' Nothing.
        Do
            StatName = StatsRead.ReadLine
        Loop Until InputPar = Left(StatName, Len(InputPar)) Or Left(StatName, 1) = "[" Or StatsRead.EndOfStream

        ' Skips the name and one separator character, so "MaxSpeed=55" gives "55".
        Result = If(InputPar = Left(StatName, Len(InputPar)), Mid(StatName, Len(InputPar) + 2), Nothing)
        StatsRead.Close()
        Return Result

    End Function

    Public Shared Params As SortedList

    Public Shared MaxSpeed As Single
    Public Shared HP As Single
End Class
