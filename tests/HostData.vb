Imports System.IO

''' <summary>
''' The data file that the SQL Server stand-in serves to the tests (tests/run.sh starts it).
''' </summary>
Friend Module HostData

    Public ReadOnly ConnectionString As String = Environment.GetCommandLineArgs()(1)

    ''' <summary>
    ''' Puts the sample data back; the stand-in reads the file again when it changes.
    ''' </summary>
    Public Sub Reset()
        File.Copy(Environment.GetEnvironmentVariable("LOADER_SAMPLE_DATA"), DataFile, True)
        DatabaseHelper.DatabaseConnection = ConnectionString
    End Sub

    Public Function Read() As DataSet
        Dim data As New DataSet()
        data.ReadXml(DataFile, XmlReadMode.ReadSchema)
        Return data
    End Function

    ''' <summary>
    ''' Changes the stored data, as another user of the host database would.
    ''' </summary>
    Public Sub Edit(ByVal change As Action(Of DataSet))
        Dim data As DataSet = Read()
        change(data)
        data.WriteXml(DataFile, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' The stored row of a user defined field for school 1.
    ''' </summary>
    Public Function StoredRow(ByVal data As DataSet, ByVal fieldId As Integer) As DataRow
        Return data.Tables("UserDefinedData").Select("TargetId = 1 AND UserDefinedFieldId = " & fieldId).SingleOrDefault()
    End Function

    Private ReadOnly Property DataFile As String
        Get
            Return Environment.GetEnvironmentVariable("LOADER_TEST_DATA")
        End Get
    End Property

End Module
