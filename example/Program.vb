''' <summary>
''' Plays the application's part: Example.exe ascii|html|excel "project name:task description" ...
''' </summary>
Module Program
    <STAThread>
    Sub Main(args As String())
        ' Enum.Parse is called with ignoreCase True, so "HTML" and "html" both work; an unknown
        ' name throws, and so does a call with no arguments.
        Dim Type As Interfaces.ExportType = CType([Enum].Parse(GetType(Interfaces.ExportType), args(0), True), Interfaces.ExportType)
        Dim Storage As New StorageSqlite.SquirrelStorageProvider.StorageProvider()
        Dim Projects As New List(Of Interfaces.IProject)

        For Each Argument As String In args.Skip(1)
            ' A count of 2 splits only at the first colon, so "Site:Fix: header" gives project
            ' "Site" and task "Fix: header"; an argument without a colon leaves one part and
            ' Parts(1) throws.
            Dim Parts As String() = Argument.Split(New Char() {":"c}, 2)
            Dim Project As New Sdk.Project(Parts(0), "", Storage)
            ' LoadTimesheet joins rows to Projects on ProjectID, so a project missing from
            ' Projects would not come back from the database.
            Project.PreserveToDatabase()
            Dim Task As New Sdk.Task(Environment.UserName, Parts(1), Project)
            Project.AssignTask(Task)
            Task.StartRecording()
            Task.StopRecording()
            Projects.Add(Project)
        Next

        Dim Application As New SquirrelHost.Squirrel(Projects)
        Dim Timesheet As New Sdk.Timesheet(Storage, Application)
        For Each Project As Interfaces.IProject In Projects
            Timesheet.AssignProject(Project)
        Next
        Timesheet.AssignTodoList("Send the timesheet")
        Timesheet.Save()

        Console.WriteLine("Timesheets: " & String.Join(", ", Storage.LoadAvailableTimesheets()))
        ' LoadTimesheet builds a new project object for each stored row, so a project named twice
        ' on the command line is listed twice.
        Dim Loaded As Interfaces.ITimesheet = Storage.LoadTimesheet(Timesheet.Name, Application)
        For Each Project As Interfaces.IProject In Loaded.AssignedProjects
            Console.WriteLine(String.Join(vbTab, Project.CurrentTask.TaskDate, Project.CurrentTask.Username, Project.Name, Project.CurrentTask.Duration, Project.CurrentTask.Description))
        Next
        Console.WriteLine("Total: " & New Sdk.OverviewBase(Loaded.ExportableProjects).Total)
        Console.WriteLine("To-do: " & Loaded.TodoList)

        Timesheet.Export(Type, Application.CollectExportableProjects())
        Storage.Close()
    End Sub
End Module
