''' <summary>
''' A timed unit of work for a user on a project that counts its duration in 5-minute steps using a
''' Windows Forms timer. StartRecording starts the timer, PauseRecording sets a flag that makes
''' ticks skip counting, a later StartRecording clears that flag, and StopRecording halts the timer.
''' Each task also carries a matching deletable timesheet item built at construction. A task is
''' either created fresh and timestamped now, or restored from stored date and duration strings.
''' </summary>
Public Class Task
    Implements Interfaces.ITask
    Private pUsername As String
    Private pDescription As String
    Private pDate As DateTime
    Private pPaused As Boolean
    Private pProject As Interfaces.IProject
    ''' <summary>
    ''' Accumulated minutes, which grow only in 5-minute steps from ticks or come from a parsed
    ''' stored duration.
    ''' </summary>
    Private pDuration As Double = 0
    Private WithEvents pTimer As System.Windows.Forms.Timer
    Private pDeletableItem As Interfaces.IDeletableTimesheetItem

    Public Sub New(username As String, description As String, project As Interfaces.IProject)
        pUsername = username
        pDescription = description
        pDate = System.DateTime.Now
        pProject = project
        pTimer = New System.Windows.Forms.Timer
        ' 300000 ms is five minutes, which matches the 5 added on each tick.
        pTimer.Interval = 300000
        AddHandler pTimer.Tick, AddressOf TaskTimer_Tick
        ' The item here gets the day-only TaskDate, while the restoring constructor passes the
        ' full DateCreated string, so the item's date format differs between the two.
        pDeletableItem = CreateDeletableTimesheetItem(username, description, project.Name, TaskDate)
    End Sub
    Public Sub New(username As String, description As String, project As Interfaces.IProject, DateCreated As String, Duration As String)
        pUsername = username
        pDescription = description
        pProject = project
        pDate = System.DateTime.Parse(DateCreated)
        ' TimeSpan.Parse expects a form such as "01:30:00", which gives 90 minutes here, and it
        ' throws on text it cannot parse.
        pDuration = TimeSpan.Parse(Duration).TotalMinutes
        pTimer = New System.Windows.Forms.Timer
        pTimer.Interval = 300000
        AddHandler pTimer.Tick, AddressOf TaskTimer_Tick
        pDeletableItem = CreateDeletableTimesheetItem(username, description, project.Name, DateCreated)
    End Sub
    Private Function CreateDeletableTimesheetItem(username As String, description As String, ProjectName As String, DateCreated As String) As DeletableTimesheetItem
        Return New DeletableTimesheetItem(DateCreated, username, ProjectName, description)
    End Function
    Public ReadOnly Property DeletetableItem As Interfaces.IDeletableTimesheetItem Implements Interfaces.ITask.DeletetableItem
        Get
            Return pDeletableItem
        End Get
    End Property
    Public Property AssignedProject As Interfaces.IProject Implements Interfaces.ITask.AssignedProject
        Get
            Return pProject
        End Get
        Set(value As Interfaces.IProject)
            pProject = value
        End Set
    End Property
    Public ReadOnly Property Paused As Boolean Implements Interfaces.ITask.Paused
        Get
            Return pPaused
        End Get
    End Property
    Public ReadOnly Property Username As String Implements Interfaces.ITask.Username
        Get
            Return pUsername
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Interfaces.ITask.Description
        Get
            Return pDescription
        End Get
    End Property
    Public ReadOnly Property TaskDate As String Implements Interfaces.ITask.TaskDate
        Get
            Return pDate.ToString("yyyy-MM-dd")
        End Get
    End Property
    Public ReadOnly Property TaskTime As String Implements Interfaces.ITask.TaskTime
        Get
            Return pDate.ToString("yyyy-MM-dd HH:mm")
        End Get
    End Property
    Public ReadOnly Property Duration As String Implements Interfaces.ITask.Duration
        Get
            ' A zero duration is both reported and stored as 5 minutes, so after Duration has been
            ' read once, DurationInMinutes returns 5.
            If pDuration = 0 Then
                pDuration = 5
            End If
            ' The "g" format is the short, culture-sensitive form; for example, 95 minutes shows
            ' as 1:35:00.
            Return TimeSpan.FromMinutes(pDuration).ToString("g")
        End Get
    End Property
    Public ReadOnly Property DurationInMinutes As Double Implements Interfaces.ITask.DurationInMinutes
        Get
            Return pDuration
        End Get
    End Property
    ''' <summary>
    ''' Only the task's date changes here; the deletable item keeps the date it was built with.
    ''' </summary>
    Public Sub OverrideDateCreated(DateCreated As String) Implements Interfaces.ITask.OverrideDateCreated
        pDate = System.DateTime.Parse(DateCreated)
    End Sub
    Public Sub ResetDuration() Implements Interfaces.ITask.ResetDuration
        pDuration = 0
    End Sub
    Public Sub StartRecording() Implements Interfaces.ITask.StartRecording
        ' When resuming from a pause, the timer is still running, so only the flag is cleared;
        ' otherwise the timer is started.
        If pPaused Then
            pPaused = False
        Else
            pTimer.Start()
        End If
    End Sub
    Public Sub StopRecording() Implements Interfaces.ITask.StopRecording
        ' Stopping also clears the pause, so a later StartRecording restarts the timer rather than
        ' only unpausing.
        pTimer.Stop()
        If pPaused Then
            pPaused = False
        End If
    End Sub
    Public Sub PauseRecording() Implements Interfaces.ITask.PauseRecording
        pPaused = True
    End Sub
    ''' <summary>
    ''' Ticks run on the UI thread, and a tick that arrives during a pause is skipped, so only
    ''' 5-minute intervals ending while the task is unpaused are counted.
    ''' </summary>
    Private Sub TaskTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not pPaused Then
            pDuration += 5
        End If
    End Sub
End Class
