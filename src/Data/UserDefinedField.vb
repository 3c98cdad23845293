' Represents one user-defined field that tracks its own edits and saves itself through stored
' procedures. Each property setter ignores a value equal to the current one and otherwise raises
' NotifyPropertyChanged. Setting the id also clears the new flag. The Internal overrides each open
' a SqlDataAccessLayer that can join an existing transaction, and they commit only after the
' procedure reports success. Updates send both the current values and the snapshot held in
' LoadedData. RestoreOriginalValues writes the backing fields directly, so it raises no
' notifications.
Imports CorporateOrganizerOperationValueLoader.BusinessLayer

Namespace Data
''' <summary>
''' The UserDefinedField class represents a single data object on which CRUD
''' functionalities can be performed.
''' </summary>
Public NotInheritable Class UserDefinedField
	Inherits EditableDataType
	Implements ISortable

#Region " Constructor(s)/Factory methods "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Public class properties "

    ''' <summary>
    ''' Gets or sets the PrimaryKey of this object.
    ''' </summary>
    Public Overrides Property PrimaryKey() As Integer
        Get
            ' PrimaryKey only forwards to UserDefinedFieldId, so setting it runs that setter,
            ' including the change notification and SetNewFlag(False).
            Return UserDefinedFieldId
        End Get
        Set(ByVal value As Integer)
            UserDefinedFieldId = value
        End Set
    End Property

#End Region

#Region " Public class properties (DBMapped) "

	Private _userDefinedFieldId As Integer

	''' <summary>
	''' Gets or sets the UserDefinedFieldId of this UDF object.
	''' The field is the primary key in the underlying datasource.
	''' </summary>
	Public Property UserDefinedFieldId() As Integer
		Get
			Return _userDefinedFieldId
		End Get
		Set(ByVal value As Integer)
			' SetNewFlag(False) runs only on a real change: assigning 0 to a fresh object whose id
			' is already 0 leaves it flagged as new.
			If Not value.Equals(_userDefinedFieldId) Then
				_userDefinedFieldId = value
				NotifyPropertyChanged("UserDefinedFieldId")
				Me.SetNewFlag(False)
			End If
		End Set
	End Property


	''' <summary>
	''' The default type id comes from ETLSharedClass.UDFTYPEID when the instance is constructed.
	''' </summary>
	Private _userDefinedExTId As Integer = ETLSharedClass.UDFTYPEID

	''' <summary>
	''' Gets or sets the UserDefinedExTId of this object.
	''' </summary>
	Public Property UserDefinedExTId() As Integer
		Get
			Return _userDefinedExTId
		End Get
		Set(ByVal value As Integer)
			If Not value.Equals(_userDefinedExTId) Then
				_userDefinedExTId = value
				NotifyPropertyChanged("UserDefinedExTId")
			End If
		End Set
	End Property

	Private _description As String = ""

	''' <summary>
	''' Gets or sets the Description of the UDF.
	''' </summary>
	Public Property Description() As String
		Get
			Return _description
		End Get
		Set(ByVal value As String)
			' Nothing is turned into an empty string, so Description is never Nothing, whereas
			' DataClass and ToolTip reject Nothing outright.
			If value Is Nothing Then value = ""
			If Not value.Equals(_description) Then
				_description = value
				NotifyPropertyChanged("Description")
			End If
		End Set
	End Property

	Private _dataClass As String = ""

	''' <summary>
	''' Gets or sets the DataClass of the UDF.
	''' </summary>
	Public Property DataClass() As String
		Get
			Return _dataClass
		End Get
		Set(ByVal value As String)
			' Rejecting Nothing here keeps value.Equals below from failing and keeps the field
			' non-null for the insert and update parameters.
			If value Is Nothing Then Throw New ArgumentNullException
			If Not value.Equals(_dataClass) Then
				_dataClass = value
				NotifyPropertyChanged("DataClass")
			End If
		End Set
	End Property


	''' <summary>
	''' ETLSharedClass.GetNextSortOrder is called once for every instance created, including
	''' instances about to be filled by InternalRead or RestoreOriginalValues.
	''' </summary>
	Private _sortOrder As Integer = ETLSharedClass.GetNextSortOrder

	''' <summary>
	''' Gets or sets the SortOrder of the user defined field.  
	''' </summary>
	Public Property SortOrder() As Integer Implements ISortable.SortOrder
		Get
			Return _sortOrder
		End Get
		Set(ByVal value As Integer)
			If Not value.Equals(_sortOrder) Then
				_sortOrder = value
				NotifyPropertyChanged("SortOrder")
			End If
		End Set
	End Property

	Private _toolTip As String = ""
	''' <summary>
	''' Gets or sets the ToolTip of the user defined field.
	''' </summary>
	Public Property ToolTip() As String
		Get
			Return _toolTip
		End Get
		Set(ByVal value As String)
			If value Is Nothing Then Throw New ArgumentNullException
			If Not value.Equals(_toolTip) Then
				_toolTip = value
				NotifyPropertyChanged("ToolTip")
			End If
		End Set
	End Property

	Private _active As Boolean = True

	''' <summary>
	''' This boolean determines whether this UDF is user-selectable (Active = true) or
	''' not visible to the user (Active = false).
	''' </summary>
	Public Property Active() As Boolean
		Get
			Return _active
		End Get
		Set(ByVal value As Boolean)
			If Not value.Equals(_active) Then
				_active = value
				NotifyPropertyChanged("Active")
			End If
		End Set
	End Property

#End Region

#Region " Internal implementations "

    Protected Overrides Sub InternalDelete(ByVal existingTransaction As System.Data.SqlClient.SqlTransaction)
        Using dal As SqlDataAccessLayer = New SqlDataAccessLayer
            dal.CreateConnection(DatabaseHelper.GetConnectionString, existingTransaction)
            ' The work runs in a transaction started on a connection that may belong to the
            ' caller's existingTransaction, and CommitTransaction is reached only if no exception
            ' is thrown first.
            dal.BeginTransaction()
            dal.Query = "G_UserDefinedField_DeleteCascading"
            dal.AddParameter("@UserDefinedFieldID", UserDefinedFieldId)
            Dim result As Integer = dal.ExecuteNonQuery()
            ' Zero affected rows is treated as a concurrency failure; the exception skips
            ' CommitTransaction, and the Using block still disposes the data access layer.
            If (result = 0) Then
                Throw New System.Data.DBConcurrencyException
            End If
            dal.CommitTransaction()
        End Using
    End Sub

    Protected Overrides Sub InternalInsert(ByVal existingTransaction As System.Data.SqlClient.SqlTransaction)
        Using dal As SqlDataAccessLayer = New SqlDataAccessLayer
            dal.CreateConnection(DatabaseHelper.GetConnectionString, existingTransaction)
            dal.BeginTransaction()
            dal.Query = "G_UserDefinedField_Insert"
            dal.AddParameter("@UserDefinedExTId", UserDefinedExTId)
            dal.AddParameter("@Description", Description)
            dal.AddParameter("@DataClass", DataClass)
            dal.AddParameter("@SortOrder", SortOrder)
            dal.AddParameter("@ToolTip", ToolTip)
            dal.AddParameter("@Active", Active)

            ' The new id returned by the procedure is assigned through the property, so the object
            ' raises UserDefinedFieldId and leaves the new state, provided the id differs from the
            ' current value.
            Me.UserDefinedFieldId = dal.ExecuteScalarInt()
            dal.CommitTransaction()
        End Using
    End Sub

    Protected Overrides Sub InternalRead()
        Using dal As SqlDataAccessLayer = New SqlDataAccessLayer
            dal.CreateConnection(DatabaseHelper.GetConnectionString)
            dal.Query = "G_UserDefinedField_Read"
            dal.AddParameter("@UserDefinedFieldID", UserDefinedFieldId)
            Using dt As DataTable = dal.ExecuteDataTable
                ' Fields are filled only when exactly one row comes back; zero or several rows
                ' leave the object unchanged. Each assignment goes through its setter and raises
                ' notifications, and DirectCast fails if a column holds DBNull.
                If Not (dt Is Nothing) AndAlso (dt.Rows.Count = 1) Then
                    Me.UserDefinedExTId = DirectCast(dt.Rows(0)("UserDefinedExTID"), Integer)
                    Me.Description = DirectCast(dt.Rows(0)("Description"), String)
                    Me.DataClass = DirectCast(dt.Rows(0)("DataClass"), String)
                    Me.SortOrder = DirectCast(dt.Rows(0)("SortOrder"), Integer)
                    Me.ToolTip = DirectCast(dt.Rows(0)("ToolTip"), String)
                    Me.Active = DirectCast(dt.Rows(0)("Active"), Boolean)
                End If
            End Using
        End Using
    End Sub

    Protected Overrides Sub InternalUpdate(ByVal existingTransaction As System.Data.SqlClient.SqlTransaction)
        ' LoadedData is expected to hold the values as they were last loaded; they are cast back
        ' to this type to supply the original parameters below.
        Dim orig As UserDefinedField = CType(LoadedData, UserDefinedField)
        Using dal As SqlDataAccessLayer = New SqlDataAccessLayer
            dal.CreateConnection(DatabaseHelper.GetConnectionString, existingTransaction)
            dal.BeginTransaction()

            ' Update the data
            dal.Query = "G_UserDefinedField_Update"
            dal.AddParameter("@UserDefinedFieldId", UserDefinedFieldId)
            dal.AddParameter("@UserDefinedExTId", UserDefinedExTId)
            dal.AddParameter("@Description", Description)
            dal.AddParameter("@DataClass", DataClass)
            dal.AddParameter("@SortOrder", SortOrder)
            dal.AddParameter("@ToolTip", ToolTip)
            dal.AddParameter("@Active", Active)

            ' add original values for optimistic concurrency
            dal.AddParameter("@originalUserDefinedExTId", orig.UserDefinedExTId)
            ' These originals pair with the current values above, so the procedure receives the
            ' state before and after the edit.
            dal.AddParameter("@originalDescription", orig.Description)
            dal.AddParameter("@originalDataClass", orig.DataClass)
            dal.AddParameter("@originalSortOrder", orig.SortOrder)
            dal.AddParameter("@originalToolTip", orig.ToolTip)
            dal.AddParameter("@originalActive", orig.Active)

            Dim result As Integer = dal.ExecuteNonQuery()
            ' Zero affected rows is treated as a conflict. For example, if the stored Description
            ' no longer matches orig.Description, no row is updated, the exception is thrown and
            ' nothing is committed.
            If (result = 0) Then
                Throw New System.Data.DBConcurrencyException
            End If
            dal.CommitTransaction()
        End Using

    End Sub

    Protected Overrides Sub RestoreOriginalValues(ByVal obj As Object)
        ' Nothing is ignored silently, while an object of another type throws
        ' InvalidCastException.
        If obj Is Nothing Then
            Return
        End If

        If Not TypeOf obj Is UserDefinedField Then
            Throw New System.InvalidCastException
        End If

        Dim item As UserDefinedField = CType(obj, UserDefinedField)

        ' Backing fields are copied directly, bypassing the setters, so no change notifications
        ' fire and the new flag is not touched.
        Me._userDefinedFieldId = item._userDefinedFieldId
        Me._userDefinedExTId = item._userDefinedExTId
        Me._description = item._description
        Me._dataClass = item._dataClass
        Me._sortOrder = item._sortOrder
        Me._toolTip = item._toolTip
        Me._active = item._active

        ' The source's original snapshot becomes this object's LoadedData, so a later
        ' InternalUpdate compares against the same originals as the source did.
        Me.StoreLoadedData(item.m_originallyLoadedData)
    End Sub

#End Region

#Region " Public overrides "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        ' Any non-null object of another type throws InvalidCastException instead of returning
        ' False.
        If Not TypeOf obj Is UserDefinedField Then
            Throw New System.InvalidCastException
        End If

        Dim item As UserDefinedField = CType(obj, UserDefinedField)

        ' All seven fields must match, so two objects with the same id but different descriptions
        ' compare unequal.
        Return ((Me.UserDefinedFieldId = item.UserDefinedFieldId) AndAlso _
            (Me.UserDefinedExTId = item.UserDefinedExTId) AndAlso _
            (Me.Description = item.Description) AndAlso _
            (Me.DataClass = item.DataClass) AndAlso _
            (Me.SortOrder = item.SortOrder) AndAlso _
            (Me.ToolTip = item.ToolTip) AndAlso _
            (Me.Active = item.Active))
    End Function

#End Region

End Class
End Namespace
