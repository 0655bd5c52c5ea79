Imports System.Data.SQLite
Imports StorageSqlite.SquirrelStorageProvider

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Jobs 1-4 and 6-8: each test opens the provider on a new database in a fresh APPDATA folder.
''' </summary>
Public Class StorageTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own GUID-named folder under the temp path, so no two tests share a
    ''' database file, and Dispose removes it.
    ''' </summary>
    Private Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private Storage As StorageProvider

    Public Sub New()
        ' APPDATA is process-wide, which is why the assembly turns off parallel tests. The data
        ' folder is made before the provider is built because the constructor opens the database
        ' file at once.
        Environment.SetEnvironmentVariable("APPDATA", Path.Combine(Folder, "AppData"))
        Directory.CreateDirectory(SquirrelVariables.SquirrelDataPath)
        Storage = New StorageProvider()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed first because the open database file may stop Directory.Delete
        ' from removing the folder.
        Storage.Close()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' The project is stored before it gets its task. In a new database Projects Ids count up from
    ''' 1, so the second project preserved in a test gets Id 2.
    ''' </summary>
    Private Function PreservedProject(Name As String, TaskDescription As String) As Project
        Dim Project As New Project(Name, "", Storage)
        Project.PreserveToDatabase()
        Project.AssignTask(New Sdk.Task("ann", TaskDescription, Project))
        Return Project
    End Function

    Private Function SavedTimesheet() As Timesheet
        ' The apostrophe in "Bob's site" sends every query that quotes this name through the
        ' doubling in GetSafeString.
        Dim Application As New SquirrelHost.Squirrel({PreservedProject("Website", "Build the login page"), PreservedProject("Bob's site", "Fix the menu")})
        Dim Timesheet As New Timesheet(Storage, Application)
        Timesheet.AssignTodoList("Send it")
        Timesheet.Save()
        Return Timesheet
    End Function

    ''' <summary>
    ''' Reads over a second connection, so the test sees what reached the file rather than the
    ''' provider's objects; each row's columns are joined with "|".
    ''' </summary>
    Private Function Rows(Sql As String) As List(Of String)
        Dim Result As New List(Of String)
        Using Connection As New SQLiteConnection("Data Source=" & SquirrelVariables.SqliteDatabasePath)
            Connection.Open()
            Using Reader As SQLiteDataReader = New SQLiteCommand(Sql, Connection).ExecuteReader()
                While Reader.Read()
                    Result.Add(String.Join("|", Enumerable.Range(0, Reader.FieldCount).Select(Function(I) Reader(I).ToString())))
                End While
            End Using
        End Using
        Return Result
    End Function

    <Fact>
    Public Sub AFailedOpenShowsTheMessageBox()
        ' The folder under this path is never created, so Open fails and the constructor takes its
        ' Catch path.
        Environment.SetEnvironmentVariable("APPDATA", Path.Combine(Folder, "missing", "AppData"))
        Dim Shown As String = Nothing
        ' A Windows Forms timer ticks every 100 ms on this thread and closes any
        ' SquirrelMessageBox, keeping its title, so the test need not wait for a click.
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick, Sub()
                                        For Each Box As SquirrelMessageBox In Application.OpenForms.OfType(Of SquirrelMessageBox)().ToList()
                                            Shown = Box.Text
                                            Box.Close()
                                        Next
                                    End Sub
            Closer.Start()
            Dim Failed As New StorageProvider()
        End Using
        Assert.Equal("Squirrel.", Shown)
    End Sub

    <Fact>
    Public Sub ProjectsAreKeptAndDeleted()
        Dim Project As IProject = New Project("Bob's site", "Menus", Storage)
        Project.PreserveToDatabase()
        ' SQLite's = and the default dictionary key comparison are both case-sensitive, so "BOB'S
        ' SITE" is a separate project that DeleteProject leaves in place.
        PreservedProject("BOB'S SITE", "")
        Dim Loaded As IProject = Storage.LoadAllProjects()("Bob's site")
        Assert.Equal({"Menus", Project.Created}, {Loaded.Description, Loaded.Created})
        Storage.DeleteProject(Project)
        Assert.Equal({"BOB'S SITE"}, Storage.LoadAllProjects().Keys)
    End Sub

    <Fact>
    Public Sub PredefinedTasksAreKept()
        Storage.AddPredefinedTask("2026-12-15 10:00:00", "ann", "Weekly report", "Report")
        Dim Task As IPredefinedTask = Storage.LoadPredefinedTasks()("Report")
        Assert.Equal({"ann", "Weekly report", "2026-12-15 10:00:00"}, {Task.Username, Task.Description, Task.Created})
    End Sub

    <Fact>
    Public Sub TasksKeepTheirProjectAndDuration()
        Dim Other As ITask = PreservedProject("Website", "Fix the menu").CurrentTask
        ' Other was preserved first and has Id 1, so this task's row is expected with ProjectID 2.
        Dim Task As ITask = PreservedProject("Bob's site", "Fix the menu").CurrentTask
        Storage.InsertTask(Task)
        Assert.Equal({Task.TaskDate & "|ann|Fix the menu|0:05:00|2"}, Rows("select Date,Username,Description,Duration,ProjectID from Tasks"))
        Storage.InsertTask(Other)
        ' Both rows share description, user and date and differ only in ProjectID, so only this
        ' task's row changes to 1:30:00.
        Storage.UpdateTaskDuration(New Sdk.Task("ann", "Fix the menu", Task.AssignedProject, Task.TaskDate, "1:30:00"))
        Assert.Equal({"1:30:00", "0:05:00"}, Rows("select Duration from Tasks"))
    End Sub

    <Fact>
    Public Sub TimesheetsAreSavedAndReopened()
        Dim Saved As Timesheet = SavedTimesheet()
        Assert.Equal({Saved.Name}, Storage.LoadAvailableTimesheets())
        Dim Loaded As ITimesheet = Storage.LoadTimesheet(Saved.Name, Nothing)
        Dim Today As String = Date.Now.ToString("yyyy-MM-dd")
        ' OrderBy is needed because the join in LoadTimesheet returns rows in no promised order.
        Assert.Equal({"Bob's site|" & Today & "|ann|Fix the menu|0:05:00", "Website|" & Today & "|ann|Build the login page|0:05:00"},
                     Loaded.AssignedProjects.Cast(Of IProject)().Select(Function(P) String.Join("|", P.Name, P.CurrentTask.TaskDate, P.CurrentTask.Username, P.CurrentTask.Description, P.CurrentTask.Duration)).OrderBy(Function(Row) Row))
        Assert.Equal("Send it", Loaded.TodoList)
    End Sub

    <Fact>
    Public Sub ItemsAndTimesheetsAreRemoved()
        Dim Saved As Timesheet = SavedTimesheet()
        ' AvailableProjects(0) is "Website", the first project handed to the host, so only "Bob's
        ' site" should remain after its rows are deleted.
        Saved.AssignProjectAsDeleted(Saved.ExportableProjects.AvailableProjects(0))
        For Each Project As IProject In Saved.DeleteTableProjects
            Storage.DeleteItemFromTimesheet(Saved.Name, Project.CurrentTask.DeletetableItem)
        Next
        Assert.Equal({"Bob's site"}, Storage.LoadTimesheet(Saved.Name, Nothing).AssignedProjects.Cast(Of IProject)().Select(Function(P) P.Name))
        Assert.True(Storage.DeleteTimesheet(Saved.Name))
        ' The first call dropped the table, so no sqlite_master entry matches and False comes
        ' back.
        Assert.False(Storage.DeleteTimesheet(Saved.Name))
        Assert.Empty(Storage.LoadAvailableTimesheets())
        Assert.Null(Storage.LoadTimesheet(Nothing, Nothing))
    End Sub
End Class
