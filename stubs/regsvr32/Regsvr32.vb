' Stand-in for Windows regsvr32.exe, which part 039 runs as  regsvr32 /u /s "<System folder>\<file>.dll"
' to remove the COM registration of a DirectShow filter. Mono keeps no COM registrations, so there is
' none to remove: it writes its arguments as one line to regsvr32.log in the user's home folder and,
' like regsvr32, ends with 3 when the library cannot be loaded because it is not there, else with 0.
Module Regsvr32
    Function Main(args As String()) As Integer
        IO.File.AppendAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "regsvr32.log"), String.Join(" ", args) & vbLf)
        Return If(IO.File.Exists(args.LastOrDefault), 0, 3)
    End Function
End Module
