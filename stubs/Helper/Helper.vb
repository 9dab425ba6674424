' Stand-in for the maker's two helper programs that BraviRia starts: the relay of the link without
' IP (SyverioLWOIP.exe) and the API (SyverioAPI.exe). Each is this program, bundled under that
' name. It writes its process ID and the arguments it got to "<name>.args" beside it, a line a
' start, and stays up until it is ended.
Module Helper
    Sub Main(ByVal args As String())
        Dim self = Process.GetCurrentProcess()
        File.AppendAllText(Path.ChangeExtension(self.MainModule.FileName, ".args"), self.Id & " " & String.Join(" ", args) & Environment.NewLine)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
