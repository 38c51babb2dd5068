' Stand-in for Windows iisreset.exe, which part 008 runs before an update to restart the web server
' (IIS) that serves part 012. No IIS runs here: it writes the call, with its arguments, as one line
' to iisreset.log in the user's home folder and ends with 0, as iisreset does when IIS restarts.
Module IisReset
    Function Main(args As String()) As Integer
        IO.File.AppendAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "iisreset.log"), String.Join(" ", args) & vbLf)
        Return 0
    End Function
End Module
