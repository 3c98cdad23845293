Imports CorporateOrganizerOperationValueLoader.Data.Collections

''' <summary>
''' The constructor resets the sample data, and xUnit creates a new instance for every test, so each
''' test starts from the same stored rows.
''' </summary>
Public Class DataLayerTests

    Public Sub New()
        HostData.Reset()
    End Sub

    <Fact>
    Public Sub AnUnknownProcedureBecomesADataAccessLayerException()
        Using dal As New SqlDataAccessLayer()
            dal.CreateConnection(DatabaseHelper.GetConnectionString())
            dal.Query = "G_TypesTable_Read"
            ' The server's error comes back wrapped in DataAccessLayerException, and the server's
            ' own text is kept in Message, as the next assertion checks.
            Dim ex As DataAccessLayerException = Assert.Throws(Of DataAccessLayerException)(Function() dal.ExecuteNonQuery())
            Assert.Contains("Could not find stored procedure 'G_TypesTable_Read'", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub CancelEditPutsBackTheValuesOfBeginEdit()
        ' Single throws, and so fails the test, unless exactly one loaded record has field id 13.
        Dim record As UserDefinedData = UserDefinedDataCollection.LoadByUserDefinedExTID(1, 2).Single(Function(item) item.UserDefinedFieldId = 13)
        record.BeginEdit()
        record.DecValue = 99D
        Assert.True(record.IsDirty)
        ' CancelEdit must restore the snapshot taken by BeginEdit, both the value (7.5 in the
        ' sample data) and the clean state.
        record.CancelEdit()
        Assert.Equal(7.5D, record.DecValue.Value)
        Assert.False(record.IsDirty)
    End Sub

    <Fact>
    Public Sub AReaderThatClosesTheConnectionItselfCanBeRead()
        Using dal As New SqlDataAccessLayer()
            dal.CreateConnection(DatabaseHelper.GetConnectionString())
            dal.Query = "G_Schools_Read"
            dal.AddParameter("@SchoolID", 1)
            ' CloseConnection ties the connection's lifetime to the reader, so disposing the
            ' reader closes it; the outer Using still disposes the layer afterwards.
            Using reader As SqlClient.SqlDataReader = dal.ExecuteReader(CommandBehavior.CloseConnection)
                Assert.True(reader.Read())
                Assert.Equal("Maple Grove Learning Center", reader("SchoolName"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ATextRowWithoutTextSavesItsNewText()
        ' The stored TxtValue is set to DBNull first, so the save has to replace a null rather
        ' than an existing text.
        HostData.Edit(Sub(data) HostData.StoredRow(data, 17)("TxtValue") = DBNull.Value)
        Dim record As UserDefinedData = UserDefinedDataCollection.LoadByUserDefinedExTID(1, 2).Single(Function(item) item.UserDefinedFieldId = 17)
        record.BeginEdit()
        record.TxtValue = "Roof repaired"
        record.EndEdit()
        record.Save()
        ' The result is checked by rereading the data file, not through the loaded object, so it
        ' proves the save reached storage.
        Assert.Equal("Roof repaired", CStr(HostData.StoredRow(HostData.Read(), 17)("TxtValue")))
    End Sub

    <Fact>
    Public Sub AFieldsDescriptionChangeNamesTheDescriptionProperty()
        Dim field As New UserDefinedField()
        Dim changed As New List(Of String)
        ' Every PropertyChanged name is recorded, so the check also catches extra or repeated
        ' notifications.
        AddHandler field.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        field.Description = "Classrooms"
        Assert.Equal({"Description"}, changed)
    End Sub

    <Fact>
    Public Sub SchoolHoursGiveTheOpenDaysAndTheFirstDayOfTheWeek()
        ' start and startED are ByRef outputs of GetOpenClosedDays; only start is checked here.
        Dim start, startED As DayOfWeek
        ' Seven open flags, one per weekday; the first and last are expected closed for school 1.
        Assert.Equal({False, True, True, True, True, True, False}, School.GetOpenClosedDays(1, start, startED))
        Assert.Equal(DayOfWeek.Monday, start)
    End Sub

    <Fact>
    Public Sub ATypesTableRowSavesUntilItChangesInTheDatabase()
        Dim row As TypesTable = TypesTable.LoadByTID(2)
        row.BeginEdit()
        row.Comment = "Requested by head office"
        row.EndEdit()
        row.Save()
        ' Reloading by TID proves the comment reached the stored data, not just the object in
        ' memory.
        Assert.Equal("Requested by head office", TypesTable.LoadByTID(2).Comment)

        ' The stored comment changes behind the loaded row, so the original value the row
        ' remembers is now stale.
        HostData.Edit(Sub(data) data.Tables("TypesTable").Select("TypeId = 2")(0)("Comment") = "Changed elsewhere")
        row.BeginEdit()
        row.Comment = "Mine"
        row.EndEdit()
        ' The second save must detect the stale original and raise DBConcurrencyException instead
        ' of overwriting the other change.
        Assert.Throws(Of DBConcurrencyException)(Sub() row.Save())
    End Sub

End Class
