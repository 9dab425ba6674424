Imports System.Diagnostics
Imports BraviRia

''' <summary>Starting and closing BraviRia, and the rules the start rests on.</summary>
Public Class StartTests
    Private Shared Function Run(ByVal command As String, ByVal args As String) As String
        ' Output redirection needs UseShellExecute off.
        Dim p = Process.Start(New ProcessStartInfo(command, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading all output before WaitForExit keeps a full pipe from stalling the child.
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    ''' <summary>Waits for the message box with that title, answers it, and sees the program end.</summary>
    Private Shared Sub AnswerBox(ByVal p As Process, ByVal title As String)
        ' xdotool prints nothing until a window with that title exists, so an empty result means
        ' the box has not shown yet.
        Assert.True(Site.WaitFor(Function() Run("xdotool", "search --name """ & title & """") <> "", 30))
        ' Focuses the box and presses Return to answer it.
        Run("xdotool", "search --name """ & title & """ windowfocus --sync key Return")
        Assert.True(p.WaitForExit(20000))
    End Sub

    <Fact>
    Public Sub StartWithoutArgumentShowsTheBoxAndEnds()
        Using site As New Site("noarg")
            ' Without an argument the box titled FusionERP 8 appears and nothing is written to the
            ' log.
            AnswerBox(site.Start(), "FusionERP 8")
            Assert.Equal("", site.Log)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutConfigShowsTheBoxAndEnds()
        Using site As New Site("noconfig")
            ' Removing the config file before the start makes the BraviRia box appear instead.
            File.Delete(site.ConfigFile)
            AnswerBox(site.Start("start"), "BraviRia")
        End Using
    End Sub

    <Theory>
    <InlineData("SQL Server")>
    <InlineData("Windows")>
    Public Sub StartRaisesAnOlderVersionAndRuns(ByVal authMode As String)
        Using site As New Site("start")
            site.SetSetting("AuthMode", authMode)
            ' A database at 8.0001 is below the program's 8.0006. Under both auth modes it is
            ' raised to 8.0006 and the start goes on.
            site.MakeLocation(2, "Branch", 55, version:=8.0001)
            site.AddLocation(1, "HeadOffice")
            site.Start("start")
            Assert.True(site.WaitForLog("BraviRia started by multilocation"))
            Assert.Equal(8.0006, CDbl(site.Scalar("SELECT MLExeVersion FROM Server")))
        End Using
    End Sub

    <Fact>
    Public Sub StartStopsOnANewerDatabaseVersion()
        Using site As New Site("newer")
            ' 8.1 is above 8.0006, so the process exits, logs the refusal and never logs the
            ' multilocation start.
            site.MakeLocation(2, "Branch", 55, version:=8.1)
            Dim p = site.Start("start")
            Assert.True(p.WaitForExit(30000))
            Assert.Contains("BraviRia can not start: this BraviRia version : 8.0006, database BraviRia version : 8.1", site.Log)
            Assert.DoesNotContain("started by multilocation", site.Log)
        End Using
    End Sub

    ''' <summary>Closing the running form, as a window manager does, logs from both close handlers.</summary>
    <Fact>
    Public Sub ClosingTheFormLogsClosed()
        Using site As New Site("close")
            site.MakeLocation(2, "Branch", 77)
            ' openbox is started so that wmctrl has a window manager to list and close windows
            ' through. It is killed in Finally, so it ends even when an assert fails.
            Dim wm = Process.Start(New ProcessStartInfo("openbox") With {.UseShellExecute = False, .RedirectStandardError = True})
            Try
                Dim p = site.Start("start")
                Assert.True(site.WaitForLog("BraviRia started by multilocation"))
                Assert.True(Site.WaitFor(Function() Run("wmctrl", "-l") <> "", 20))
                ' Each wmctrl -l line starts with a window id, and "-i -c" closes the window with
                ' that id as a window manager would.
                For Each line In Run("wmctrl", "-l").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Run("wmctrl", "-i -c " & line.Split(" "c)(0))
                Next
                Assert.True(p.WaitForExit(20000))
                ' Splitting on the phrase gives one more piece than there are matches, so this
                ' expects exactly two "BraviRia Closed" entries.
                Assert.Equal(2, site.Log.Split({"BraviRia Closed"}, StringSplitOptions.None).Length - 1)
            Finally
                wm.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EmptyPasswordDecryptsToNone()
        ' An empty input decrypts to "-1", while encrypted text comes back unchanged.
        Assert.Equal("-1", DecryptVal(""))
        Assert.Equal("secret", DecryptVal(EncryptVal("secret")))
    End Sub

    <Fact>
    Public Sub OptionDataIsReadByNumberAfterThePrefix()
        ' Options are elements named Optn- followed by the option's number. A missing element and
        ' text that is not XML both give "".
        Dim xml = "<Options><Optn-576>53</Optn-576><Optn-1524>/up</Optn-1524></Options>"
        Assert.Equal("53", GetOptionData(xml, OptionID.MethodOfCommunication))
        Assert.Equal("/up", GetOptionData(xml, OptionID.FTPDirectory))
        Assert.Equal("", GetOptionData(xml, OptionID.FTPAddress))
        Assert.Equal("", GetOptionData("not xml", OptionID.FTPAddress))
    End Sub

    <Fact>
    Public Sub TimerIntervalIsReadAsHoursAndMinutes()
        ' "hh:mm" is read as hours and minutes: 01:05 is 65 minutes, 3,900,000 ms. A bare "2"
        ' counts as minutes, 120,000 ms. "00:00" and unreadable text fall back to 5 minutes,
        ' 300,000 ms.
        Assert.Equal(300000L, InitializeTimer("00:05"))
        Assert.Equal(3900000L, InitializeTimer("01:05"))
        Assert.Equal(120000L, InitializeTimer("2"))
        Assert.Equal(300000L, InitializeTimer("00:00"))
        Assert.Equal(300000L, InitializeTimer("soon"))
    End Sub
End Class
