' Stand-in for DSet.exe, the suite's settings program, which is not in this repository. Part 008
' starts it from the install folder when an update ends (parts 007 and 038 start it too). It
' writes the call, with its arguments, as one line to DSet.log in the user's home folder and ends.
Module DSet
    Sub Main(args As String())
        IO.File.AppendAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "DSet.log"), String.Join(" ", args) & vbLf)
    End Sub
End Module
