Public Class StartTests
    <Fact>
    Sub SplashShowsTheAssemblysTitleVersionAndCopyright()
        Using splash As New Splash()
            splash.Show()
            Assert.Equal("RxConnect", Find(Of Label)(splash, "ApplicationTitle").Text)
            Assert.Equal("Version 1.00", Find(Of Label)(splash, "Version").Text)
            Assert.Equal("Copyright © NORLAVEX", Find(Of Label)(splash, "Copyright").Text)
        End Using
    End Sub

    <Fact>
    Sub RxConnectExeStartsWithItsMainWindow()
        Using rxConnect = Process.Start("mono", "RxConnect.exe")
            Try
                ' xdotool waits for a visible window whose title is exactly the application name;
                ' timeout stops it after 30 seconds with a non-zero exit code.
                Using search = Process.Start(New ProcessStartInfo("timeout", "30 xdotool search --sync --onlyvisible --name ^RxConnect$") With {.UseShellExecute = False})
                    search.WaitForExit()
                    Assert.Equal(0, search.ExitCode)
                End Using
                Assert.False(rxConnect.HasExited)
            Finally
                ' Runs in Finally so the program is stopped even when an assertion fails.
                rxConnect.Kill()
            End Try
        End Using
    End Sub
End Class
