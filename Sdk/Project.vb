''' <summary>
''' A named project with a description, a creation timestamp, a deleted flag and at most one current
''' task, tied to a storage object that persists it. A caller builds it with a fresh timestamp or a
''' stored one, assigns a task, and then calls PreserveToDatabase to hand the whole object to
''' storage. Clone gives a shallow copy.
''' </summary>
Public Class Project
    Implements ICloneable
    Implements Interfaces.IProject
    Private pName As String
    Private pCreated As String
    Private pProjectDescription As String
    Private pCurrentTask As Interfaces.ITask
    Private pStorage As Interfaces.IStorage
    Private pDeleted As Boolean
    Public Sub New(name As String, description As String, Storage As Interfaces.IStorage)
        pName = name
        pProjectDescription = description
        ' The year-first, 24-hour format means that sorting these strings as text also sorts them
        ' by time.
        pCreated = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        pStorage = Storage
    End Sub
    ''' <summary>
    ''' Rebuilds a project from stored data, keeping the given created value instead of taking a new
    ''' timestamp.
    ''' </summary>
    Public Sub New(name As String, description As String, Storage As Interfaces.IStorage, created As String)
        pName = name
        pProjectDescription = description
        pCreated = created
        pStorage = Storage
    End Sub
    Public Sub ModifyDescription(description As String) Implements Interfaces.IProject.ModifyDescription
        pProjectDescription = description
    End Sub
    Public Sub PreserveToDatabase() Implements Interfaces.IProject.PreserveToDatabase
        ' Storage gets this object itself, so it reads the name, description and created values as
        ' they are at the moment of the call.
        pStorage.InsertProject(Me)
    End Sub
    Public Sub AssignTask(task As Interfaces.ITask) Implements Interfaces.IProject.AssignTask
        pCurrentTask = task
    End Sub
    Public ReadOnly Property CurrentTask As Interfaces.ITask Implements Interfaces.IProject.CurrentTask
        Get
            Return pCurrentTask
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Interfaces.IProject.Description
        Get
            Return pProjectDescription
        End Get
    End Property
    Public ReadOnly Property Name As String Implements Interfaces.IProject.Name
        Get
            Return pName
        End Get
    End Property
    Public ReadOnly Property Created As String Implements Interfaces.IProject.Created
        Get
            Return pCreated
        End Get
    End Property
    Public Property Deleted() As Boolean Implements Interfaces.IProject.Deleted
        Get
            Return pDeleted
        End Get
        Set(ByVal value As Boolean)
            pDeleted = value
        End Set
    End Property
    ''' <summary>
    ''' MemberwiseClone copies fields only, so the clone shares the same task and storage objects;
    ''' changes made inside that task show in both, while AssignTask on the clone affects only the
    ''' clone.
    ''' </summary>
    Public Function Clone() As Object Implements Interfaces.IProject.Clone, ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
End Class
