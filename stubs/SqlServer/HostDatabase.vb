' Stand-in for the host program's SQL Server database: its tables, kept in a DataSet read from an
' XML file, and the stored procedures that the loader calls.
Imports System.Data.SqlTypes

Public Class HostDatabase

    Private ReadOnly _path As String
    Private _data As DataSet

    Public Sub New(ByVal path As String)
        _path = path
        Load()
    End Sub

    ''' <summary>
    ''' Runs a procedure: a DataTable for a result set, an Integer row count for an update, or
    ''' Nothing when there is no such procedure. Outside a transaction a change is written at once.
    ''' </summary>
    Public Function Execute(ByVal name As String, ByVal parameters As Dictionary(Of String, Object), ByVal inTransaction As Boolean) As Object
        SyncLock Me
            ' Read again, since the file may have been changed by hand, unless a transaction has
            ' changes pending.
            If Not _data.HasChanges() Then Load()
            Dim result As Object = Run(name, parameters)
            If Not inTransaction AndAlso _data.HasChanges() Then Save()
            Return result
        End SyncLock
    End Function

    ''' <summary>
    ''' A commit writes the changes made in the transaction; a rollback undoes them.
    ''' </summary>
    Public Sub EndTransaction(ByVal commit As Boolean)
        SyncLock Me
            If Not _data.HasChanges() Then Return
            If commit Then
                Save()
            Else
                _data.RejectChanges()
            End If
        End SyncLock
    End Sub

    Private Sub Load()
        _data = New DataSet()
        _data.ReadXml(_path, XmlReadMode.ReadSchema)
        _data.AcceptChanges()
    End Sub

    Private Sub Save()
        _data.AcceptChanges()
        _data.WriteXml(_path, XmlWriteMode.WriteSchema)
    End Sub

#Region "Procedures"

    Private Function Run(ByVal name As String, ByVal p As Dictionary(Of String, Object)) As Object
        Dim typeColumns As String() = {"TypeId", "GroupName", "TypeDescription", "SortOrder", "Comment", "Active", "SysItem"}
        Select Case name.ToUpperInvariant()
            Case "G_OPTIONS_GETDATABASEVERSION"
                Return Query("Options", Function(row) True, "DatabaseVersion")
            Case "G_TYPESTABLE_READBYGROUPNAMEANDTYPEDESCRIPTION"
                Return Query("TypesTable", Function(row) Same(row, "GroupName", p("GroupName")) AndAlso Same(row, "TypeDescription", p("TypeDescription")), typeColumns)
            Case "G_TYPESTABLE_READBYTID"
                Return Query("TypesTable", Function(row) Same(row, "TypeId", p("TID")), typeColumns)
            Case "G_USERDEFINEDFIELD_GETINFO"
                Return Query("UserDefinedField", Function(row) True, "UserDefinedFieldId", "UserDefinedExTId", "Description", "DataClass", "SortOrder", "ToolTip", "Active")
            Case "G_USERDEFINEDDATA_GETINFOBYTARGETID"
                Return UserDefinedDataByTarget(p("TargetID"), p("UserDefinedExTID"))
            Case "G_SCHOOLS_READ"
                Return Query("Schools", Function(row) Same(row, "SchoolID", p("SchoolID")))
            Case "G_OPTIONS_GETSCHOOLHOURSOFOPERATIONDAYOFWEEKFLAGS"
                Return Query("SchoolHours", Function(row) Same(row, "SchoolID", p("SchoolID")), "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "StartDayOfWeek", "StartDayOfWeekED")
            Case "G_TYPESTABLE_INSERT", "G_USERDEFINEDFIELD_INSERT", "G_USERDEFINEDDATA_INSERT"
                Return Insert(_data.Tables(name.Split("_"c)(1)), p)
            Case "G_TYPESTABLE_UPDATE", "G_USERDEFINEDFIELD_UPDATE", "G_USERDEFINEDDATA_UPDATE"
                Return Update(_data.Tables(name.Split("_"c)(1)), p)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' The rows of a table that match, with the named columns, or all of them.
    ''' </summary>
    Private Function Query(ByVal tableName As String, ByVal match As Func(Of DataRow, Boolean), ByVal ParamArray columns As String()) As DataTable
        Dim source As DataTable = _data.Tables(tableName)
        Dim result As DataTable = source.Clone()
        For Each row As DataRow In source.Rows
            If match(row) Then result.ImportRow(row)
        Next
        Return If(columns.Length = 0, result, result.DefaultView.ToTable(False, columns))
    End Function

    ''' <summary>
    ''' The values stored for a target, for the fields of one extension table, with each field's
    ''' data class.
    ''' </summary>
    Private Function UserDefinedDataByTarget(ByVal targetId As Object, ByVal extensionTableId As Object) As DataTable
        Dim result As New DataTable()
        Dim data As DataTable = _data.Tables("UserDefinedData")
        result.Columns.Add("UserDefinedDataId", GetType(Integer))
        result.Columns.Add("UserDefinedFieldID", GetType(Integer))
        result.Columns.Add("TargetID", GetType(Integer))
        result.Columns.Add("DataClass", GetType(String))
        For Each name As String In {"BooValue", "DatValue", "DecValue", "TxtValue"}
            result.Columns.Add(name, data.Columns(name).DataType)
        Next

        For Each row As DataRow In data.Rows
            If Not Same(row, "TargetId", targetId) Then Continue For
            For Each field As DataRow In _data.Tables("UserDefinedField").Rows
                If Same(field, "UserDefinedFieldId", row("UserDefinedFieldId")) AndAlso Same(field, "UserDefinedExTId", extensionTableId) Then
                    result.Rows.Add(row("UserDefinedDataId"), row("UserDefinedFieldId"), row("TargetId"), field("DataClass"),
                        row("BooValue"), row("DatValue"), row("DecValue"), row("TxtValue"))
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' A new row from the parameters that name its columns; the first column is the identity,
    ''' returned as a one-row result.
    ''' </summary>
    Private Function Insert(ByVal table As DataTable, ByVal p As Dictionary(Of String, Object)) As DataTable
        Dim key As DataColumn = table.Columns(0)
        Dim row As DataRow = table.NewRow()
        SetColumns(row, p)
        row(key) = table.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(key))).DefaultIfEmpty(0).Max() + 1
        table.Rows.Add(row)
        Return Query(table.TableName, Function(r) r Is row, key.ColumnName)
    End Function

    ''' <summary>
    ''' Updates the row with the key in the first column when every @original value still matches
    ''' it; returns the number of rows changed, 0 or 1.
    ''' </summary>
    Private Function Update(ByVal table As DataTable, ByVal p As Dictionary(Of String, Object)) As Integer
        Dim key As DataColumn = table.Columns(0)
        For Each row As DataRow In table.Rows
            If Not Same(row, key.ColumnName, p(key.ColumnName)) Then Continue For
            For Each entry As KeyValuePair(Of String, Object) In p
                If entry.Key.StartsWith("original", StringComparison.OrdinalIgnoreCase) AndAlso
                    Not Same(row, entry.Key.Substring("original".Length), entry.Value) Then Return 0
            Next
            SetColumns(row, p)
            Return 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sets each column of the row that a parameter names to the parameter's value.
    ''' </summary>
    Private Shared Sub SetColumns(ByVal row As DataRow, ByVal p As Dictionary(Of String, Object))
        For Each entry As KeyValuePair(Of String, Object) In p
            If row.Table.Columns.Contains(entry.Key) Then row(entry.Key) = Normalize(entry.Value, row.Table.Columns(entry.Key))
        Next
    End Sub

#End Region

#Region "Values"

    ''' <summary>
    ''' Compares as the database would: text without regard to case, dates and decimals as
    ''' stored, NULL equal to NULL.
    ''' </summary>
    Private Shared Function Same(ByVal row As DataRow, ByVal columnName As String, ByVal value As Object) As Boolean
        Dim column As DataColumn = row.Table.Columns(columnName)
        Dim stored As Object = Normalize(row(column), column)
        value = Normalize(value, column)
        If TypeOf stored Is String AndAlso TypeOf value Is String Then
            Return String.Equals(CStr(stored), CStr(value), StringComparison.OrdinalIgnoreCase)
        End If
        Return Object.Equals(stored, value)
    End Function

    ''' <summary>
    ''' A value as a column of the database holds it: datetime to 1/300 second, decimal to two
    ''' places.
    ''' </summary>
    Private Shared Function Normalize(ByVal value As Object, ByVal column As DataColumn) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        value = Convert.ChangeType(value, column.DataType, Globalization.CultureInfo.InvariantCulture)
        If TypeOf value Is DateTime Then Return New SqlDateTime(CDate(value)).Value
        If TypeOf value Is Decimal Then Return SqlDecimal.ConvertToPrecScale(New SqlDecimal(CDec(value)), 38, 2).Value
        Return value
    End Function

#End Region

End Class
