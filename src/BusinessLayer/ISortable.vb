Namespace BusinessLayer

    ''' <summary>
    ''' A record with a display order.
    ''' </summary>
    Public Interface ISortable

        Property SortOrder() As Integer

    End Interface

End Namespace
