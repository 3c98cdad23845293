Namespace BusinessLayer

    ''' <summary>
    ''' Values shared by the form and the data classes for one run of the loader.
    ''' </summary>
    Public NotInheritable Class ETLSharedClass

        Private Sub New()
        End Sub

        Public Shared ConnString As String
        Public Shared UserID As Integer
        ''' <summary>
        ''' The default target of new user defined data.
        ''' </summary>
        Public Shared LoginSchool As Integer
        ''' <summary>
        ''' The default extension table of new user defined fields.
        ''' </summary>
        Public Shared UDFTYPEID As Integer
        ''' <summary>
        ''' The highest sort order seen by the last user defined data load.
        ''' </summary>
        Public Shared SORTORDER As Integer

        ''' <summary>
        ''' The sort order that follows SORTORDER.
        ''' </summary>
        Public Shared Function GetNextSortOrder() As Integer
            Return SORTORDER + 1
        End Function

    End Class

End Namespace
