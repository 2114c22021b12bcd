Imports System.Diagnostics

''' <summary>
''' Starts the built "Start AlreTix.exe" under Mono on the test display and looks for its window.
''' </summary>
Public Class ProgramStartTests

    <Fact>
    Public Sub TheStartWindowOpens()
        Dim TheHome = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-start-" & Guid.NewGuid.ToString("N"))).FullName
        Dim TheExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Start AlreTix.exe")
        Dim TheInfo As New ProcessStartInfo("mono", """" & TheExe & """") With {.UseShellExecute = False}
        TheInfo.EnvironmentVariables("HOME") = TheHome
        TheInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        Using TheProgram = Process.Start(TheInfo)
            Try
                Dim TheWindowFound = False
                Dim TheEnd = Date.Now.AddSeconds(60)
                While Not TheWindowFound AndAlso Date.Now < TheEnd AndAlso Not TheProgram.HasExited
                    Threading.Thread.Sleep(500)
                    TheWindowFound = ReadWindowTree().Contains("""AlreTix Start""")
                End While
                Assert.True(TheWindowFound, "no window ""AlreTix Start"" on the display")
            Finally
                If Not TheProgram.HasExited Then TheProgram.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function ReadWindowTree() As String
        Using TheTree = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim TheText = TheTree.StandardOutput.ReadToEnd()
            TheTree.WaitForExit()
            Return TheText
        End Using
    End Function
End Class
