''' <summary>
''' Read-only template for a named task that belongs to a user, holding its name, owner, description
''' and creation text exactly as the constructor received them.
''' </summary>
Public Class PredefinedTask
    Implements Interfaces.IPredefinedTask
    Private pName As String
    Private pUsername As String
    Private pDescription As String
    Private pCreated As String

    ''' <summary>
    ''' Created is kept as a plain string, so its format is whatever the caller supplies; nothing
    ''' here parses or checks it.
    ''' </summary>
    Public Sub New(Name As String, Username As String, Description As String, Created As String)
        pName = Name
        pUsername = Username
        pDescription = Description
        pCreated = Created
    End Sub
    Public ReadOnly Property Name As String Implements Interfaces.IPredefinedTask.Name
        Get
            Return pName
        End Get
    End Property
    Public ReadOnly Property Username As String Implements Interfaces.IPredefinedTask.Username
        Get
            Return pUsername
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Interfaces.IPredefinedTask.Description
        Get
            Return pDescription
        End Get
    End Property
    Public ReadOnly Property Created As String Implements Interfaces.IPredefinedTask.Created
        Get
            Return pCreated
        End Get
    End Property
End Class
