''' <summary>
''' Holds one timesheet entry (creation date, user, project name and description) behind the
''' deletable-item interface, with every value fixed when it is built and only read back afterwards.
''' The constructor takes the date first, so Task's factory reorders its arguments when it builds
''' one.
''' </summary>
Public Class DeletableTimesheetItem
    Implements Interfaces.IDeletableTimesheetItem
    Private pDateCreated As String
    Private pUsername As String
    Private pProjectName As String
    Private pDescription As String

    ''' <summary>
    ''' All four values are stored exactly as passed, with no parsing or null checks, so the date
    ''' string keeps whatever format the caller used.
    ''' </summary>
    Public Sub New(DateCreated As String, Username As String, ProjectName As String, Description As String)
        pDateCreated = DateCreated
        pUsername = Username
        pProjectName = ProjectName
        pDescription = Description
    End Sub

    Public ReadOnly Property DateCreated As String Implements Interfaces.IDeletableTimesheetItem.DateCreated
        Get
            Return pDateCreated
        End Get
    End Property
    Public ReadOnly Property Username As String Implements Interfaces.IDeletableTimesheetItem.Username
        Get
            Return pUsername
        End Get
    End Property
    Public ReadOnly Property ProjectName As String Implements Interfaces.IDeletableTimesheetItem.ProjectName
        Get
            Return pProjectName
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Interfaces.IDeletableTimesheetItem.Description
        Get
            Return pDescription
        End Get
    End Property
End Class
