' Maps one row of the types table, found by group name and type description or by id, onto an
' editable object. It also overrides EditableDataType's insert, read, update and delete hooks.
' Property setters store a value and raise a change notification only when it differs. The TypeId
' setter also clears the new flag, so any id assigned by a loader or an insert marks the object as
' existing. Updates send both the current values and the LoadedData snapshot held by the base, and
' treat zero affected rows as a concurrency conflict.
Imports System.Data.SqlClient

Namespace Data
	''' <summary>
	''' Summary description for TypesTable.
	''' </summary>
	Public NotInheritable Class TypesTable
		Inherits EditableDataType
		Implements ISortable

#Region "Single Item Cache"

		''' <summary>
		''' Get a group's ID number based on a known group name and type description.
		''' </summary>
		''' <param name="groupName"></param>
		''' <param name="typeDescription"></param>
		''' <returns>The group's ID number</returns>
		Public Shared Function GetTypesTableID(ByVal groupName As String, ByVal typeDescription As String) As Integer

			' Every failure ends up as a DataException whose message is prefixed with
			' "TypesTable.GetTypesTableID: ", and the inner exception is not kept. This includes
			' the no-result ArgumentException thrown below and a failed cast of a DBNull scalar.
			Try

				Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
					dal.CreateConnection(DatabaseHelper.GetConnectionString())
					dal.Query = "G_TypesTable_ReadByGroupNameAndTypeDescription"
					dal.AddParameter("@GroupName", groupName)
					dal.AddParameter("@TypeDescription", typeDescription)
					Dim ret As Object = dal.ExecuteScalar()
					If Not ret Is Nothing Then
						Return CType(ret, Integer)
					End If
					Throw New ArgumentException("Parameters GroupName=" & groupName & ", TypeDescription=" & typeDescription & " produced no results.")
				End Using

			Catch ex As Exception
				Throw New DataException("TypesTable.GetTypesTableID: " & ex.Message)
			End Try

		End Function


#End Region

#Region "Collection Class"


#End Region

		''' <summary>
		''' Uses the same procedure as GetTypesTableID but maps the whole row. When no row or
		''' several rows match, a fresh default entry is returned (TypeId 0, empty strings, Active
		''' True), so callers must check TypeId rather than expect Nothing. A DBNull in any string
		''' column makes CStr throw. Assigning through the properties raises change notifications,
		''' and a non-zero TypeId clears the new flag.
		''' </summary>
		Public Shared Function LoadByGroupNameAndTypeDescription(ByVal groupName As String, ByVal typeDescription As String) As TypesTable

			Dim entry As New TypesTable

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString())

				dal.Query = "G_TypesTable_ReadByGroupNameAndTypeDescription"
				dal.AddParameter("@GroupName", groupName)
				dal.AddParameter("@TypeDescription", typeDescription)
				Using dt As DataTable = dal.ExecuteDataTable()
					If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
						With entry
							.TypeId = CInt(dt.Rows(0)("TypeId"))
							.GroupName = CStr(dt.Rows(0)("GroupName"))
							.TypeDescription = CStr(dt.Rows(0)("TypeDescription"))
							.SortOrder = CInt(dt.Rows(0)("SortOrder"))
							.Comment = CStr(dt.Rows(0)("Comment"))
							.Active = CBool(dt.Rows(0)("Active"))
							.SysItem = CBool(dt.Rows(0)("SysItem"))
						End With
					End If
				End Using
			End Using

			Return entry
		End Function

		''' <summary>
		''' Uses the same mapping and returns the same default entry as
		''' LoadByGroupNameAndTypeDescription, but looks the row up by id.
		''' </summary>
		Public Shared Function LoadByTID(ByVal tid As Integer) As TypesTable

			Dim entry As New TypesTable

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString())
				dal.Query = "G_TypesTable_ReadByTID"
				dal.AddParameter("@TID", tid)
				Using dt As DataTable = dal.ExecuteDataTable()
					If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
						With entry
							.TypeId = CInt(dt.Rows(0)("TypeId"))
							.GroupName = CStr(dt.Rows(0)("GroupName"))
							.TypeDescription = CStr(dt.Rows(0)("TypeDescription"))
							.SortOrder = CInt(dt.Rows(0)("SortOrder"))
							.Comment = CStr(dt.Rows(0)("Comment"))
							.Active = CBool(dt.Rows(0)("Active"))
							.SysItem = CBool(dt.Rows(0)("SysItem"))
						End With
					End If
				End Using
			End Using

			Return entry

		End Function

#Region "Data Properties"

#Region "Primary Key Data Properties"

		''' <summary>
		''' Forwards to TypeId, so the base class key and the id share one field. Setting the key
		''' also goes through TypeId's change and new-flag logic.
		''' </summary>
		Public Overrides Property PrimaryKey() As Integer
			Get
				Return TypeId
			End Get
			Set(ByVal value As Integer)
				TypeId = value
			End Set
		End Property

		Public Property TypeId() As Integer
			Get
				Return _typeId
			End Get
			Set(ByVal Value As Integer)
				' Only a real change counts. Assigning 0 to a new entry leaves the new flag alone,
				' while assigning 42 stores it, notifies and calls SetNewFlag(False).
				If Not Value.Equals(_typeId) Then
					_typeId = Value
					NotifyPropertyChanged("TypeId")
					SetNewFlag(False)
				End If
			End Set
		End Property

#End Region

		Public Property GroupName() As String
			Get
				Return _groupName
			End Get
			Set(ByVal Value As String)
				' Nothing is rejected, so the field never holds Nothing. The comparison below is
				' ordinal, so changing "Grade" to "grade" counts as a change.
				If Value Is Nothing Then
					Throw New ArgumentNullException()
				End If

				If Not Value.Equals(_groupName) Then
					_groupName = Value
					NotifyPropertyChanged("GroupName")
				End If
			End Set
		End Property

		Public Property TypeDescription() As String
			Get
				Return _typeDescription
			End Get
			Set(ByVal Value As String)
				If Value Is Nothing Then
					Throw New ArgumentNullException()
				End If

				If Not Value.Equals(_typeDescription) Then
					_typeDescription = Value
					NotifyPropertyChanged("TypeDescription")
				End If
			End Set
		End Property

		Public Property SortOrder() As Integer Implements ISortable.SortOrder
			Get
				Return _sortOrder
			End Get
			Set(ByVal Value As Integer)
				If Not Value.Equals(_sortOrder) Then
					_sortOrder = Value
					NotifyPropertyChanged("SortOrder")
				End If
			End Set
		End Property

		Public Property Comment() As String
			Get
				Return _comment
			End Get
			Set(ByVal Value As String)
				If Value Is Nothing Then
					Throw New ArgumentNullException()
				End If

				If Not Value.Equals(_comment) Then
					_comment = Value
					NotifyPropertyChanged("Comment")
				End If
			End Set
		End Property

		Public Property Active() As Boolean
			Get
				Return _active
			End Get
			Set(ByVal Value As Boolean)
				If Not Value.Equals(_active) Then
					_active = Value
					NotifyPropertyChanged("Active")
				End If
			End Set
		End Property

		Public Property SysItem() As Boolean
			Get
				Return _sysItem
			End Get
			Set(ByVal Value As Boolean)
				If Not Value.Equals(_sysItem) Then
					_sysItem = Value
					NotifyPropertyChanged("SysItem")
				End If
			End Set
		End Property

#End Region

#Region "Base Class Overrides"

		''' <summary>
		''' The procedure's scalar result is read as a count of deleted rows. Zero is taken to mean
		''' that dependent records block the delete, and the DataException is thrown before
		''' CommitTransaction is reached.
		''' </summary>
		Protected Overrides Sub InternalDelete(ByVal existingTransaction As SqlTransaction)
			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_TypesTable_Delete_WithValidate"
				dal.AddParameter("@TypeID", TypeId)
				' Check for dependent children.
				Dim rowsAffected As Integer = dal.ExecuteScalarInt()
				If rowsAffected = 0 Then Throw New DataException("The record was not deleted because other records in the database are related and dependant on this record.")
				dal.CommitTransaction()
			End Using
		End Sub

		Protected Overrides Sub InternalInsert(ByVal existingTransaction As SqlTransaction)

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_TypesTable_Insert"

				dal.AddParameter("@GroupName", GroupName)
				dal.AddParameter("@TypeDescription", TypeDescription)
				dal.AddParameter("@SortOrder", SortOrder)
				dal.AddParameter("@Comment", Comment)
				dal.AddParameter("@Active", Active)
				dal.AddParameter("@SysItem", SysItem)

				' TypeId is not sent. The id returned by the insert is assigned through the
				' setter, which notifies and clears the new flag.
				TypeId = dal.ExecuteScalarInt()

				dal.CommitTransaction()

			End Using
		End Sub

		''' <summary>
		''' Re-reads the row for the current TypeId through the setters, so changed fields raise
		''' notifications. If no single row is found, every field keeps its current value.
		''' </summary>
		Protected Overrides Sub InternalRead()
			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString())
				dal.Query = "G_TypesTable_Read"
				dal.AddParameter("@TypeID", TypeId)

				Using dt As DataTable = dal.ExecuteDataTable
					If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
						GroupName = CStr(dt.Rows(0)("GroupName"))
						TypeDescription = CStr(dt.Rows(0)("TypeDescription"))
						SortOrder = CInt(dt.Rows(0)("SortOrder"))
						Comment = CStr(dt.Rows(0)("Comment"))
						Active = CBool(dt.Rows(0)("Active"))
						SysItem = CBool(dt.Rows(0)("SysItem"))
					End If
				End Using 'dt
			End Using 'dal
		End Sub

		Protected Overrides Sub InternalUpdate(ByVal existingTransaction As SqlTransaction)
			' Relies on LoadedData holding a TypesTable snapshot. If it is Nothing, reading
			' original.GroupName below throws NullReferenceException.
			Dim original As TypesTable = CType(Me.LoadedData, TypesTable)

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_TypesTable_Update"


				' Add the desired fields.
				dal.AddParameter("@TypeId", TypeId)
				dal.AddParameter("@GroupName", GroupName)
				dal.AddParameter("@TypeDescription", TypeDescription)
				dal.AddParameter("@SortOrder", SortOrder)
				dal.AddParameter("@Comment", Comment)
				dal.AddParameter("@Active", Active)
				dal.AddParameter("@SysItem", SysItem)

				' The original values are sent alongside the new ones. When the update affects
				' zero rows, for example because no row matched, DBConcurrencyException is thrown
				' before commit.
				dal.AddParameter("@originalGroupName", original.GroupName)
				dal.AddParameter("@originalTypeDescription", original.TypeDescription)
				dal.AddParameter("@originalSortOrder", original.SortOrder)
				dal.AddParameter("@originalComment", original.Comment)
				dal.AddParameter("@originalActive", original.Active)
				dal.AddParameter("@originalSysItem", original.SysItem)

				' Check concurrency.
				Dim rowsAffected As Integer = dal.ExecuteNonQuery
				If rowsAffected = 0 Then
					Throw New DBConcurrencyException()
				End If
				dal.CommitTransaction()
			End Using
		End Sub

		''' <summary>
		''' Copies fields directly rather than through the setters, so no notifications fire and the
		''' new flag is not touched. A Nothing argument is ignored, and any other type throws
		''' InvalidCastException. The original's m_originallyLoadedData is also passed to
		''' StoreLoadedData.
		''' </summary>
		Protected Overrides Sub RestoreOriginalValues(ByVal obj As Object)
			If obj Is Nothing Then
				Exit Sub
			Else
				If Not TypeOf obj Is TypesTable Then
					Throw New InvalidCastException()
				End If
				' Cast to the safe object type.
				Dim original As TypesTable = CType(obj, TypesTable)
				_typeId = original._typeId
				_groupName = original._groupName
				_typeDescription = original._typeDescription
				_sortOrder = original._sortOrder
				_comment = original._comment
				_active = original._active
				_sysItem = original._sysItem
				StoreLoadedData(original.m_originallyLoadedData)
			End If
		End Sub


		''' <summary>
		''' Compares the values of all seven fields, including TypeId. A Nothing argument gives
		''' False, but any other non-TypesTable argument throws InvalidCastException rather than
		''' returning False.
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean

			If obj Is Nothing Then Return False

			If Not TypeOf (obj) Is TypesTable Then
				Throw New InvalidCastException
			End If

			Dim arg As TypesTable = CType(obj, TypesTable)

			Return (TypeId = arg.TypeId AndAlso
				GroupName = arg.GroupName AndAlso
				TypeDescription = arg.TypeDescription AndAlso
				SortOrder = arg.SortOrder AndAlso
				Comment = arg.Comment AndAlso
				Active = arg.Active AndAlso
				SysItem = arg.SysItem)

		End Function

#End Region

#Region "Declarations"

		''' <summary>
		''' Strings start empty and their setters reject Nothing, so they never hold Nothing.
		''' _active starts True, so a new entry is active unless set otherwise.
		''' </summary>
		Private _typeId As Integer
		Private _groupName As String = String.Empty
		Private _typeDescription As String = String.Empty
		Private _sortOrder As Integer
		Private _comment As String = String.Empty
		Private _active As Boolean = True
		Private _sysItem As Boolean
#End Region

	End Class

End Namespace
