Namespace BELLERO
    ' One row of the Report list; the GridView columns bind Alert and Description.
    Public Class ListViewItemTemplate
        Public Property Alert As String
        Public Property Description As String
    End Class
End Namespace
