Namespace BusinessLayer

    ''' <summary>
    ''' The database connection shared by the data classes, and conversions of columns that may
    ''' hold DBNull.
    ''' </summary>
    Public NotInheritable Class DatabaseHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The connection string, set at startup from the first command-line parameter.
        ''' </summary>
        Public Shared Property DatabaseConnection() As String

        Public Shared Function GetConnectionString() As String
            Return DatabaseConnection
        End Function

        ''' <summary>
        ''' The version of the host database, as its options report it.
        ''' </summary>
        Public Shared Function GetDatabaseVersion() As Version
            Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
                dal.CreateConnection(GetConnectionString())
                dal.Query = "G_Options_GetDatabaseVersion"
                Return New Version(CStr(dal.ExecuteScalar()))
            End Using
        End Function

        Public Shared Function NullableString(ByVal value As Object) As String
            If IsDBNull(value) Then Return Nothing
            Return CStr(value)
        End Function

        ''' <summary>
        ''' DBNull gives Date.MinValue.
        ''' </summary>
        Public Shared Function NullableDate(ByVal value As Object) As Date
            If IsDBNull(value) Then Return Date.MinValue
            Return CDate(value)
        End Function

        Public Shared Function NullableBoolean(ByVal value As Object) As Boolean?
            If IsDBNull(value) Then Return Nothing
            Return CBool(value)
        End Function

        Public Shared Function NullableDecimal(ByVal value As Object) As Decimal?
            If IsDBNull(value) Then Return Nothing
            Return CDec(value)
        End Function

    End Class

End Namespace
