''' <summary>
''' Turns an export type into a file-dialog filter string in the Windows Forms "label|pattern" form,
''' and keeps the type alongside it.
''' </summary>
Public Class ExportFilefilter
    Private pFilter As String
    Private pType As Interfaces.ExportType
    Public Sub New(Type As Interfaces.ExportType)
        ' A type not listed here leaves the filter as Nothing, but the type is still stored.
        Select Case Type
            Case Interfaces.ExportType.Ascii
                pFilter = "Text files(*.txt)|*.txt"
            Case Interfaces.ExportType.Excel
                pFilter = "Excel files(*.xlsx)|*.xlsx"
            Case Interfaces.ExportType.Html
                pFilter = "Html files(*.html)|*.html"
        End Select
        pType = Type
    End Sub
    Public ReadOnly Property Filter() As String
        Get
            Return pFilter
        End Get
    End Property
    Public ReadOnly Property ExportType As Interfaces.ExportType
        Get
            Return pType
        End Get
    End Property
End Class
