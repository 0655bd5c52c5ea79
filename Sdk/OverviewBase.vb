''' <summary>
''' Adds up the current-task minutes of a project collection and formats the sum as days, hours and
''' minutes.
''' </summary>
Public Class OverviewBase
    Private pTotal As Double = 0
    Public Sub New(Projects As Interfaces.IExportableProjectCollection)
        SetTotal(Projects)
    End Sub
    Public Sub New()
    End Sub
    Public ReadOnly Property Total As String
        Get
            Dim TotalTime As TimeSpan = TimeSpan.FromMinutes(pTotal)
            ' Duration makes the span non-negative; for example, 1575 minutes gives "1 day(s), 2
            ' hours and 15 minutes."
            Return TotalTime.Duration.ToString("%d") & " day(s), " & TotalTime.Duration.ToString("%h") & " hours and " & TotalTime.Duration.ToString("%m") & " minutes."
        End Get
    End Property
    ''' <summary>
    ''' Adds to the running total without resetting it, so a second call counts the same projects
    ''' again; each item is cast to Project and needs a current task.
    ''' </summary>
    Public Sub SetTotal(Projects As Interfaces.IExportableProjectCollection)
        For Each Project As Project In Projects.AvailableProjects
            pTotal += Project.CurrentTask.DurationInMinutes
        Next
    End Sub
End Class
