''' <summary>
''' Stand-in for the time-tracking application that hosts this library and storage plug-in. The
''' application is not part of this project; this plays its part for the example and the tests only:
''' CollectExportableProjects hands back the projects it was given. Its window members do nothing.
''' </summary>
Public Class Squirrel
    Implements Interfaces.ISquirrel
    Private pProjects As New ExportableProjectCollection

    Public Sub New(Projects As IEnumerable(Of Interfaces.IProject))
        For Each Project As Interfaces.IProject In Projects
            pProjects.Add(Project)
        Next
    End Sub
    Public Function CollectExportableProjects() As Interfaces.IExportableProjectCollection Implements Interfaces.ISquirrel.CollectExportableProjects
        Return pProjects
    End Function
    Public ReadOnly Property CurrentTimesheet As Interfaces.ITimesheet Implements Interfaces.ISquirrel.CurrentTimesheet
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property ProjectList As System.Windows.Forms.ComboBox Implements Interfaces.ISquirrel.ProjectList
        Get
            Return Nothing
        End Get
    End Property
    Public Sub ResetSquirrel() Implements Interfaces.ISquirrel.ResetSquirrel
    End Sub
    Public Sub SetTitleText(text As String) Implements Interfaces.ISquirrel.SetTitleText
    End Sub
    Public Sub HideScreenSnapperTab() Implements Interfaces.ISquirrel.HideScreenSnapperTab
    End Sub
    Public Sub ShowScreenSnapperTab() Implements Interfaces.ISquirrel.ShowScreenSnapperTab
    End Sub
End Class

''' <summary>
''' The application's collection of projects to save or export, as handed back by the stand-in above.
''' </summary>
Public Class ExportableProjectCollection
    Implements Interfaces.IExportableProjectCollection
    Private pProjects As New List(Of Interfaces.IProject)

    Public ReadOnly Property AvailableProjects As List(Of Interfaces.IProject) Implements Interfaces.IExportableProjectCollection.AvailableProjects
        Get
            Return pProjects
        End Get
    End Property
    Public Sub Add(project As Interfaces.IProject) Implements Interfaces.IExportableProjectCollection.Add
        pProjects.Add(project)
    End Sub
    Public ReadOnly Property Count As Integer Implements Interfaces.IExportableProjectCollection.Count
        Get
            Return pProjects.Count
        End Get
    End Property
End Class
