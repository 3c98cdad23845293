Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace BusinessLayer
''' <summary>
''' Data access layer class which fully encapsulates one connection or
''' transaction.  Instantiate a new DataAccessLayer object to use data
''' access functions.
''' </summary>
Public NotInheritable Class SqlDataAccessLayer
    Implements IDisposable
    Implements ICloneable

    ''' <summary>
    ''' A shallow copy made by Clone shares this command, connection and adapter with the original,
    ''' so disposing either one affects both.
    ''' </summary>
    Private _dbConnection As SqlConnection
    Private _dbCommand As SqlCommand
    Private _dbAdapter As SqlDataAdapter
    Private _connectionOpened As Boolean
    Private _startNewTransaction As Boolean
    Private _isDisposed As Boolean
    Private _disableSqlInjectionChecks As Boolean
    Private _regExObj As Regex

    ''' <summary>
    ''' This start time is set in Prepare and read in TraceResult to report how long each execute
    ''' call took.
    ''' </summary>
    Private Shared _callDurationBegin As DateTime

    Public Shared ReadOnly TraceSource As TraceSource = New TraceSource("DataAccessLayer")
    ''' <summary>
    ''' Event ids are shared by every instance so that trace entries from different calls get
    ''' distinct ids until the counter wraps.
    ''' </summary>
    Private Shared _eventId As Integer = 0

    ' Shared, these lists should only be created once in the entire application and should not ever change.
    Private Shared ReadOnly RetryErrorNumbers As List(Of Integer) = New List(Of Integer)(New Integer() {1608, 10008, 10010, 10018, 10025, 10053, 10054, 10058, 17824, 17825, 17832})
    Private Shared ReadOnly RetryWithModificationErrorNumbers As List(Of Integer) = New List(Of Integer)(New Integer() {11001})

    Private Const DefaultCommandTimeout As Integer = 300 ' default is 5 minutes
    Private ReadOnly _maxRetries As Integer = 3
    Private ReadOnly _delayBase As Double = 15
    Private _hasFailoverPartner As Boolean = False

#Region "Property Definitions"
    ''' <summary>
    ''' Stored procedure name used by this instance of the DataAccessLayer.
    ''' </summary>
    Public Property Query() As String
        Get
            ' The getter throws until CreateConnection has created the command.
            CheckCommand()
            Return _dbCommand.CommandText
        End Get
        Set(ByVal value As String)
            CheckCommand()
            _dbCommand.CommandText = value
            ' Stored procedure with a 300 second timeout is the default, and the text check below
            ' may override both.
            _dbCommand.CommandType = CommandType.StoredProcedure
            _dbCommand.CommandTimeout = DefaultCommandTimeout ' 5 minute timeout default

            ' Mark commands that appear to represent text queries as 'Text' to prevent
            ' any attempts at using stored procedures (with SPs, all parameters passed to SQL will
            ' be wrapped in tick marks to avoid SQL injection) and use a 3 minute command timeout.
            If value IsNot Nothing AndAlso value.Length > 6 Then
                Select Case value.Substring(0, 6).ToUpper()
                    Case "SELECT", "INSERT", "UPDATE", "DELETE", "BEGIN "
                        _dbCommand.CommandType = CommandType.Text
                        _dbCommand.CommandTimeout = 180
                End Select
            End If

            ' Clear out the parameters collection, now that we've moved on to a new stored proc
            Parameters.Clear()
        End Set
    End Property

    ''' <summary>
    ''' Command timeout in seconds.
    ''' </summary>
    ''' <remarks>
    ''' Minimum value is 0, default command timeout is 300 seconds.
    ''' </remarks>
    Public Property Timeout() As Integer
        Get
            CheckCommand()
            Return _dbCommand.CommandTimeout
        End Get
        Set(ByVal value As Integer)
            ' A value of 0 means SqlCommand waits without limit.
            If value < 0 Then
                Throw New ArgumentOutOfRangeException
            End If

            CheckCommand()
            _dbCommand.CommandTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a reference to the SqlCommand object.
    ''' </summary>
    Public ReadOnly Property Command() As SqlCommand
        Get
            Return _dbCommand
        End Get
    End Property

    ''' <summary>
    ''' Returns a reference to the SqlConnection object
    ''' </summary>
    Public ReadOnly Property Connection() As SqlConnection
        Get
            CheckConnection()
            Return _dbConnection
        End Get
    End Property

    ''' <summary>
    ''' Use or replace an existing transaction when using this command object.
    ''' </summary>
    ''' <remarks>
    ''' If an existing SqlTransaction object is passed in, the Connection for the
    ''' transaction will automatically be added to the DAL object.
    ''' </remarks>
    Public Property Transaction() As SqlTransaction
        Get
            CheckCommand()
            Return _dbCommand.Transaction
        End Get
        Set(ByVal value As SqlTransaction)
            CheckCommand()
            _dbCommand.Transaction = value
        End Set
    End Property

    ''' <summary>
    ''' Collection of parameters for the stored procedure.
    ''' </summary>
    Public ReadOnly Property Parameters() As SqlParameterCollection
        Get
            CheckCommand()
            Return _dbCommand.Parameters
        End Get
    End Property

    ''' <summary>
    ''' Disable SQL injection checks for all parameters passed into the data access layer.
    ''' </summary>
    Public Property DisableSQLInjectionChecks() As Boolean
        Get
            Return _disableSqlInjectionChecks
        End Get
        Set(ByVal value As Boolean)
            _disableSqlInjectionChecks = value
        End Set
    End Property
#End Region

#Region "Object Constructor"
    ''' <summary>
    ''' Constructs a new SqlDataAccessLayer object.
    ''' </summary>
    Public Sub New()
        _dbConnection = Nothing
        _dbCommand = Nothing
        _dbAdapter = Nothing
        _connectionOpened = False
        _startNewTransaction = False
        _disableSqlInjectionChecks = False
        _isDisposed = False
        _regExObj = Nothing
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Creates the connection for the current data access layer object.
    ''' </summary>
    Public Sub CreateConnection(ByVal connString As String)
        CreateConnection(connString, Nothing)
    End Sub

    ''' <summary>
    ''' Creates the connection for the current data access layer object.
    ''' </summary>
    ''' <param name="connString">Connection string.</param>
    Public Sub CreateConnection(ByVal connString As String, ByVal existingTransaction As SqlTransaction)
        If connString Is Nothing Then Throw New ArgumentNullException
        If connString.Length = 0 Then Throw New ArgumentOutOfRangeException

        ' A transaction whose Connection is Nothing has already been committed or rolled back. It
        ' is dropped so that a new connection is created from connString.
        If existingTransaction IsNot Nothing AndAlso existingTransaction.Connection Is Nothing Then
            existingTransaction = Nothing
        End If

        ' When an external transaction is joined, this object does not own it. BeginTransaction,
        ' CommitTransaction and RollbackTransaction then do nothing, and the caller must finish
        ' the transaction.
        _startNewTransaction = (existingTransaction Is Nothing)

        ' connString is only validated here and is not used when a live transaction is supplied,
        ' because the command joins that transaction's connection.
        If existingTransaction IsNot Nothing Then
            _dbConnection = existingTransaction.Connection
        Else
            _dbConnection = New SqlConnection(connString)
        End If

        _hasFailoverPartner = Not String.IsNullOrEmpty(New SqlConnectionStringBuilder(_dbConnection.ConnectionString).FailoverPartner)
        ' CommandText stays Nothing until Query is set.
        _dbCommand = New SqlCommand(Nothing, _dbConnection, existingTransaction)
        _dbCommand.CommandTimeout = DefaultCommandTimeout
        _dbCommand.CommandType = CommandType.StoredProcedure
    End Sub

    ''' <summary>
    ''' Add a param with a given name and value.
    ''' </summary>
    ''' <param name="parameterName">Parameter's string identifier.</param>
    ''' <param name="value">Parameter value.</param>
    Public Function AddParameter(ByVal parameterName As String, ByVal value As Object) As SqlParameter
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException

        Dim param As SqlParameter = New SqlParameter(parameterName, value)
        ' The check is made only for string values on text commands. Prepare checks every
        ' text-command parameter again before execution, so values changed after adding are
        ' covered too.
        If value IsNot Nothing AndAlso TypeOf (value) Is String Then
            If _dbCommand.CommandType = CommandType.Text Then
                ValidateValueForSqlInjection(CStr(value))
            End If
        End If
        Parameters.Add(param)

        Return param
    End Function

    ''' <summary>
    ''' Add a param with a given name, data type and size.
    ''' </summary>
    ''' <param name="parameterName">Parameter's string identifier.</param>
    ''' <param name="dbType">Parameter's data type.</param>
    ''' <param name="size">Size of parameter.</param>
    ''' <param name="direction">Direction of parameter.</param>
    Public Function AddParameter(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal size As Integer, ByVal direction As ParameterDirection) As SqlParameter
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If parameterName Is Nothing Then Throw New ArgumentNullException
        If parameterName.Length = 0 Then Throw New ArgumentOutOfRangeException

        Dim param As SqlParameter = New SqlParameter(parameterName, dbType)
        param.Direction = direction
        ' A size of 0 or less leaves Size unset.
        If size > 0 Then param.Size = size
        Parameters.Add(param)

        Return param
    End Function

    ''' <summary>
    ''' Add a param with a given name, data type, size, and value.
    ''' </summary>
    ''' <param name="value">Parameter value.</param>
    ''' <param name="ParameterName">Parameter's string identifier.</param>
    ''' <param name="DbType">Parameter's data type.</param>
    ''' <param name="size">Size of parameter.</param>
    ''' <param name="direction">Direction of parameter.</param>
    Public Function AddParameter(ByVal parameterName As String,
    ByVal dbType As SqlDbType, ByVal size As Integer,
    ByVal direction As ParameterDirection, ByVal value As Object) As SqlParameter
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException

        Dim param As SqlParameter = AddParameter(parameterName, dbType, size, direction)

        ' Only a Nothing value marks the parameter nullable, and a DBNull value does not.
        If value Is Nothing Then
            param.IsNullable = True
        ElseIf TypeOf value Is String Then
            If _dbCommand.CommandType = CommandType.Text Then
                ValidateValueForSqlInjection(value.ToString())
            End If
        End If
        param.Value = value

        Return param
    End Function

    ''' <summary>
    ''' Open the database connection.
    ''' </summary>
    Public Sub Open()
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If _dbConnection Is Nothing Then Throw New NullReferenceException

        ' _connectionOpened records only opens made here. A connection that was already open, for
        ' example one taken from a joined transaction, is never closed by Close.
        If _dbConnection.State <> ConnectionState.Open Then
            _dbConnection.Open()
            _connectionOpened = True
        End If
    End Sub

    ''' <summary>
    ''' Close the database connection.
    ''' </summary>
    Public Sub Close()
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        ' While any transaction is attached to the command, the connection stays open between
        ' execute calls so that later calls run inside the same transaction.
        If _dbCommand.Transaction IsNot Nothing OrElse Not _connectionOpened Then Return

        _dbConnection.Close()
        _connectionOpened = False
    End Sub

    ''' <summary>
    ''' Throws exception if _dbCommand == null.
    ''' </summary>
    Private Sub CheckCommand()
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If _dbCommand Is Nothing Then Throw New InvalidOperationException("Command object does not exist. Call 'CreateConnection' first.", New NullReferenceException)
    End Sub

    ''' <summary>
    ''' Throws exception if _dbConnection == null
    ''' </summary>
    Private Sub CheckConnection()
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If _dbConnection Is Nothing Then Throw New ApplicationException("Connection object does not exist.  Call 'CreateConnection' first.", New NullReferenceException)
    End Sub
#End Region

#Region "TRANSACTION Support"
    ''' <summary>
    ''' Begins a new transaction.
    ''' </summary>
    ''' <remarks>Throws exception if connection doesn't exist.</remarks>
    Public Sub BeginTransaction()
        CheckConnection()
        CheckCommand()

        If _startNewTransaction Then
            ' A repeated call is a no-op while a live transaction is attached. A completed one,
            ' whose Connection is Nothing, is replaced.
            If _dbCommand.Transaction Is Nothing OrElse _dbCommand.Transaction.Connection Is Nothing Then
                ' SqlConnection.BeginTransaction requires an open connection.
                Open()
                _dbCommand.Transaction = _dbConnection.BeginTransaction()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Begins a new transaction.
    ''' </summary>
    ''' <remarks>Throws exception if connection doesn't exist.</remarks>
    Public Sub BeginTransaction(ByVal iso As IsolationLevel)
        CheckConnection()
        CheckCommand()

        If _startNewTransaction Then
            If _dbCommand.Transaction Is Nothing OrElse _dbCommand.Transaction.Connection Is Nothing Then
                Open()
                _dbCommand.Transaction = _dbConnection.BeginTransaction(iso)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits current transaction.
    ''' </summary>
    Public Sub CommitTransaction()
        ' When the transaction belongs to a caller, this returns without committing.
        If _startNewTransaction Then
            CheckCommand()
            If _dbCommand.Transaction Is Nothing Then
                Throw New InvalidOperationException("Transaction is not in a valid state for this operation.")
            End If

            _dbCommand.Transaction.Commit()
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Rollback current transaction.
    ''' </summary>
    Public Sub RollbackTransaction()
        If _startNewTransaction Then
            CheckCommand()
            ' A transaction that was never begun or is already completed is skipped instead of
            ' throwing, so Dispose can call this unconditionally.
            If _dbCommand.Transaction IsNot Nothing AndAlso _dbCommand.Transaction.Connection IsNot Nothing Then
                _dbCommand.Transaction.Rollback()
            End If

            Close()
        End If
    End Sub
#End Region

#Region "EXECUTION Support"

    ''' <summary>
    ''' Cancel the command.
    ''' </summary>
    Public Sub Cancel()
        CheckCommand()
        _dbCommand.Cancel()
    End Sub

    ''' <summary>
    ''' Execute and return a DataSet.
    ''' </summary>
    Public Function ExecuteDataSet() As DataSet
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Dim result As DataSet = New DataSet
        result.Locale = CultureInfo.InvariantCulture
        ExecuteDataSet(result)
        Return result
    End Function

    ''' <summary>
    ''' Execute and return a DataSet by reference.
    ''' </summary>
    ''' <remarks>
    ''' Note that a TableMapping of "Table" will be used for each table returned from the corresponding stored procedure.
    ''' </remarks>
    Public Function ExecuteDataSet(ByVal existingDataSet As DataSet) As DataSet
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        If existingDataSet Is Nothing Then Throw New ArgumentNullException

        Try
            Prepare("ExecuteDataSet")

            ' The adapter is created once and bound to _dbCommand. Later calls reuse it with
            ' whatever Query and parameters the command holds at that time.
            If _dbAdapter Is Nothing Then
                _dbAdapter = New SqlDataAdapter(_dbCommand)
            End If
            _dbAdapter.Fill(existingDataSet)

            TraceResult(String.Format("# Tables in DataSet = {0}", existingDataSet.Tables.Count))
        Catch ex As SqlException
            Throw TranslateException(ex)
        Finally
            ' Every execute call ends with Close. The connection stays open only while a
            ' transaction is attached.
            Close()
        End Try

        Return existingDataSet
    End Function

    ''' <summary>
    ''' Execute and return a DataTable.
    ''' </summary>
    Public Function ExecuteDataTable() As DataTable
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Try
            Dim result As DataTable

            Prepare("ExecuteDataTable")

            If _dbAdapter Is Nothing Then
                _dbAdapter = New SqlDataAdapter(_dbCommand)
            End If
            result = New DataTable
            result.Locale = CultureInfo.InvariantCulture
            _dbAdapter.Fill(result)

            TraceResult(String.Format("# Rows in DataTable = {0}", result.Rows.Count))

            Return result
        Catch ex As SqlException
            Throw TranslateException(ex)
        Finally
            Close()
        End Try
    End Function

    ''' <summary>
    ''' Executes the command.
    ''' </summary>
    Public Function ExecuteNonQuery() As Integer
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Try
            Prepare("ExecuteNonQuery")

            Dim value As Integer = _dbCommand.ExecuteNonQuery()

            TraceResult(String.Format("RowsAffected = {0}", value))

            Return value
        Catch ex As SqlException
            Throw TranslateException(ex)
        Finally
            Close()
        End Try
    End Function

    ''' <summary>
    ''' Execute and return a DataReader.
    ''' </summary>
    Public Function ExecuteReader() As SqlDataReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    ''' <summary>
    ''' Execute and return a DataReader.
    ''' </summary>
    ''' <param name="behavior">CommandBehavior flags.</param>
    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As SqlDataReader
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        ' CommandBehavior is a flags enum, and IsDefined accepts only single named values.
        ' Combinations such as SequentialAccess Or CloseConnection are rejected here.
        If Not [Enum].IsDefined(GetType(CommandBehavior), behavior) Then Throw New ArgumentOutOfRangeException

        Try
            Prepare("ExecuteReader")

            ' For behaviors other than CloseConnection, the connection is left open for the
            ' returned reader. The caller must close the reader and then call Close or Dispose.
            Dim value As SqlDataReader = _dbCommand.ExecuteReader(behavior)

            TraceResult(String.Format("RecordsAffected = {0}", value.RecordsAffected))

            ' With CloseConnection the returned reader closes the connection, so Close below
            ' leaves it open; it closes it only when no reader was returned.
            If behavior = CommandBehavior.CloseConnection Then _connectionOpened = False
            Return value
        Catch ex As SqlException
            Throw TranslateException(ex)
        Finally
            If behavior = CommandBehavior.CloseConnection Then
                Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Execute and return a scalar.
    ''' </summary>
    Public Function ExecuteScalar() As Object
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Try
            Prepare("ExecuteScalar")

            Dim value As Object = _dbCommand.ExecuteScalar()

            TraceResult(Nothing)

            Return value
        Catch ex As SqlException
            Throw TranslateException(ex)
        Finally
            Close()
        End Try
    End Function

    ''' <summary>
    ''' Execute and returns a boolean scalar.
    ''' </summary>
    Public Function ExecuteScalarBool() As Boolean
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        ' Convert turns a Nothing result into False, and 0 in the two methods below. A DBNull
        ' result throws InvalidCastException.
        Return Convert.ToBoolean(ExecuteScalar(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Execute and returns an integer scalar.
    ''' </summary>
    Public Function ExecuteScalarInt() As Integer
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Return Convert.ToInt32(ExecuteScalar(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Execute and returns a decimal scalar.
    ''' </summary>
    Public Function ExecuteScalarDecimal() As Decimal
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)

        Return Convert.ToDecimal(ExecuteScalar(), CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "IDispose support"
    ''' <summary>
    ''' Dispose of any allocated resources.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose of any allocated resources.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed Then Exit Sub

        If disposing Then
            If _dbCommand IsNot Nothing Then
                ' This should cancel any in-progress transactions so, we'll do it first.
                If _startNewTransaction Then
                    RollbackTransaction()
                End If

                _dbCommand.Dispose()
            End If

            If _connectionOpened AndAlso _startNewTransaction AndAlso _dbConnection IsNot Nothing Then
                If _dbConnection.State <> ConnectionState.Closed Then
                    _dbConnection.Close()
                End If

                _dbConnection.Dispose()
            End If

            If _dbAdapter IsNot Nothing Then
                _dbAdapter.Dispose()
                _dbAdapter = Nothing
            End If
        End If
        ' The object is marked disposed even on the non-disposing path, so every later public call
        ' throws ObjectDisposedException.
        _isDisposed = True
    End Sub
#End Region

#Region "ICloneable support"
    ''' <summary>
    ''' Create and return a shallow copy of the object.
    ''' </summary>
    Protected Function Clone() As Object Implements ICloneable.Clone
        If _isDisposed Then Throw New ObjectDisposedException(Nothing)
        ' Protected in a NotInheritable class, so this is reachable only through ICloneable.
        Return MemberwiseClone()
    End Function
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Validate a value which is being passed into the current data access routine for possible SQL injection characters.
    ''' </summary>
    Private Sub ValidateValueForSqlInjection(ByVal value As String)
        ' Field does not contain any characters
        If String.IsNullOrEmpty(value) Then
            Return
        End If

        If _disableSqlInjectionChecks Then
            Return
        End If

        ' The regex is built lazily on the first text-command string value and then kept for the
        ' life of this instance.
        If _regExObj Is Nothing Then
            _regExObj = New Regex(";*'*(--)*(\057\052)*(\052\057)*(xp_)*", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If

        ' Field contains a combination of characters commonly used for SQL injection.
        If _regExObj.IsMatch(value) Then
            Dim matchCollection As MatchCollection = _regExObj.Matches(value)

            For Each m As Match In matchCollection
                'Field still contains suspicious characters, throw an exception
                If m.Value.Trim() <> String.Empty Then
                    Throw New ArgumentException("Parameter value contains invalid characters.", value)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Translates SqlException into Sql***Exception types.
    ''' </summary>
    Private Function TranslateException(ByVal ex As SqlException) As Exception
        If ex Is Nothing Then Throw New ArgumentNullException("ex")

        TraceSource.TraceEvent(TraceEventType.Error, _eventId, "{0} threw an exception: {1}", Query, ex.ToString)
        TraceSource.TraceEvent(TraceEventType.Error, _eventId, New String("-"c, 20))

        Dim translatedException As Exception = Nothing
        ' Errors numbered 50000 or higher take priority over the number mapping below. If several
        ' are present, the last one in the collection supplies the message.
        For Each err As SqlError In ex.Errors
            If err.Number >= 50000 Then
                translatedException = New DataAccessLayerException(err.Message, ex)
            End If
        Next

        If translatedException Is Nothing Then
            ' Connection and login failures, foreign key conflicts, duplicate keys and deadlocks
            ' get their own types. Everything else becomes the generic DataAccessLayerException.
            Select Case ex.Number
                Case 17, 4060, 18456
                    translatedException = New DataAccessLayerLoginException(ex.Message, ex)
                Case 547
                    translatedException = New DataAccessLayerForeignKeyException(ex.Message, ex)
                Case 2601, 2627
                    translatedException = New DataAccessLayerUniqueConstraintException(ex.Message, ex)
                Case 1205
                    translatedException = New DataAccessLayerDeadLockException(ex.Message, ex)
                Case Else
                    translatedException = New DataAccessLayerException(ex.Message, ex)
            End Select
        End If

        If translatedException Is Nothing Then
            translatedException = New Exception("Unknown data access layer exception.", ex)
        End If

        Return translatedException
    End Function

    ''' <summary>
    ''' Trace preparation for the execution.
    ''' </summary>
    Private Sub Prepare(ByVal executeType As String)
        ' NOTE: If running multiple instances of PnP, you will want to change the starting id to something other than 0.
        ' This avoids trace entry overlap.

        _eventId = _eventId + 1
        ' The counter wraps to 0 after reaching UShort.MaxValue, so the sequence runs 65534,
        ' 65535, 0, 1.
        If _eventId > UShort.MaxValue Then _eventId = 0

        TraceSource.TraceEvent(TraceEventType.Information, _eventId, "{0}: {1}", executeType, Query)
        TraceParameters(True)

        ' Values are validated before the connection is opened, so a rejected value never opens a
        ' connection.
        If _dbCommand.CommandType <> CommandType.StoredProcedure Then
            For Each p As SqlParameter In _dbCommand.Parameters
                ValidateValueForSqlInjection(Convert.ToString(p.Value))
            Next
        End If

        ' The timer starts before Open, so the reported duration includes opening the connection.
        _callDurationBegin = DateTime.UtcNow
        Open()
    End Sub

    ''' <summary>
    ''' Trace out any parameters.
    ''' </summary>
    Private Sub TraceParameters(ByVal input As Boolean)
        If Not TraceSource.Switch.ShouldTrace(TraceEventType.Verbose) OrElse Parameters.Count <= 0 Then Return

        For Each p As SqlParameter In Me.Parameters
            ' The input pass traces Input and InputOutput parameters. The output pass traces
            ' everything except Input, which includes ReturnValue.
            Dim doTrace As Boolean = (p.Direction <> ParameterDirection.ReturnValue AndAlso p.Direction <> ParameterDirection.Output)
            If Not input Then doTrace = (p.Direction <> ParameterDirection.Input)

            If doTrace Then
                TraceSource.TraceEvent(TraceEventType.Verbose, _eventId, "SqlParameter: Name = {0}, Value = '{1}', Type = {2}, Size = {3}", p.ParameterName, p.Value, p.DbType, p.Size)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Trace out any results.
    ''' </summary>
    Private Sub TraceResult(ByVal result As String)
        ' ExecuteScalar passes Nothing, so only the duration lines are written for it.
        If Not String.IsNullOrEmpty(result) Then
            TraceSource.TraceEvent(TraceEventType.Verbose, _eventId, "Result: {0}", result)
        End If

        Dim duration As TimeSpan = DateTime.UtcNow.Subtract(_callDurationBegin)
        TraceSource.TraceEvent(TraceEventType.Information, _eventId, "Duration: {0}ms", duration.TotalMilliseconds)
        TraceSource.TraceEvent(TraceEventType.Information, _eventId, New String("-"c, 20))
        TraceParameters(False)
    End Sub
#End Region
End Class
End Namespace
