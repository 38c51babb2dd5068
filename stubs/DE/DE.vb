' Stand-in for DE.exe, the patient image browser (part 005), a WPF program that cannot run under
' Mono. The capture window (009) starts it from its own folder on closing, to show what was made:
' "/r", then "/r /k <chart no.> /x <record>...". It writes the call, with its arguments, as one
' line to DE.log in the user's home folder and ends.
Module DE
    Sub Main(args As String())
        IO.File.AppendAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "DE.log"), String.Join(" ", args) & vbLf)
    End Sub
End Module
