Imports System.IO

''' <summary>Connect.exe started as a program of its own, with settings of its own.</summary>
Public Class ProcessTests
    ''' <summary>Runs Connect.exe until it ends by itself and answers what it wrote.</summary>
    Private Shared Function Run(sConfig As String, sArguments As String) As String
        ' Starts Connect.exe under mono as a process of its own, with XDG_CONFIG_HOME pointing at
        ' a new temporary folder, so the settings are read and written under "Go Communicator"
        ' there rather than the fixture's. Run waits up to 60 seconds, kills the program if it
        ' hasn't ended, requires exit code 0, and answers all that it wrote to standard output.
        ' These tests belong to no collection, so they don't start the shared fixture.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Connect.exe") & """ " & sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        oStart.EnvironmentVariables("XDG_CONFIG_HOME") = sConfig
        Using oProcess As Process = Process.Start(oStart)
            ' Output is read asynchronously before the wait, so a full output pipe can't block the
            ' program before it exits.
            Dim sOutput As Threading.Tasks.Task(Of String) = oProcess.StandardOutput.ReadToEndAsync()
            If Not oProcess.WaitForExit(60000) Then oProcess.Kill()
            Assert.Equal(0, oProcess.ExitCode)
            Return sOutput.Result
        End Using
    End Function

    Private Shared Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' The "Go Communicator" folder is created empty, so the program starts with no settings
        ' file.
        Directory.CreateDirectory(Path.Combine(sFolder, "Go Communicator"))
        Return sFolder
    End Function

    <Fact>
    Public Sub SilentFirstStartSavesTheSettingsWithoutADialog()
        Dim sConfig As String = NewFolder()
        ' -silent saves the first-run configuration without showing its dialog and logs
        ' "(silent)".
        Dim sOutput As String = Run(sConfig, "-nosplash -silent -id=P1")
        Assert.Contains("Configuration: Configuration (silent)", sOutput)
        Dim sSettings As String = File.ReadAllText(Path.Combine(sConfig, "Go Communicator", "Settings.xml"))
        Assert.Contains("<DeviceMode>User</DeviceMode>", sSettings)
        Assert.Contains("<Devices>", sSettings)
    End Sub

    <Fact>
    Public Sub WithoutItsHostASecondStartQuitsByKeepAliveAndOpensNoConfiguration()
        Dim sConfig As String = NewFolder()
        ' A settings file that already lists a device makes this no first start, so no
        ' configuration opens; with no host, the keep-alive ends the program, which quits the UI
        ' and unloads the device.
        File.WriteAllText(Path.Combine(sConfig, "Go Communicator", "Settings.xml"), "<Settings><Machine><Devices><Device>Local</Device></Devices></Machine></Settings>")
        Dim sOutput As String = Run(sConfig, "-nosplash -id=P2")
        Assert.DoesNotContain("Configuration:", sOutput)
        Assert.Contains(">::KeepAlive-Exit", sOutput)
        Assert.Contains("UCClientUI.Quit", sOutput)
        Assert.Contains("Device.Unload()", sOutput)
    End Sub
End Class
