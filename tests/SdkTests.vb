''' <summary>
''' ExportFilefilter and Project through IProject.
''' </summary>
Public Class SdkTests
    <Theory>
    <InlineData(ExportType.ASCII, "Text files(*.txt)|*.txt")>
    <InlineData(ExportType.EXCEL, "Excel files(*.xlsx)|*.xlsx")>
    <InlineData(ExportType.HTML, "Html files(*.html)|*.html")>
    <InlineData(0, Nothing)>
    Public Sub ExportFilefilterNamesTheFilesOfItsType(Type As ExportType, Filter As String)
        Dim FileFilter As New ExportFilefilter(Type)
        Assert.Equal(Filter, FileFilter.Filter)
        Assert.Equal(Type, FileFilter.ExportType)
    End Sub

    <Fact>
    Public Sub ProjectIsChangedAndClonedThroughIProject()
        Dim Project As IProject = New Project("Website", "Old", Nothing, "2026-12-15 10:00:00")
        Dim Task As New Sdk.Task("ann", "Build the login page", Project)
        Project.ModifyDescription("New")
        Project.AssignTask(Task)
        Dim Copy As IProject = CType(Project.Clone(), IProject)
        Assert.NotSame(Project, Copy)
        Assert.Equal({"Website", "New", "2026-12-15 10:00:00"}, {Copy.Name, Copy.Description, Copy.Created})
        Assert.Same(Task, Copy.CurrentTask)
    End Sub

End Class
