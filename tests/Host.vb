Imports Xunit

''' <summary>Runs the mod in the stand-in host, each run in a fresh process since the mod keeps its state in Shared fields.</summary>
Public Module Host
    Public Const AtStore As String = "vehicle 0x51D83328 Sports -362.61 -122.29 38.34"

    Public Function Run(ParamArray commands As String()) As String
        Dim info As New ProcessStartInfo("mono", "ScriptHost.exe App.dll") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using host As Process = Process.Start(info)
            host.StandardInput.Write(String.Join(vbLf, commands) & vbLf)
            host.StandardInput.Close()
            Dim output As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            Assert.DoesNotContain("stopped", output)
            Return output
        End Using
    End Function
End Module
