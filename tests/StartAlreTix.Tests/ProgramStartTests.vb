Imports System.Diagnostics

''' <summary>
''' Starts the built "Start AlreTix.exe" as the start command does (through a copy of Mono named
''' "Start AlreTix", so the process carries the program's name) on the test display.
''' </summary>
Public Class ProgramStartTests

    ''' <summary>
    ''' Runs the built exe through a copy of mono-sgen named "Start AlreTix", so the process carries
    ''' that name. The exe path is quoted because it contains a space. HOME points at TheHome so the
    ''' program's per-user files land there. The caller owns the returned process and must end it.
    ''' </summary>
    Friend Shared Function StartProgram(ByVal TheHome As String) As Process
        Dim TheFolder = AppDomain.CurrentDomain.BaseDirectory
        Dim TheHost = Path.Combine(TheFolder, "Start AlreTix")
        ' The copy is made only once per output folder, and later calls reuse it.
        If Not File.Exists(TheHost) Then
            File.Copy("/usr/bin/mono-sgen", TheHost)
            ' chmod is awaited, so the execute bit is set before Process.Start runs the copy.
            Process.Start("chmod", "+x """ & TheHost & """").WaitForExit()
        End If
        ' UseShellExecute must be False for EnvironmentVariables to take effect.
        Dim TheInfo As New ProcessStartInfo(TheHost, """" & Path.Combine(TheFolder, "Start AlreTix.exe") & """") With {.UseShellExecute = False}
        TheInfo.EnvironmentVariables("HOME") = TheHome
        Return Process.Start(TheInfo)
    End Function

    ''' <summary>
    ''' Polls the X window tree every 500 ms for up to 60 s, matching the title in quotes as
    ''' xwininfo prints window names. Returns False at once if the program exits first.
    ''' </summary>
    Private Shared Function WindowShown(ByVal TheTitle As String, ByVal TheProgram As Process) As Boolean
        Dim TheEnd = Date.Now.AddSeconds(60)
        While Date.Now < TheEnd AndAlso Not TheProgram.HasExited
            Using TheTree = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                If TheTree.StandardOutput.ReadToEnd().Contains("""" & TheTitle & """") Then Return True
            End Using
            Threading.Thread.Sleep(500)
        End While
        Return False
    End Function

    <Fact>
    Public Sub TheStartWindowOpens()
        Dim TheStation As New Workstation(False)
        Using TheProgram = StartProgram(TheStation.Root)
            Try
                Assert.True(WindowShown("AlreTix Start", TheProgram), "no window ""AlreTix Start"" on the display")
            Finally
                ' Killed in Finally, so a failed assertion leaves no program window on the display
                ' for the next test.
                If Not TheProgram.HasExited Then TheProgram.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ASecondStartEndsTheFirst()
        Dim TheStation As New Workstation(False)
        Using TheFirst = StartProgram(TheStation.Root)
            Assert.True(WindowShown("AlreTix Start", TheFirst))
            Using TheSecond = StartProgram(TheStation.Root)
                Try
                    ' The first process must end within 30 s of the second start while the second
                    ' keeps running. This shows the second start ends the first rather than
                    ' itself.
                    Assert.True(TheFirst.WaitForExit(30000), "the first start still runs")
                    Assert.False(TheSecond.HasExited)
                Finally
                    ' Only the second process is killed here; when the assertion above passed, the
                    ' first has already exited.
                    If Not TheSecond.HasExited Then TheSecond.Kill()
                End Try
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ShowTracePWritesAFilePerPosition()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        ' The test's expectation is that ShowTraceP set to "J" makes the program write one file
        ' per position into the trace folder.
        SaveSetting("JUMASXP", "PfadDefinition", "ShowTraceP", "J")
        ' No previous version to uninstall (FormDeinstall would wait for its user).
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall", False)
        ' The start command, from a checkout without the folder that stands in for C:\tmp.
        Dim TheCheckout = StandInServers.Checkout()
        ' On Unix "C:" is an ordinary folder name inside the checkout. Deleting it first means the
        ' files counted below come from this run only.
        Dim TheTrace = Path.Combine(TheCheckout, "C:", "tmp")
        If Directory.Exists(TheTrace) Then Directory.Delete(TheTrace, True)
        Using TheProgram = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(TheCheckout, ".ci", "start.sh") & """") With {.UseShellExecute = False})
            Try
                ' The start command gets up to 180 s to run and exit on its own.
                Assert.True(TheProgram.WaitForExit(180000), "the program still runs")
            Finally
                If Not TheProgram.HasExited Then TheProgram.Kill()
            End Try
        End Using
        ' A missing folder yields an empty list, so the assertion reports what was missing. Each
        ' file name is cut to its first 12 characters, such as "Position 001", and the names are
        ' sorted.
        Dim ThePositions = If(Directory.Exists(TheTrace), Directory.GetFiles(TheTrace), {}).Select(Function(f) Path.GetFileName(f).Substring(0, 12)).OrderBy(Function(n) n).ToArray
        Assert.Equal({"Position 001", "Position 002", "Position 003", "Position 004", "Position 005", "Position 006", "Position 007", "Position 017", "Position 018", "Position 021", "Position 022", "Position 023", "Position 026"}, ThePositions)
        Assert.Contains("started", TheStation.Log("AlreTixXp.log"))
    End Sub
End Class
