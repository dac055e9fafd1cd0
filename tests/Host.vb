Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Runs the mod in the stand-in host, each run in a fresh process since the mod keeps its state in
''' Shared fields, and reads what it printed.
''' </summary>
Public Module Host
    Public Const AtStore As String = "vehicle 0x51D83328 Sports -362.61 -122.29 38.34"
    ''' <summary>The first tick stops the engine (the voltage is read before the battery's); accelerate restarts it.</summary>
    Public Const EngineStarted As String = "tick" & vbLf & "tap VehicleAccelerate" & vbLf & "tick"
    Public Const Down As String = "tap FrontendDown" & vbLf & "tick"
    Public Const Accept As String = "tap FrontendAccept" & vbLf & "tick 2"
    Public Const Back As String = "tap FrontendCancel" & vbLf & "tick 3"

    Private ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Run(ParamArray commands As String()) As String
        Return RunIn(Folder, commands)
    End Function

    ''' <summary>Runs with another Scripts\TiresHealth.ini beside the same textures.</summary>
    Public Function RunWithIni(ini As String, ParamArray commands As String()) As String
        Dim game As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        FileIO.FileSystem.CopyDirectory(IO.Path.Combine(Folder, "Scripts"), IO.Path.Combine(game, "Scripts"))
        IO.File.WriteAllText(IO.Path.Combine(game, "Scripts", "TiresHealth.ini"), ini)
        Try
            Return RunIn(game, commands)
        Finally
            IO.Directory.Delete(game, True)
        End Try
    End Function

    Private Function RunIn(game As String, commands As String()) As String
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(Folder, "ScriptHost.exe") & """ """ & IO.Path.Combine(Folder, "App.dll") & """") With {
            .WorkingDirectory = game, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using process As Process = Process.Start(info)
            process.StandardInput.Write(String.Join(vbLf, commands) & vbLf)
            process.StandardInput.Close()
            ' A run that hangs is stopped after two minutes with what it printed so far.
            Dim printed As Task(Of String) = process.StandardOutput.ReadToEndAsync()
            Dim errors As Task(Of String) = process.StandardError.ReadToEndAsync()
            If Not process.WaitForExit(120000) Then process.Kill()
            Dim output As String = printed.Result & errors.Result
            Assert.DoesNotContain("stopped", output)
            Assert.DoesNotContain("bad command", output)
            Return output
        End Using
    End Function

    Public Function Repeat(command As String, count As Integer) As String
        Return String.Join(vbLf, Enumerable.Repeat(command, count))
    End Function

    ''' <summary>The last value printed as "name: value".</summary>
    Public Function Reading(output As String, name As String) As String
        Return Captures(output, "(?m)^" & name & ": (.*)$").Last()
    End Function

    ''' <summary>The menus drawn on each screen printed, their titles and item lines.</summary>
    Public Function MenusShown(output As String) As String()
        Return Captures(output, "(?m)^(menu: .*\n(  .*\n)*)")
    End Function

    ''' <summary>The first group of each match, in order.</summary>
    Public Function Captures(output As String, pattern As String) As String()
        Return Regex.Matches(output, pattern).Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>What was printed after the last line that starts with the text.</summary>
    Public Function After(output As String, text As String) As String
        Return output.Substring(output.LastIndexOf(vbLf & text) + 1)
    End Function

    ''' <summary>What was printed before the last line that starts with the text.</summary>
    Public Function Before(output As String, text As String) As String
        Return output.Substring(0, output.LastIndexOf(vbLf & text) + 1)
    End Function

    Public Function Count(output As String, text As String) As Integer
        Return Regex.Matches(output, Regex.Escape(text)).Count
    End Function
End Module
