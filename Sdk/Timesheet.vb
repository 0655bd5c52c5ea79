Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports Interfaces

Public Enum SquirrelMessageBoxButtons
    OKCANCEL = 1
    YESNO = 2
    OK = 3
    NO = 4
    CANCEL = 5
    YES = 6
End Enum

Public Class Timesheet
    Implements ITimesheet

    Private pAssignedProjects As New ArrayList
    Private pStorage As IStorage
    Private pCreated As String
    Private pSaved As Boolean
    Private pName As String
    Private pSquirrel As ISquirrel
    Private pDeletableProjects As New ArrayList
    Private pTodoList As String

    ''' <summary>
    ''' Timesheet constructor
    ''' </summary>
    Public Sub New(ByVal Storage As IStorage, ByVal SquirrelClient As ISquirrel)
        pStorage = Storage
        pCreated = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        ' Name returns pCreated, so this stores the creation timestamp set on the line above. Keep
        ' this after that assignment, or pName is Nothing.
        pName = Name
        pSquirrel = SquirrelClient
    End Sub

    ''' <summary>
    ''' Creates a timesheet with the given name
    ''' </summary>
    ''' <param name="Storage">The storage of the application</param>
    ''' <param name="name">Name of the timesheet</param>
    Public Sub New(ByVal Storage As IStorage, ByVal name As String, ByVal SquirrelClient As ISquirrel)
        pStorage = Storage
        ' The given name goes into pCreated, so Name and TimeCreated both return it and storage
        ' rows are keyed by it.
        pCreated = name

        pSquirrel = SquirrelClient
    End Sub

    ''' <summary>
    ''' Assigns a TodoList to the timesheet
    ''' </summary>
    Public Sub AssignTodoList(ByVal List As String) Implements Interfaces.ITimesheet.AssignTodoList
        pTodoList = List
    End Sub

    ''' <summary>
    ''' Marks a project as deleted and adds it to the deletable projects
    ''' </summary>
    Public Sub AssignProjectAsDeleted(ByVal project As IProject) Implements Interfaces.ITimesheet.AssignProjectAsDeleted
        ' The flag is set on the caller's own instance. ArrayList.Add does not check for
        ' duplicates, so marking the same project twice lists it twice.
        project.Deleted = True
        pDeletableProjects.Add(project)
    End Sub

    ''' <summary>
    ''' Assigns a copy of a project to the timereport
    ''' </summary>
    Public Sub AssignProject(ByVal project As IProject) Implements Interfaces.ITimesheet.AssignProject
        ' The list holds whatever Clone returns, not the caller's instance.
        pAssignedProjects.Add(project.Clone())
    End Sub

    ''' <summary>
    ''' Returns the name of the Timesheet
    ''' </summary>
    Public ReadOnly Property Name() As String Implements Interfaces.ITimesheet.Name
        Get
            Return pCreated
        End Get
    End Property

    ''' <summary>
    ''' Returns the Todo list of the Timesheet
    ''' </summary>
    Public ReadOnly Property TodoList() As String Implements Interfaces.ITimesheet.TodoList
        Get
            Return pTodoList
        End Get
    End Property

    ''' <summary>
    ''' Returns the time the timesheet was created
    ''' </summary>
    Public ReadOnly Property TimeCreated() As String Implements Interfaces.ITimesheet.TimeCreated
        Get
            Return pCreated
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of ArrayList elements containing the projects
    ''' </summary>
    Public ReadOnly Property AssignedProjects() As ArrayList Implements Interfaces.ITimesheet.AssignedProjects
        Get
            ' This returns the live list, so a caller's Add or Remove changes this timesheet.
            Return pAssignedProjects
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of exportable projects containing task of tracked times
    ''' </summary>
    Public ReadOnly Property ExportableProjects() As Interfaces.IExportableProjectCollection Implements Interfaces.ITimesheet.ExportableProjects
        Get
            ' This calls CollectExportableProjects on every read, so repeated reads can give
            ' different collections.
            Return pSquirrel.CollectExportableProjects()
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of deletable projects
    ''' </summary>
    Public ReadOnly Property DeleteTableProjects() As ArrayList Implements Interfaces.ITimesheet.DeleteTableProjects
        Get
            ' This returns the live list, the same one AssignProjectAsDeleted appends to.
            Return pDeletableProjects
        End Get
    End Property

    ''' <summary>
    ''' Exports the current timesheet
    ''' </summary>
    ''' <param name="type">The type to export to</param>
    ''' <param name="Projects">The projects to export</param>
    Public Sub Export(ByVal type As ExportType, ByVal Projects As IExportableProjectCollection, Optional ByVal chart As Image = Nothing) Implements ITimesheet.Export
        Dim FileFilter As New ExportFilefilter(type)
        PreserveToFile(Projects, FileFilter, chart)
    End Sub

    ''' <summary>
    ''' Exports the current projects into a daily report
    ''' </summary>
    ''' <param name="Projects">The projects to export</param>
    ''' <param name="FileFilter">The file filter of the export type</param>
    ''' <param name="chart">Chart passed to the Excel export</param>
    Private Sub PreserveToFile(ByVal Projects As IExportableProjectCollection, ByVal FileFilter As ExportFilefilter, Optional ByVal chart As Image = Nothing)
        Dim Dialog As New SaveFileDialog

        ' The name has no extension. SaveFileDialog appends the extension of the selected filter
        ' by default.
        Dialog.FileName = DateTime.Now.ToString("yyyy-MM-dd")
        Dialog.Title = "Save As"
        Dialog.Filter = FileFilter.Filter

        ' Cancelling the dialog writes nothing and shows no message.
        If Dialog.ShowDialog = DialogResult.OK Then
            Dim Preserver As New TimesheetPreserver(Me)

            ' An export type with no case here writes no file.
            Select Case FileFilter.ExportType
                Case ExportType.Ascii
                    Preserver.PreserveToAscii(Dialog.FileName, Projects)
                Case ExportType.Html
                    Preserver.PreserveToHtml(Dialog.FileName, Projects)
                Case ExportType.Excel
                    Preserver.PreserveToExcel(Dialog.FileName, Projects, chart)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Preserves the timesheet in the Storage
    ''' </summary>
    Public Sub Save() Implements ITimesheet.Save
        Dim Preserver As New TimesheetPreserver(Me)

        Preserver.PreserveToStorage(pStorage)
    End Sub

    Public Class TimesheetPreserver
        Private pTimesheet As ITimesheet

        Public Sub New(ByVal Timesheet As Timesheet)
            pTimesheet = Timesheet
        End Sub

        ''' <summary>
        ''' pTimesheet stays Nothing here, so only instances built with the other constructor can
        ''' call PreserveToStorage.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Preserves the timesheet in the Storage
        ''' </summary>
        Public Sub PreserveToStorage(ByVal Storage As IStorage)
            ' The timesheet record is created before its task rows and the to-do list. Keep this
            ' order so the rows have a timesheet to belong to.
            Storage.CreateTimesheeetToStorage(pTimesheet)
            Dim Project As Project

            ' Project is declared as the concrete Project class, so any collection item of another
            ' IProject type throws InvalidCastException here. Each pass of this loop saves one row
            ' holding only the project's CurrentTask.
            For Each Project In pTimesheet.ExportableProjects.AvailableProjects
                Storage.SaveTimesheet(pTimesheet.Name, _
                                      Project.CurrentTask.TaskDate, _
                                      Project.CurrentTask.Username, _
                                      Project.CurrentTask.AssignedProject.Name, _
                                      Project.CurrentTask.Duration, _
                                      Project.CurrentTask.Description)
            Next

            Storage.SaveTimesheetTodoList(pTimesheet)
        End Sub

        ''' <summary>
        ''' Exports the report to Ascii
        ''' </summary>
        ''' <param name="Filename">The file to use for the export</param>
        ''' <param name="Projects">The projects to export into a custom report</param>
        Public Sub PreserveToAscii(ByVal Filename As String, ByVal Projects As IExportableProjectCollection)
            Dim Writer As StreamWriter = Nothing
            Dim Total As OverviewBase
            Dim Project As Project

            ' Only IOException is caught here. Any other exception reaches the caller, unlike the
            ' HTML and Excel exports.
            Try
                Writer = New StreamWriter(Filename)
                ' WriteLine adds its own line break after the two NewLines, so the header is
                ' followed by two blank lines.
                Writer.WriteLine("Timesheet generated by Squirrel. " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & ControlChars.NewLine & ControlChars.NewLine)

                For Each Project In Projects.AvailableProjects
                    Writer.WriteLine(Project.CurrentTask.TaskDate & ControlChars.Tab & Project.CurrentTask.Username _
                    & ControlChars.Tab & Project.CurrentTask.AssignedProject.Name & ControlChars.Tab & Project.CurrentTask.Duration _
                    & ControlChars.Tab & Project.CurrentTask.Description)
                Next

                Total = New OverviewBase(Projects)
                ' The leading NewLine leaves a blank line between the last task and the total.
                Writer.WriteLine(ControlChars.NewLine & "Total: " & Total.Total)

            Catch Expt As System.IO.IOException
                Dim MsgBox As New SquirrelMessageBox("Error exporting the timesheet", Expt.Message, SquirrelMessageBoxButtons.OK)
                MsgBox.ToDisplay()
            Finally
                If Writer IsNot Nothing Then Writer.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Exports the report to Html
        ''' </summary>
        ''' <param name="Filename">The file to use for the export</param>
        ''' <param name="Projects">The projects to export into a custom report</param>
        Public Sub PreserveToHtml(ByVal Filename As String, ByVal Projects As IExportableProjectCollection)
            Dim Writer As StreamWriter
            Dim Creator As HtmlCreator = Nothing
            Dim Total As OverviewBase
            Dim Project As IProject

            Try
                Writer = New StreamWriter(Filename)
                Creator = New HtmlCreator(Writer)

                Creator.AddTag("<html>")
                Creator.AddTag("<head>")
                Creator.AddTag("<title>" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "</title>")
                Creator.AddCustom("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" >")
                Creator.AddTag("</head>")
                Creator.AddTag("<body>")
                Creator.AddTag("<center>")
                Creator.AddTag("<table border=""0"" width=""85%"">")
                ' The five col elements match the five header cells and the five data cells in
                ' each row. Change them together.
                Creator.AddTag("<col align=""left""/><col align=""right""/><col align=""right""/><col align=""right""/><col align=""right""/>")

                ' table header
                Creator.AddTag("<tr>")
                Creator.AddCustom("<th>Date</th><th>Username</th><th>Project</th><th>Duration</th><th>Task description</th>")
                Creator.AddTag("</tr>")

                For Each Project In Projects.AvailableProjects
                    Creator.AddTag("<tr>")
                    Creator.AddCustom("<td>" & Project.CurrentTask.TaskDate & "</td> <td>" & Project.CurrentTask.Username _
                    & "</td><td>" & Project.Name & "</td><td>" & Project.CurrentTask.Duration & "</td><td>" _
                    & Project.CurrentTask.Description & "</td>")
                    Creator.AddTag("</tr>")
                Next

                Creator.AddTag("<tr>")
                Total = New OverviewBase(Projects)
                Creator.AddCustom("<td><br><b>Total: </b>" & Total.Total & "</td>")
                Creator.AddTag("</tr>")
                Creator.AddTag("</table>")
                Creator.AddTag("</center>")
                Creator.AddTag("</body>")
                Creator.AddTag("</html>")

            Catch Expt As System.Exception
                Dim MsgBox As New SquirrelMessageBox("Error exporting the timesheet", Expt.Message, SquirrelMessageBoxButtons.OK)
                MsgBox.ToDisplay()
            Finally
                ' This closes the StreamWriter, which flushes the buffered HTML to the file.
                If Creator IsNot Nothing Then Creator.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Exports the report to Excel
        ''' </summary>
        ''' <param name="Filename">The file to use for the export</param>
        ''' <param name="Projects">The projects to export into a custom report</param>
        Public Sub PreserveToExcel(ByVal Filename As String, ByVal Projects As IExportableProjectCollection, ByVal chart As Image)
            Dim Workbook As XLWorkbook = Nothing
            Dim Worksheet As IXLWorksheet
            Dim Row As Integer
            Dim Project As IProject
            Dim Total As OverviewBase

            Try
                ' This lets pending window messages run, such as repainting after the save dialog
                ' closes, before the workbook is built.
                Application.DoEvents()
                ' Create workbook
                Workbook = New XLWorkbook
                Worksheet = Workbook.Worksheets.Add("Timesheet")
                ' Data starts on row 2 because row 1 holds the header cells set below.
                Row = 2

                Worksheet.Cell("A1").Style.Font.Bold = True
                Worksheet.Cell("B1").Style.Font.Bold = True
                Worksheet.Cell("C1").Style.Font.Bold = True
                Worksheet.Cell("D1").Style.Font.Bold = True
                Worksheet.Cell("E1").Style.Font.Bold = True

                Worksheet.Cell("A1").Value = "Date"
                Worksheet.Cell("B1").Value = "Username"
                Worksheet.Cell("C1").Value = "Project"
                Worksheet.Cell("D1").Value = "Duration"
                Worksheet.Cell("E1").Value = "Task description"

                For Each Project In Projects.AvailableProjects
                    Worksheet.Cell("A" & Row.ToString()).Value = Project.CurrentTask.TaskDate
                    Worksheet.Cell("B" & Row.ToString()).Value = Project.CurrentTask.Username
                    Worksheet.Cell("C" & Row.ToString()).Value = Project.Name
                    Worksheet.Cell("D" & Row.ToString()).Value = Project.CurrentTask.Duration
                    Worksheet.Cell("E" & Row.ToString()).Value = Project.CurrentTask.Description

                    Row = Row + 1
                Next

                ' This skips one row so a blank row separates the tasks from the total. For
                ' example, three projects fill rows 2 to 4, Row is 5 after the loop, and the total
                ' lands on row 6.
                Row = Row + 1
                Worksheet.Cell("A" & Row.ToString()).Style.Font.Bold = True
                Worksheet.Cell("A" & Row.ToString()).Value = "Total:"
                Total = New OverviewBase(Projects)
                Worksheet.Cell("B" & Row.ToString()).Value = Total.Total

                ' Nothing is written to disk until this call, so an exception earlier leaves no
                ' file.
                Workbook.SaveAs(Filename)

            Catch Expt As System.Exception
                Dim MsgBox As New SquirrelMessageBox("Error exporting the timesheet", Expt.Message, SquirrelMessageBoxButtons.OK)
                MsgBox.ToDisplay()
            Finally
                If Workbook IsNot Nothing Then Workbook.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Creates html output
        ''' </summary>
        Private Class HtmlCreator
            Private pWriter As StreamWriter

            ''' <summary>
            ''' Constructor, Writer to write to
            ''' </summary>
            Public Sub New(ByVal writer As StreamWriter)
                pWriter = writer
            End Sub

            ''' <summary>
            ''' Close the stream
            ''' </summary>
            Public Sub Close()
                pWriter.Close()
            End Sub

            ''' <summary>
            ''' Adds a tag like &lt;p&gt;&lt;/p&gt;
            ''' </summary>
            ''' <param name="text">Text inside of the tag</param>
            Public Sub AddTag(ByVal text As String, ByVal tag As String)
                ' This wraps text in an opening and closing tag. For example, AddTag("Hi", "p")
                ' writes <p>Hi</p>.
                pWriter.WriteLine("<" & tag & ">" & text & "</" & tag & ">")
            End Sub

            ''' <summary>
            ''' Adds a tag like &lt;p&gt;
            ''' </summary>
            Public Sub AddTag(ByVal tag As String)
                ' The argument is written verbatim with no brackets added, so callers pass the
                ' whole tag, such as "<tr>".
                pWriter.WriteLine(tag)
            End Sub

            ''' <summary>
            ''' Writes a custom value
            ''' </summary>
            Public Sub AddCustom(ByVal value As String)
                pWriter.WriteLine(value)
            End Sub

            Public Sub AddStyleCode(ByVal code As String)
            End Sub
        End Class
    End Class

End Class
