' Declares the contracts linking the application window, timesheets, projects, tasks and
' persistent storage, plus enumerations for export format and plot type. The types refer to one
' another: a timesheet holds projects, each project exposes a current task, and a task yields the
' deletable record that storage removes from a named timesheet table. Storage both loads and saves
' these objects, and loading a timesheet also takes the application interface. Only signatures
' appear here, so behaviour lies with the implementing classes.
Imports System.Collections.Generic
Imports System.Drawing

''' <summary>
''' Formats for exporting timesheets.
''' </summary>
Public Enum ExportType
    ''' <summary>
    ''' Members are numbered from 1, so the default zero value of an ExportType variable matches
    ''' none of them.
    ''' </summary>
    HTML = 1
    EXCEL = 2
    ASCII = 3
End Enum

''' <summary>
''' Interface for storage.
''' </summary>
Public Interface IStorage
    Sub Close()
    ''' <summary>
    ''' Projects come back in a dictionary keyed by String; which project field forms the key is
    ''' left to the implementation.
    ''' </summary>
    Function LoadAllProjects() As Dictionary(Of String, IProject)
    Sub UpdateTaskDuration(ByVal Task As ITask)
    Sub SaveTimesheetTodoList(ByVal Timesheet As ITimesheet)
    ''' <summary>
    ''' Every field, including date and duration, is passed as a String, so callers convert values
    ''' before saving.
    ''' </summary>
    Sub SaveTimesheet(ByVal TimesheetName As String, ByVal TaskDate As String, ByVal Username As String, ByVal ProjectName As String, ByVal Duration As String, ByVal Description As String)
    Sub CreateTimesheeetToStorage(ByVal Timesheet As ITimesheet)
    Sub InsertTask(ByVal Task As ITask)
    Function LoadPredefinedTasks() As Dictionary(Of String, IPredefinedTask)
    Sub AddPredefinedTask(ByVal Created As String, ByVal Username As String, ByVal Description As String, ByVal Name As String)
    Function LoadAvailableTimesheets() As List(Of String)
    Function LoadTimesheet(ByVal TimesheetName As String, ByVal SquirrelClient As ISquirrel) As ITimesheet
    ''' <summary>
    ''' Takes a table name rather than an ITimesheet, and identifies the row through the project
    ''' name, description, username and creation date of the item.
    ''' </summary>
    Sub DeleteItemFromTimesheet(ByVal TimesheetTableName As String, ByVal DeletableItem As IDeletableTimesheetItem)
    Sub DeleteProject(ByVal Project As IProject)
    ''' <summary>
    ''' The only delete member that returns a result.
    ''' </summary>
    Function DeleteTimesheet(ByVal Name As String) As Boolean
    Sub InsertProject(ByVal project As IProject)
End Interface

''' <summary>
''' Interface for timesheet task.
''' </summary>
Public Interface ITask
    Sub OverrideDateCreated(ByVal DateCreated As String)
    ''' <summary>
    ''' Supplies the task's fields in the shape that DeleteItemFromTimesheet expects.
    ''' </summary>
    ReadOnly Property DeletetableItem() As IDeletableTimesheetItem
    Property AssignedProject() As IProject
    ReadOnly Property Paused() As Boolean
    Sub ResetDuration()
    ReadOnly Property Username() As String
    ReadOnly Property Description() As String
    ReadOnly Property TaskDate() As String
    ReadOnly Property TaskTime() As String
    ReadOnly Property Duration() As String
    ''' <summary>
    ''' Exposes the same duration as a number, usable for arithmetic where the String form is not.
    ''' </summary>
    ReadOnly Property DurationInMinutes() As Double
    Sub StartRecording()
    Sub StopRecording()
    Sub PauseRecording()
End Interface

''' <summary>
''' Interface for interacting with projects.
''' </summary>
Public Interface IProject
    Sub ModifyDescription(ByVal description As String)
    Sub PreserveToDatabase()
    Sub AssignTask(ByVal task As ITask)
    ReadOnly Property CurrentTask() As ITask
    ReadOnly Property Description() As String
    ReadOnly Property Name() As String
    ReadOnly Property Created() As String
    Property Deleted() As Boolean
    ''' <summary>
    ''' Returns Object, so callers cast the copy back before using it as an IProject.
    ''' </summary>
    Function Clone() As Object
End Interface

''' <summary>
''' Interface for exportable projects.
''' </summary>
Public Interface IExportableProjectCollection

    ReadOnly Property AvailableProjects() As List(Of IProject)
    Sub Add(ByVal project As IProject)
    ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' Interface for interacting with the application.
''' </summary>
Public Interface ISquirrel
    Sub ResetSquirrel()
    Sub SetTitleText(ByVal text As String)
    Function CollectExportableProjects() As IExportableProjectCollection
    Sub HideScreenSnapperTab()
    Sub ShowScreenSnapperTab()
    ''' <summary>
    ''' Exposes a Windows Forms ComboBox directly, so implementers depend on System.Windows.Forms.
    ''' </summary>
    ReadOnly Property ProjectList() As System.Windows.Forms.ComboBox
    ReadOnly Property CurrentTimesheet() As ITimesheet
End Interface


Public Interface IPredefinedTask
    ReadOnly Property Name() As String
    ReadOnly Property Username() As String
    ReadOnly Property Description() As String
    ReadOnly Property Created() As String
End Interface

Public Interface IDeletableTimesheetItem
    ReadOnly Property ProjectName() As String
    ReadOnly Property Description() As String
    ReadOnly Property Username() As String
    ReadOnly Property DateCreated() As String
End Interface

''' <summary>
''' Interface for handling the timesheet.
''' </summary>
Public Interface ITimesheet
    Sub AssignTodoList(ByVal List As String)
    Sub AssignProjectAsDeleted(ByVal project As IProject)
    ReadOnly Property Name() As String
    ReadOnly Property TodoList() As String
    ''' <summary>
    ''' The chart defaults to Nothing, so exports can be requested without an image.
    ''' </summary>
    Sub Export(ByVal type As ExportType, ByVal Projects As IExportableProjectCollection, Optional ByVal chart As Image = Nothing)
    Sub Save()
    ReadOnly Property TimeCreated() As String
    ''' <summary>
    ''' ArrayList items come back as Object and need a cast on use.
    ''' </summary>
    ReadOnly Property AssignedProjects() As ArrayList
    Sub AssignProject(ByVal project As IProject)
    ReadOnly Property ExportableProjects() As IExportableProjectCollection
    ReadOnly Property DeleteTableProjects() As ArrayList

End Interface

''' <summary>
''' Also numbered from 1, so zero is not a named value.
''' </summary>
Public Enum PlotterType
    Project = 1
    Task = 2
End Enum
