Imports System.Data.SQLite
Imports Sdk

Imports Interfaces

Public Class StorageProvider
    Implements IStorage


    ''' <summary>
    ''' The single connection that every method uses; it is opened only in the constructor and
    ''' closed by Close.
    ''' </summary>
    Private pConnection As SQLiteConnection

    Public Sub New()

        Try
            pConnection = New SQLiteConnection()

            ' SQLite creates the database file at this path if none exists yet, so the schema step
            ' below always has a database to work on.
            pConnection.ConnectionString = "Data Source=" & SquirrelVariables.SqliteDatabasePath

            pConnection.Open()

            ' A new database gets the tables that the queries read.
            Dim schema As SQLiteCommand = pConnection.CreateCommand()

            schema.CommandText = "create table if not exists Projects (Created TEXT,Name TEXT,Description TEXT,Id INTEGER PRIMARY KEY); create table if not exists PredefinedTasks (Date TEXT,Username TEXT,Description TEXT,Name TEXT); create table if not exists Tasks (Date TEXT,Username TEXT,Description TEXT,Duration TEXT,ProjectID INTEGER)"

            schema.ExecuteNonQuery()

        Catch ex As Exception

            ' The exception is shown to the user and not rethrown, so construction still
            ' completes.
            If pConnection IsNot Nothing Then
                If pConnection.State = ConnectionState.Open Then
                    pConnection.Close()
                End If
            End If

            'Low level exception, pass an error message to the user, send a message.

            Dim msg As New SquirrelMessageBox("Squirrel.", ex.Message, SquirrelMessageBoxButtons.OK)
            msg.ToDisplay()

        End Try

    End Sub

    ''' <summary>
    ''' Id is left out of the insert so SQLite assigns it. Nothing stops two projects from sharing a
    ''' name; GetProjectID then returns the Id of the last match it reads.
    ''' </summary>
    Public Sub InsertProject(project As Interfaces.IProject) Implements Interfaces.IStorage.InsertProject

        Dim myCommand As SQLiteCommand = pConnection.CreateCommand()

        Dim sname As String = Me.GetSafeString(project.Name)

        Dim sdescription As String = Me.GetSafeString(project.Description)

        ' Created goes through GetSafeString like the other text, so a Nothing value is stored as
        ' an empty string.
        myCommand.CommandText = "insert into Projects (Created,Name,Description) values('" & GetSafeString(project.Created) & "','" & sname & "','" & sdescription & "')"

        myCommand.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Returns False without running any SQL when no schema object has that name, so callers can
    ''' tell a missing timesheet from a dropped one.
    ''' </summary>
    Public Function DeleteTimesheet(Name As String) As Boolean Implements Interfaces.IStorage.DeleteTimesheet


        'Before we start, make sure that the timesheet table exists

        If Me.DoesTimesheetTableExist(Name) Then

            Dim myCommand As SQLiteCommand = pConnection.CreateCommand()

            ' Dropping the table removes the timesheet and all of its rows at once, because each
            ' timesheet is a separate table.
            myCommand.CommandText = "drop table '" & GetSafeString(Name) & "'"

            myCommand.ExecuteNonQuery()

            Return True

        Else

            Return False

        End If


    End Function


    ''' <summary>
    ''' Removes every project row with this name. Tasks and timesheet rows that hold its Id are left
    ''' in place.
    ''' </summary>
    Public Sub DeleteProject(project As Interfaces.IProject) Implements Interfaces.IStorage.DeleteProject

        Dim myCommand As SQLiteCommand = pConnection.CreateCommand()

        myCommand.CommandText = "delete from Projects where Name = '" & GetSafeString(project.Name) & "'"

        myCommand.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Rows are matched on four text columns and not on Id, so every identical row in the timesheet
    ''' table is deleted together.
    ''' </summary>
    Public Sub DeleteItemFromTimesheet(ByVal TimesheetTableName As String, ByVal DeletableItem As Interfaces.IDeletableTimesheetItem) Implements Interfaces.IStorage.DeleteItemFromTimesheet


        Dim myCommand As SQLiteCommand = pConnection.CreateCommand()

        Dim suser As String = Me.GetSafeString(DeletableItem.Username)
        Dim sdate As String = Me.GetSafeString(DeletableItem.DateCreated)
        Dim sproject As String = Me.GetSafeString(DeletableItem.ProjectName)
        Dim sdesc As String = Me.GetSafeString(DeletableItem.Description)

        ' The Project column exists only in timesheet tables created by CreateTimesheeetToStorage,
        ' not in Tasks.
        myCommand.CommandText = "delete from '" & GetSafeString(TimesheetTableName) & "' where Date = '" & sdate & "' and Username = '" & suser & "' and Project = '" & sproject & "' and Description = '" & sdesc & "'"

        myCommand.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' HasRows is read before the reader is closed, because the result has to be captured while the
    ''' reader is open.
    ''' </summary>
    Private Function DoesTimesheetTableExist(Name As String) As Boolean


        Dim commandTableExists As SQLiteCommand = pConnection.CreateCommand()
        ' sqlite_master lists every schema object by name, so a match here means something with
        ' this name exists.
        commandTableExists.CommandText = "SELECT name FROM sqlite_master WHERE name='" & GetSafeString(Name) & "'"

        Dim readerTableExists As SQLiteDataReader = commandTableExists.ExecuteReader()

        Dim ifTableExists As Boolean

        If readerTableExists.HasRows Then
            'The table already exists
            readerTableExists.Close()
            ifTableExists = True
        Else

            'The table does not exists
            readerTableExists.Close()
            ifTableExists = False

        End If

        Return ifTableExists


    End Function


    Private Function DoesTodoListsTableExist() As Boolean

        Dim commandTableExists As SQLiteCommand = pConnection.CreateCommand()
        commandTableExists.CommandText = "SELECT name FROM sqlite_master WHERE name='TodoLists'"

        Dim readerTableExists As SQLiteDataReader = commandTableExists.ExecuteReader()

        Dim ifTableExists As Boolean

        If readerTableExists.HasRows Then
            'The table already exists
            readerTableExists.Close()
            ifTableExists = True
        Else

            'The table does not exists
            readerTableExists.Close()
            ifTableExists = False

        End If

        Return ifTableExists


    End Function


    Private Function LoadTodoListForTimesheet(ByVal TimesheetObject As Interfaces.ITimesheet) As String


        If DoesTodoListsTableExist() = True Then


            Dim TimesheetName As String = TimesheetObject.Name

            Dim command As SQLiteCommand = pConnection.CreateCommand()
            Dim data As String = ""
            command.CommandText = "select Data from TodoLists where TimesheetName is '" & GetSafeString(TimesheetName) & "'"

            Dim reader As SQLiteDataReader = command.ExecuteReader()

            ' SaveTimesheetTodoList adds a new row on every save, so several rows can match; each
            ' read overwrites data and the last row read wins.
            While (reader.Read())

                data = reader.Item(0).ToString()
            End While

            reader.Close()
            Return data

        Else

            Return ""
        End If

    End Function


    ''' <summary>
    ''' A Nothing name returns Nothing, while an existing empty timesheet returns a Timesheet with
    ''' no projects.
    ''' </summary>
    Public Function LoadTimesheet(ByVal TimesheetName As String, ByVal SquirrelClient As Interfaces.ISquirrel) As Interfaces.ITimesheet Implements Interfaces.IStorage.LoadTimesheet

        If TimesheetName Is Nothing Then
            Return Nothing
        End If

        Dim command As SQLiteCommand = pConnection.CreateCommand()


        Dim timesheet As Timesheet = Nothing

        Dim projects As New List(Of Project)

        ' Column order read below: 0 Projects.Created, 1 Projects.Description, 2 Date, 3 Username,
        ' 4 Project (the name stored in the timesheet row), 5 Duration, 6 the timesheet row's
        ' Description, 7 ProjectID. Rows whose ProjectID matches no project are left out by the
        ' join.
        command.CommandText = "select Projects.Created,Projects.Description,Date,Username,Project,Duration,'" & GetSafeString(TimesheetName) & "'.Description,ProjectID from Projects,'" & GetSafeString(TimesheetName) & "' where ProjectID = Projects.Id"


        Dim reader As SQLiteDataReader = command.ExecuteReader()

        While (reader.Read())

            ' The project name comes from the timesheet row, while its description and creation
            ' date come from the joined Projects row.
            Dim projectname As String = reader(4).ToString()
            Dim projectdesc As String = reader(1).ToString()
            Dim projectcreated As String = reader(0).ToString()
            Dim username As String = reader(3).ToString()
            Dim taskdesc As String = reader(6).ToString()
            Dim taskdate As String = reader(2).ToString
            Dim duration As String = reader(5).ToString()


            'First, create the project object
            Dim newAssignedProject = New Project(projectname, projectdesc, Me, projectcreated)


            'Now create the task object
            Dim newTask As New Task(username, taskdesc, newAssignedProject, taskdate, duration)

            'Now assign the task back to its base project
            newAssignedProject.AssignTask(newTask)

            'Set the AssignedProject now
            newTask.AssignedProject = newAssignedProject

            projects.Add(newAssignedProject)

        End While
        reader.Close()

        'Add all the projects to the new timesheet
        'First create the new timesheet
        timesheet = New Timesheet(Me, TimesheetName, SquirrelClient)

        For Each p As Project In projects
            timesheet.AssignProject(p)
        Next

        'Set the ToDoString for the timesheet
        Dim TodoList As String = LoadTodoListForTimesheet(timesheet)

        timesheet.AssignTodoList(TodoList)

        'Done loading the timesheet, hopefully it's not empty
        Return timesheet

    End Function


    Public Function LoadAvailableTimesheets() As System.Collections.Generic.List(Of String) Implements Interfaces.IStorage.LoadAvailableTimesheets

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        Dim timesheets As New List(Of String)

        ' Every table is listed, and the filter below decides which ones are timesheets.
        command.CommandText = "select name from sqlite_master where type='table' order by name"

        Dim reader As SQLiteDataReader = command.ExecuteReader()

        While (reader.Read())

            Dim name As String = reader(0).ToString()

            Dim istimesheet As Boolean

            ' Any table that is not a fixed table or a SQLite statistics table counts as a
            ' timesheet. A new fixed table would have to be added here, or it would appear as a
            ' timesheet.
            istimesheet = Not (name = "PredefinedTasks") And Not (name = "Projects") And Not (name = "sqlite_stat1") And Not (name = "sqlite_stat2") And Not (name = "Tasks") And Not (name = "TodoLists")

            If istimesheet Then
                timesheets.Add(name)
            End If

        End While

        reader.Close()

        Return timesheets

    End Function

    Public Sub AddPredefinedTask(ByVal Created As String, ByVal Username As String, ByVal Description As String, ByVal Name As String) Implements Interfaces.IStorage.AddPredefinedTask

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        ' Parameters are reassigned to their escaped forms, so later lines in this method only
        ' ever see the quoted-safe text.
        Username = GetSafeString(Username)
        Description = GetSafeString(Description)
        Name = GetSafeString(Name)

        command.CommandText = "insert into PredefinedTasks (Date,Username,Description,Name) values('" & GetSafeString(Created) & "','" & Username & "','" & Description & "','" & Name & "')"

        command.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Keyed by task Name; Dictionary.Add throws ArgumentException when two stored tasks share a
    ''' name, and the Finally still closes the reader.
    ''' </summary>
    Public Function LoadPredefinedTasks() As System.Collections.Generic.Dictionary(Of String, Interfaces.IPredefinedTask) Implements Interfaces.IStorage.LoadPredefinedTasks

        Dim complist As New Dictionary(Of String, IPredefinedTask)

        '
        'Load all predefined tasks into a list.
        '
        Dim command As SQLiteCommand = pConnection.CreateCommand()

        command.CommandText = "select Date,Username,Description,Name from PredefinedTasks"

        Dim reader As SQLiteDataReader = command.ExecuteReader()

        Try
            While (reader.Read())

                ' Constructor arguments are Name, Username, Description, Date, taken from columns
                ' 3, 1, 2, 0 of the select.
                Dim ptask As New PredefinedTask(reader(3).ToString(), reader(1).ToString(), reader(2).ToString(), reader(0).ToString())

                complist.Add(reader(3).ToString(), ptask)


            End While

        Finally
            reader.Close()
        End Try


        Return complist

    End Function

    Public Sub InsertTask(ByVal Task As Interfaces.ITask) Implements Interfaces.IStorage.InsertTask

        Dim command As SQLiteCommand = pConnection.CreateCommand()


        ' The Id is looked up before any escaping because stored names hold the unescaped text. An
        ' unknown project gives 0.
        Dim projectID As Integer = GetProjectID(Task.AssignedProject.Name)

        Dim suser As String = Me.GetSafeString(Task.Username)
        Dim sdesc As String = Me.GetSafeString(Task.Description)

        command.CommandText = "insert into Tasks (Date,Username,Description,Duration,ProjectID) values('" & GetSafeString(Task.TaskDate) & "','" & suser & "','" & sdesc & "','" & GetSafeString(Task.Duration) & "','" & projectID & "')"

        command.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Any existing table of the same name is dropped first, so recreating a timesheet erases its
    ''' rows. Id INTEGER PRIMARY KEY numbers each saved row.
    ''' </summary>
    Public Sub CreateTimesheeetToStorage(ByVal Timesheet As Interfaces.ITimesheet) Implements Interfaces.IStorage.CreateTimesheeetToStorage

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        command.CommandText = "drop table if exists '" & GetSafeString(Timesheet.Name) & "'; create table '" & GetSafeString(Timesheet.Name) & "' (Date TEXT,Username TEXT,Project TEXT,Duration TEXT,Description TEXT, ProjectID INTEGER,Id INTEGER PRIMARY KEY)"

        command.ExecuteNonQuery()

    End Sub


    Public Sub SaveTimesheet(ByVal TimesheetName As String, ByVal TaskDate As String, ByVal Username As String, ByVal ProjectName As String, ByVal Duration As String, ByVal Description As String) Implements Interfaces.IStorage.SaveTimesheet

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        ' Looked up with the raw name before it is escaped two lines below, since escaping would
        ' change names that contain quotes, e.g. O'Neil becoming O''Neil, and stop them from
        ' matching.
        Dim projectID As Integer = GetProjectID(ProjectName)

        Username = GetSafeString(Username)
        ProjectName = GetSafeString(ProjectName)
        Description = GetSafeString(Description)

        command.CommandText = "insert into '" & GetSafeString(TimesheetName) & "' (Date,Username,Project,Duration,Description,ProjectID) values('" & GetSafeString(TaskDate) & "','" & Username & "','" & ProjectName & "','" & GetSafeString(Duration) & "','" & Description & "','" & projectID & "')"

        command.ExecuteNonQuery()


    End Sub


    Public Sub SaveTimesheetTodoList(ByVal TimesheetObject As Interfaces.ITimesheet) Implements Interfaces.IStorage.SaveTimesheetTodoList

        'First check to see if a TodoLists table exists
        'Not checking table existence by returning a boolean
        'Cause doing so is pretty much useless right now.
        'And if it fails down the line then the exception is caught
        'Anyway.

        EnsureTableExists("TodoLists")

        If Not TimesheetObject.TodoList Is Nothing Then

            Dim sTodolist As String = GetSafeString(TimesheetObject.TodoList)
            Dim stimesheetname As String = TimesheetObject.Name

            Dim command As SQLiteCommand = pConnection.CreateCommand()

            ' Inserts instead of updating, so each save adds a row and LoadTodoListForTimesheet
            ' keeps the last one it reads.
            command.CommandText = "insert into TodoLists(TimesheetName,Data) values('" & GetSafeString(stimesheetname) & "','" & sTodolist & "')"

            command.ExecuteNonQuery()

        End If

    End Sub


    Private Sub EnsureTableExists(TableName As String)

        Dim command As SQLiteCommand = pConnection.CreateCommand()
        Dim commandCreateTable As SQLiteCommand

        command.CommandText = "SELECT name FROM sqlite_master WHERE name='" & GetSafeString(TableName) & "'"

        Dim reader As SQLiteDataReader = command.ExecuteReader()

        ' HasRows is checked while the reader is still open; it is closed only after the create
        ' runs.
        If reader.HasRows = False Then

            'The table does not exists, so create it.
            commandCreateTable = pConnection.CreateCommand()


            commandCreateTable.CommandText = "create table TodoLists(Id INTEGER PRIMARY KEY,TimesheetName TEXT,Data TEXT)"

            commandCreateTable.ExecuteNonQuery()

        End If

        reader.Close()

    End Sub

    ''' <summary>
    ''' The duration is written to every Tasks row that matches description, date, user and project
    ''' Id, so duplicate tasks are updated together.
    ''' </summary>
    Public Sub UpdateTaskDuration(ByVal Task As Interfaces.ITask) Implements Interfaces.IStorage.UpdateTaskDuration

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        Dim sdesc As String = GetSafeString(Task.Description)

        ' A task is its description, date, user and project together.
        command.CommandText = "update Tasks set Duration='" & GetSafeString(Task.Duration) & "' where Description='" & sdesc & "' and Date=@date and Username=@user and ProjectID=@project"
        ' Bound parameters need no quote escaping, unlike the Duration and Description values
        ' placed into the text above.
        command.Parameters.AddWithValue("@date", Task.TaskDate)
        command.Parameters.AddWithValue("@user", Task.Username)
        command.Parameters.AddWithValue("@project", GetProjectID(Task.AssignedProject.Name))

        command.ExecuteNonQuery()


    End Sub

    ''' <summary>
    ''' Keyed by project name; Add throws ArgumentException on a duplicate name, and the Finally
    ''' still closes the reader.
    ''' </summary>
    Public Function LoadAllProjects() As System.Collections.Generic.Dictionary(Of String, Interfaces.IProject) Implements Interfaces.IStorage.LoadAllProjects

        Dim list As New Dictionary(Of String, IProject)

        Dim command As SQLiteCommand = pConnection.CreateCommand()

        command.CommandText = "select Created,Name,Description from Projects"


        Dim reader As SQLiteDataReader = command.ExecuteReader()

        Try
            While (reader.Read())


                '0 = Created
                '1 = Name
                '2 = Description

                Dim project As New Project(reader(1).ToString(), reader(2).ToString(), Me, reader(0).ToString())

                list.Add(project.Name, project)


            End While

        Finally
            reader.Close()
        End Try


        Return list
    End Function


    ''' <summary>
    ''' Scans every project and keeps the Id of the last row whose Name equals ProjectName exactly.
    ''' If nothing matches, the Integer default 0 is returned.
    ''' </summary>
    Private Function GetProjectID(ProjectName As String) As Integer

        Dim command As SQLiteCommand = pConnection.CreateCommand()


        Dim reader As SQLiteDataReader = Nothing

        Dim ProjectID As Integer

        command.CommandText = "select * from Projects"


        reader = command.ExecuteReader()

        While reader.Read


            ' Index 1 is Name and index 3 is Id, in the column order of the Projects table created
            ' in the constructor.
            If reader(1).ToString = ProjectName Then
                ProjectID = reader.GetInt32(3)
            End If

        End While

        reader.Close()

        Return ProjectID

    End Function

    ''' <summary>
    ''' [05/10/2012] GetSafeString() Escapes a string from sqlite control chars
    ''' by prepending them with apostrophes.
    ''' Escaping is necessary especially when using user input for insertion to
    ''' database.
    ''' </summary>
    ''' <param name="UnsafeString">String to be escaped</param>
    ''' <returns>String (modified or unmodified) </returns>
    Private Function GetSafeString(ByVal UnsafeString As String) As String

        ' Nothing becomes an empty string, so a missing value is stored as '' and never as NULL.
        If UnsafeString Is Nothing Then
            Return String.Empty
        End If
        Dim PossiblySafeString As String = String.Empty
        ' Doubling each quote lets the text sit inside a single-quoted SQL literal: it's becomes
        ' it''s, which SQLite reads back as it's.
        If UnsafeString.Contains("'") Then
            PossiblySafeString = UnsafeString.Replace("'", "''")
        Else

            PossiblySafeString = UnsafeString
        End If
        Return PossiblySafeString
    End Function

    Public Sub Close() Implements Interfaces.IStorage.Close

        ' Closes only when the connection exists and is open, so a second call, or a call after a
        ' failed constructor, does nothing.
        If pConnection IsNot Nothing Then

            If pConnection.State = ConnectionState.Open Then

                pConnection.Close()

            End If

        End If


    End Sub
End Class
