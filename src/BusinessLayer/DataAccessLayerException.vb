Namespace BusinessLayer

    ''' <summary>
    ''' A SqlException as SqlDataAccessLayer.TranslateException reports it.
    ''' </summary>
    Public Class DataAccessLayerException
        Inherits Exception

        ''' <summary>
        ''' This is the only constructor, so every instance carries both a message and the exception
        ''' it wraps. Each subclass below forwards both to it unchanged.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    ''' <summary>
    ''' The server could not be reached or refused the login.
    ''' </summary>
    Public Class DataAccessLayerLoginException
        Inherits DataAccessLayerException

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    ''' <summary>
    ''' Like the other subclasses here, this adds no members to DataAccessLayerException. A Catch
    ''' for the base type therefore catches it too, and only the type itself tells the cases apart.
    ''' </summary>
    Public Class DataAccessLayerForeignKeyException
        Inherits DataAccessLayerException

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    Public Class DataAccessLayerUniqueConstraintException
        Inherits DataAccessLayerException

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

    ''' <summary>
    ''' Catch this type ahead of DataAccessLayerException, or the base handler will take it first.
    ''' </summary>
    Public Class DataAccessLayerDeadLockException
        Inherits DataAccessLayerException

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
