' Stand-in for MDB.exe (not in the repo), the old system's own database program that part 016 runs
' from the install folder, hidden, with HKLM Software\Cyvinex\NDF Folder pointing at the old data
' folder, before it converts. The old data is read here through the JetOleDb stand-in from files made
' for the run, so there is nothing for it to do: it exits at once with 0.
Module MDB
    Function Main() As Integer
        Return 0
    End Function
End Module
