' Stand-in for Windows schtasks.exe and, copied under that name, the Task Scheduler window
' Taskschd.msc, as parts 002 and 004 start them.
'   schtasks /create /TN name /SC schedule /TR program /ST HH:mm /SD date [/F] [/RL level]
' records the task as the text file Tasks/<name> in the user's local application data; a task of
' that name is replaced only with /F. Started with no arguments it lists the recorded tasks, as
' schtasks and the Task Scheduler window do. Nothing here runs the tasks.
Imports System.IO

Module Schtasks
    Function Main(args As String()) As Integer
        Dim Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tasks")
        If args.Length = 0 Then
            If Directory.Exists(Folder) Then
                For Each F In Directory.GetFiles(Folder).OrderBy(Function(x) x)
                    Console.WriteLine(File.ReadAllText(F))
                Next
            End If
            Return 0
        End If
        If Not args(0).Equals("/create", StringComparison.OrdinalIgnoreCase) Then Return Fail("Invalid argument/option - '" & args(0) & "'.")
        Dim Names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"/TN", "TaskName"}, {"/SC", "Schedule"}, {"/ST", "Start Time"}, {"/SD", "Start Date"}, {"/TR", "Task To Run"}, {"/RL", "Run Level"}}
        Dim Task As New Dictionary(Of String, String)
        Dim Force As Boolean = False
        Dim i As Integer = 1
        While i < args.Length
            If args(i).Equals("/F", StringComparison.OrdinalIgnoreCase) Then
                Force = True
            ElseIf Names.ContainsKey(args(i)) AndAlso i + 1 < args.Length Then
                Task(Names(args(i))) = args(i + 1)
                i += 1
            Else
                Return Fail("Invalid argument/option - '" & args(i) & "'.")
            End If
            i += 1
        End While
        If Not (Task.ContainsKey("TaskName") AndAlso Task.ContainsKey("Schedule") AndAlso Task.ContainsKey("Task To Run")) Then Return Fail("Invalid syntax.")
        Dim Time As Date
        If Task.ContainsKey("Start Time") AndAlso Not Date.TryParseExact(Task("Start Time"), "HH:mm", Nothing, Globalization.DateTimeStyles.None, Time) Then
            Return Fail("Invalid Start Time value.")
        End If
        Dim TaskFile = Path.Combine(Folder, Task("TaskName"))
        If File.Exists(TaskFile) AndAlso Not Force Then Return Fail("Cannot create a file when that file already exists.")
        Directory.CreateDirectory(Folder)
        File.WriteAllLines(TaskFile, Task.Select(Function(t) t.Key & ": " & t.Value))
        Console.WriteLine("SUCCESS: The scheduled task """ & Task("TaskName") & """ has successfully been created.")
        Return 0
    End Function

    Private Function Fail(Message As String) As Integer
        Console.WriteLine("ERROR: " & Message)
        Return 1
    End Function
End Module
