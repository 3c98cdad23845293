' Reads one school's details and its weekly open/closed flags from SQL Server through stored
' procedures, and exposes the details as read-only properties. Load fills a new School from a
' single-row result. GetOpenClosedDays returns the day flags and passes two start days back
' through ByRef arguments. Each method opens its own data access layer in a Using block, so no
' connection or state is shared between calls.
Imports System.Data.SqlClient

Namespace Data

	''' <summary>
	''' Summary description for School.
	''' </summary>
	Public Class School

#Region "Public Interface"

		''' <summary>
		''' Returns the flags ordered Sunday to Saturday, matching DayOfWeek numbering, so
		''' days(DayOfWeek.Monday) is Monday's flag. Only the first row is read. When the procedure
		''' returns no row, the list is empty and both ByRef arguments keep whatever the caller
		''' passed in.
		''' </summary>
		Public Shared Function GetOpenClosedDays(ByVal schoolId As Integer, ByRef startdayOfWeek As DayOfWeek, ByRef startdayOfWeekED As DayOfWeek) As List(Of Boolean)
			Dim days As List(Of Boolean) = New List(Of Boolean)(8)
			Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
				dal.CreateConnection(DatabaseHelper.GetConnectionString())
				dal.Query = "G_Options_GetSchoolHoursOfOperationDayOfWeekFlags"
				dal.AddParameter("@SchoolID", schoolId)
				Using dataReader As SqlDataReader = dal.ExecuteReader()
					If dataReader.Read Then
						days.Add(dataReader.GetBoolean(0)) 'Sunday
						days.Add(dataReader.GetBoolean(1)) 'Monday
						days.Add(dataReader.GetBoolean(2))
						days.Add(dataReader.GetBoolean(3))
						days.Add(dataReader.GetBoolean(4))
						days.Add(dataReader.GetBoolean(5))
						days.Add(dataReader.GetBoolean(6))
						' Columns 7 and 8 are integers cast straight to DayOfWeek, so 0 gives
						' Sunday and 6 gives Saturday. The cast does not check the range, so a
						' value such as 9 becomes an undefined DayOfWeek.
						startdayOfWeek = CType(dataReader.GetInt32(7), DayOfWeek)
						startdayOfWeekED = CType(dataReader.GetInt32(8), DayOfWeek)
					End If
				End Using
			End Using
			Return days
		End Function

		''' <summary>
		''' Always returns a School object. When the procedure yields no row or more than one, the
		''' result keeps its defaults of zero ids and empty strings. Any failure, including a DBNull
		''' column that CStr cannot convert, is rethrown as a DataException carrying only the
		''' original message prefixed with "School.Load: ".
		''' </summary>
		Public Shared Function Load(ByVal schoolId As Integer) As School

			Dim school As New School
			Try
				Using dal As SqlDataAccessLayer = New SqlDataAccessLayer()
					dal.CreateConnection(DatabaseHelper.GetConnectionString())
					dal.Query = "G_Schools_Read"
					dal.AddParameter("@SchoolID", schoolId)
					Using dt As DataTable = dal.ExecuteDataTable

						If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
							' The id is taken from the argument rather than the row, so it is set
							' only when exactly one row matched.
							school._schoolId = schoolId
							school._regionId = CInt(dt.Rows(0)("RegionID"))
							school._code = CStr(dt.Rows(0)("Code"))
							school._director = CStr(dt.Rows(0)("Director"))
							school._emailAddress = CStr(dt.Rows(0)("EmailAddress"))
							school._schoolName = CStr(dt.Rows(0)("SchoolName"))

							school._address1 = CStr(dt.Rows(0)("Address1"))
							school._address2 = CStr(dt.Rows(0)("Address2"))
							school._city = CStr(dt.Rows(0)("City"))
							school._region = CStr(dt.Rows(0)("Region"))
							school._postalCode = CStr(dt.Rows(0)("PostalCode"))
							school._areaCode1 = CStr(dt.Rows(0)("AreaCode1"))
							school._phoneNumber1 = CStr(dt.Rows(0)("PhoneNumber1"))
							school._areaCode2 = CStr(dt.Rows(0)("AreaCode2"))
							school._phoneNumber2 = CStr(dt.Rows(0)("PhoneNumber2"))
							school._areaCodeFax = CStr(dt.Rows(0)("AreaCodeFax"))
							school._faxNumber = CStr(dt.Rows(0)("FaxNumber"))

							school._sortOrder = CInt(dt.Rows(0)("SortOrder"))
						End If
					End Using
				End Using
				Return school
			Catch ex As Exception
				Throw New DataException("School.Load: " & ex.Message)
			End Try
		End Function

#Region "Data Properties"

#Region "Primary Key Data Properties"

		Public ReadOnly Property SchoolId() As Integer
			Get
				Return _schoolId
			End Get
		End Property

		Public ReadOnly Property RegionId() As Integer
			Get
				Return _regionId
			End Get
		End Property

#End Region

		Public ReadOnly Property Code() As String
			Get
				Return _code
			End Get
		End Property

		Public ReadOnly Property Director() As String
			Get
				Return _director
			End Get
		End Property

		Public ReadOnly Property EmailAddress() As String
			Get
				Return _emailAddress
			End Get
		End Property

		Public ReadOnly Property SchoolName() As String
			Get
				Return _schoolName
			End Get
		End Property

		Public ReadOnly Property Address1() As String
			Get
				Return _address1
			End Get
		End Property

		Public ReadOnly Property Address2() As String
			Get
				Return _address2
			End Get
		End Property

		Public ReadOnly Property City() As String
			Get
				Return _city
			End Get
		End Property

		Public ReadOnly Property Region() As String
			Get
				Return _region
			End Get
		End Property

		Public ReadOnly Property PostalCode() As String
			Get
				Return _postalCode
			End Get
		End Property

		Public ReadOnly Property AreaCode1() As String
			Get
				Return _areaCode1
			End Get
		End Property

		Public ReadOnly Property PhoneNumber1() As String
			Get
				Return _phoneNumber1
			End Get
		End Property

		Public ReadOnly Property AreaCode2() As String
			Get
				Return _areaCode2
			End Get
		End Property

		Public ReadOnly Property PhoneNumber2() As String
			Get
				Return _phoneNumber2
			End Get
		End Property

		Public ReadOnly Property AreaCodeFax() As String
			Get
				Return _areaCodeFax
			End Get
		End Property

		Public ReadOnly Property FaxNumber() As String
			Get
				Return _faxNumber
			End Get
		End Property

		Public ReadOnly Property SortOrder() As Integer
			Get
				Return _sortOrder
			End Get
		End Property

#End Region

#End Region

#Region "Declarations"

		''' <summary>
		''' The fields are Friend so other code in the assembly can fill them. Strings start empty,
		''' so an unloaded School reports empty strings rather than Nothing.
		''' </summary>
		Friend _schoolId As Integer
		Friend _regionId As Integer
		Friend _code As String = String.Empty
		Friend _director As String = String.Empty
		Friend _emailAddress As String = String.Empty
		Friend _schoolName As String = String.Empty
		Friend _address1 As String = String.Empty
		Friend _address2 As String = String.Empty
		Friend _city As String = String.Empty
		Friend _region As String = String.Empty
		Friend _postalCode As String = String.Empty
		Friend _areaCode1 As String = String.Empty
		Friend _phoneNumber1 As String = String.Empty
		Friend _areaCode2 As String = String.Empty
		Friend _phoneNumber2 As String = String.Empty
		Friend _areaCodeFax As String = String.Empty
		Friend _faxNumber As String = String.Empty
		Friend _sortOrder As Integer

#End Region

	End Class


End Namespace
