Imports System.Diagnostics

''' <summary>Jobs 1, 2, 3 and 12: starting and closing BraviRia.</summary>
Public Class StartTests
    ''' <summary>The message box's window, by its title, as xdotool finds it on the display.</summary>
    Private Shared Function WindowShown(ByVal title As String) As Boolean
        Dim p = Process.Start(New ProcessStartInfo("xdotool", "search --name """ & title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim found = p.StandardOutput.ReadToEnd().Trim() <> ""
        p.WaitForExit()
        Return found
    End Function

    <Fact>
    Public Sub StartWithoutArgumentShowsTheBoxAndEnds()
        Using site As New Site("noarg")
            Dim p = site.Start()
            Assert.True(Site.WaitFor(Function() WindowShown("FusionERP 8"), 30))
            Process.Start("xdotool", "search --name ""FusionERP 8"" windowfocus --sync key Return").WaitForExit()
            Assert.True(p.WaitForExit(20000))
            Assert.Equal("", site.Log)
        End Using
    End Sub
End Class
