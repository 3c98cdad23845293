Imports System.Data.SqlClient
Imports CorporateOrganizerOperationValueLoader.BusinessLayer

Namespace Data
	''' <summary>
	''' Summary description for UserDefinedData.
	''' </summary>
	Public NotInheritable Class UserDefinedData
		Inherits EditableDataType

#Region "Data Properties"

#Region "Primary Key Data Properties"

		Public Overrides Property PrimaryKey() As Integer
			Get
				Return UserDefinedDataId
			End Get
			Set(ByVal value As Integer)
				UserDefinedDataId = value
			End Set
		End Property

		Public Property UserDefinedDataId() As Integer
			Get
				Return _userDefinedDataId
			End Get
			Set(ByVal Value As Integer)
				If Not Value.Equals(_userDefinedDataId) Then
					_userDefinedDataId = Value
					NotifyPropertyChanged("UserDefinedDataId")
					SetNewFlag(False)
				End If
			End Set
		End Property

#End Region

		Public Property UserDefinedFieldId() As Integer
			Get
				Return _userDefinedFieldId
			End Get
			Set(ByVal Value As Integer)
				If Not Value.Equals(_userDefinedFieldId) Then
					_userDefinedFieldId = Value
					NotifyPropertyChanged("UserDefinedFieldId")
				End If
			End Set
		End Property

		Public Property TargetId() As Integer
			Get
				Return _targetId
			End Get
			Set(ByVal Value As Integer)
				If Not Value.Equals(_targetId) Then
					_targetId = Value
					NotifyPropertyChanged("TargetId")
				End If
			End Set
		End Property

		Public Property TxtValue() As String
			Get
				Return _txtValue
			End Get
			Set(ByVal Value As String)
				If Not Value Is Nothing Then
					' Input is trimmed, and whitespace-only text becomes Nothing. Text over 255
					' characters keeps only its first 255; for example, 300 characters after
					' trimming are stored as 255.
					Value = Value.Trim
					If Value.Length = 0 Then
						Value = Nothing
					ElseIf Value.Length > 255 Then
						Value = Value.Substring(0, 255)
					End If
				End If

				If Not String.Equals(Value, _txtValue) Then
					_txtValue = Value
					NotifyPropertyChanged("TxtValue")
				End If
			End Set
		End Property

		Public Property DatValue() As Date
			Get
				Return _datValue
			End Get
			Set(ByVal Value As Date)
				If Not Value.Equals(_datValue) Then
					' Dates earlier than 1/1/1900 are raised to it, the same value the field
					' starts with; Date.MinValue is stored as 1/1/1900. This check runs only when
					' the assigned value differs from the current one.
					If Value < #1/1/1900# Then
						Value = #1/1/1900#
					End If
					_datValue = Value
					NotifyPropertyChanged("DatValue")
				End If
			End Set
		End Property

		Public Property BooValue() As Boolean?
			Get
				Return _booValue
			End Get
			Set(ByVal Value As Boolean?)
				' Unlike the setters above, this one notifies on every assignment, even when the
				' value is unchanged.
				_booValue = Value
				NotifyPropertyChanged("BooValue")
			End Set
		End Property

		Public Property DecValue() As Decimal?
			Get
				Return _decValue
			End Get
			Set(ByVal Value As Decimal?)
				' Notifies on every assignment, even when the value is unchanged.
				_decValue = Value
				NotifyPropertyChanged("DecValue")
			End Set
		End Property

		Public Property DataClass() As String
			Get
				Return _dataClass
			End Get
			Set(ByVal value As String)
				' DataClass, SortOrder, DisplayText and Tooltip raise no change notification.
				_dataClass = value
			End Set
		End Property

		Public Overloads Property SortOrder() As Integer
			Get
				Return _sortOrder
			End Get
			Set(ByVal value As Integer)
				_sortOrder = value
			End Set
		End Property

		Public Property DisplayText() As String
			Get
				Return _DisplayText
			End Get
			Set(ByVal value As String)
				_DisplayText = value
			End Set
		End Property

		Public Property Tooltip() As String
			Get
				Return _Tooltip
			End Get
			Set(ByVal value As String)
				_Tooltip = value
			End Set
		End Property

#End Region

#Region "Base Class Overrides"


		''' <summary>
		''' Deletes a row in the UserDefinedData table. Assumes a valid connection is available.
		''' </summary>    
		''' <param name="existingTransaction">A pointer to the current transaction or Nothing if there is no current transaction.</param>
		Protected Overrides Sub InternalDelete(ByVal existingTransaction As SqlTransaction)

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_UserDefinedData_Delete"
				dal.AddParameter("@UserDefinedDataID", UserDefinedDataId)

				' Zero rows means the row was already gone, and this is reported as a concurrency
				' failure.
				Dim rowsAffected As Integer = dal.ExecuteNonQuery()
				If rowsAffected = 0 Then
					Throw New DBConcurrencyException()
				End If
				dal.CommitTransaction()
			End Using

		End Sub

		''' <summary>
		''' Insert a row in the UserDefinedData table. Assumes a valid connection is available.
		''' </summary>   
		''' <param name="existingTransaction">A pointer to the current transaction or Nothing if there is no current transaction.</param>
		Protected Overrides Sub InternalInsert(ByVal existingTransaction As SqlTransaction)
			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_UserDefinedData_Insert"

				dal.AddParameter("@UserDefinedFieldId", UserDefinedFieldId)
				dal.AddParameter("@TargetId", TargetId)

				' Exactly one value column is sent, chosen by DataClass. Any code other than the
				' four listed, including an empty DataClass, rolls back and throws.
				Select Case DataClass
					Case "boo"
						dal.AddParameter("@BooValue", BooValue)
					Case "dat"
						dal.AddParameter("@DatValue", DatValue)
					Case "dec"
						dal.AddParameter("@DecValue", DecValue)
					Case "txt"
						dal.AddParameter("@TxtValue", TxtValue)
					Case Else
						'raise debug error
						dal.RollbackTransaction()
						Throw New InvalidOperationException("InternalInsert: DataClass property is invalid.  Unable to continue.")
				End Select

				' The new identity is assigned through the property, so the key change also
				' reaches SetNewFlag(False).
				UserDefinedDataId = dal.ExecuteScalarInt()

				dal.CommitTransaction()
			End Using
		End Sub


		''' <summary>
		''' Read a row in the UserDefinedData table. Assumes a valid connection is available.
		''' </summary>   
		Protected Overrides Sub InternalRead()

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString())
				dal.Query = "G_UserDefinedData_ReadEX"
				dal.AddParameter("@UserDefinedDataID", UserDefinedDataId)

				Using dt As DataTable = dal.ExecuteDataTable
					If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
						UserDefinedFieldId = CInt(dt.Rows(0)("UserDefinedFieldID"))
						TargetId = CInt(dt.Rows(0)("TargetID"))
						' Values pass through the setters, so on read the text is trimmed and
						' truncated again and dates are raised to 1/1/1900.
						TxtValue = DatabaseHelper.NullableString(dt.Rows(0)("TxtValue"))
						DatValue = DatabaseHelper.NullableDate(dt.Rows(0)("DatValue"))
						BooValue = DatabaseHelper.NullableBoolean(dt.Rows(0)("BooValue"))
						DecValue = DatabaseHelper.NullableDecimal(dt.Rows(0)("DecValue"))
						' ToString turns a DBNull DataClass into an empty string, which later
						' makes insert and update throw.
						DataClass = dt.Rows(0)("DataClass").ToString
					End If
				End Using 'dt
			End Using 'dal
		End Sub


		''' <summary>
		''' Update a row in the UserDefinedData table. Assumes a valid connection is available.
		''' </summary>   
		''' <param name="existingTransaction">A pointer to the current transaction or Nothing if there is no current transaction.</param>
		Protected Overrides Sub InternalUpdate(ByVal existingTransaction As SqlTransaction)
			Dim original As UserDefinedData = CType(Me.LoadedData, UserDefinedData)

			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString(), existingTransaction)
				dal.BeginTransaction()
				dal.Query = "G_UserDefinedData_Update"


				' Add the desired fields.
				dal.AddParameter("@UserDefinedDataId", UserDefinedDataId)

				' Add the desired fields.
				dal.AddParameter("@UserDefinedFieldId", UserDefinedFieldId)
				' Each current value is paired with its original from LoadedData, so the procedure
				' only updates a row that still matches what was loaded.
				dal.AddParameter("@originalUserDefinedFieldId", original.UserDefinedFieldId)
				dal.AddParameter("@TargetId", TargetId)
				dal.AddParameter("@originalTargetId", original.TargetId)

				Select Case DataClass
					Case "boo"
						dal.AddParameter("@BooValue", BooValue)
						dal.AddParameter("@originalBooValue", original.BooValue)
					Case "dat"
						dal.AddParameter("@DatValue", DatValue)
						dal.AddParameter("@originalDatValue", original.DatValue)
					Case "dec"
						dal.AddParameter("@DecValue", DecValue)
						dal.AddParameter("@originalDecValue", original.DecValue)
					Case "txt"
						dal.AddParameter("@TxtValue", TxtValue)
						' A missing original text is sent explicitly as DBNull so the procedure
						' can match a NULL column.
						If original.TxtValue Is Nothing Then
							dal.AddParameter("@originalTxtValue", DBNull.Value)
						Else
							dal.AddParameter("@originalTxtValue", original.TxtValue)
						End If
					Case Else
						'raise debug error
						dal.RollbackTransaction()
						Throw New InvalidOperationException("InternalInsert: DataClass property is invalid.  Unable to continue.")
				End Select


				' Check concurrency.
				Dim rowsAffected As Integer = dal.ExecuteNonQuery
				If rowsAffected = 0 Then
					Throw New DBConcurrencyException()
				End If
				dal.CommitTransaction()
			End Using
		End Sub


		''' <summary>
		''' RestoreOriginalValues updates the current object to its original values.
		''' </summary>    
		''' <param name="obj">A reference to the object that is to be checked.</param>
		''' <exception cref="InvalidCastException">
		''' If obj is not compatible.
		''' </exception>
		Protected Overrides Sub RestoreOriginalValues(ByVal obj As Object)
			' Only the key and the four value fields are restored; DataClass, SortOrder,
			' DisplayText and Tooltip keep their current values. Fields are set directly, so no
			' notification fires.
			If obj Is Nothing Then
				Exit Sub
			Else
				If Not TypeOf obj Is UserDefinedData Then
					Throw New InvalidCastException()
				End If
				' Cast to the safe object type.
				Dim original As UserDefinedData = CType(obj, UserDefinedData)
				_userDefinedDataId = original._userDefinedDataId
				_userDefinedFieldId = original._userDefinedFieldId
				_targetId = original._targetId
				_txtValue = original._txtValue
				_datValue = original._datValue
				_booValue = original._booValue
				_decValue = original._decValue
				StoreLoadedData(original.m_originallyLoadedData)
			End If
		End Sub


		''' <summary>
		''' Equals overrides the underlying object method and returns a comparison
		''' based on the value of the members rather than the reference pointer.
		''' </summary>
		''' <param name="obj">A reference to an object to compare.</param>
		''' <returns>True if the objects contain the same data, False otherwise.</returns>
		''' <exception cref="InvalidCastException">
		''' If obj is not compatible.
		''' </exception>
		''' <remarks>http://www.devx.com/vb2themax/Tip/18895</remarks>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			If obj Is Nothing Then Return False
			If Not TypeOf (obj) Is UserDefinedData Then
				Throw New InvalidCastException
			End If

			Dim arg As UserDefinedData = CType(obj, UserDefinedData)

			' The ids must match. Only the value column named by this object's DataClass is
			' compared after that, and for any other DataClass the result rests on the ids alone.
			Dim Retval = (UserDefinedDataId = arg.UserDefinedDataId AndAlso
						  UserDefinedFieldId = arg.UserDefinedFieldId AndAlso
						  TargetId = arg.TargetId)

			Select Case DataClass
				Case "boo"
					' Two nullable values are equal when both are set and equal, or when both are
					' empty.
					If (Me.BooValue IsNot Nothing) And (arg.BooValue IsNot Nothing) Then
						If (Me.BooValue <> arg.BooValue) Then
							Return False
						End If
					ElseIf (Me.BooValue.HasValue <> arg.BooValue.HasValue) Then
						Return False
					End If
				Case "dat"
					If (Me.DatValue <> arg.DatValue) Then
						Return False
					End If
				Case "dec"
					If (Me.DecValue IsNot Nothing) And (arg.DecValue IsNot Nothing) Then
						If (Me.DecValue <> arg.DecValue) Then
							Return False
						End If
					ElseIf (Me.DecValue.HasValue <> arg.DecValue.HasValue) Then
						Return False
					End If
				Case "txt"
					' Nothing and an empty string count as different here, unlike in a plain VB
					' string comparison.
					If (Me.TxtValue IsNot Nothing) And (arg.TxtValue IsNot Nothing) Then
						If (Me.TxtValue <> arg.TxtValue) Then
							Return False
						End If
					ElseIf (IsNothing(Me.TxtValue) <> IsNothing(arg.TxtValue)) Then
						Return False
					End If
			End Select


			Return Retval

		End Function

#End Region

#Region "Declarations"

		Private _userDefinedDataId As Integer
		Private _userDefinedFieldId As Integer
		''' <summary>
		''' Field initializers run for each instance, so a new entry targets the LoginSchool value
		''' current when the object is constructed.
		''' </summary>
		Private _targetId As Integer = ETLSharedClass.LoginSchool
		Private _txtValue As String = Nothing
		Private _datValue As Date = #1/1/1900#
		Private _booValue As Boolean? = Nothing
		Private _decValue As Decimal? = Nothing
		Private _dataClass As String
		Private _sortOrder As Integer
		Private _DisplayText As String
		Private _Tooltip As String

#End Region

	End Class
End Namespace
