' Stand-in for RegeDll.exe, the suite's program that registers its libraries with Windows after an
' update; it is not in this repository and Mono has no such registrations. Part 008 starts it from
' the install folder once PdfViewer.dll is in place. It writes the call, with its arguments, as one
' line to RegeDll.log in the user's home folder and ends.
Module RegeDll
    Sub Main(args As String())
        IO.File.AppendAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "RegeDll.log"), String.Join(" ", args) & vbLf)
    End Sub
End Module
