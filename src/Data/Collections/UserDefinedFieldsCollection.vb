' Loads the field definitions for one user-defined extension table entry. The stored procedure is
' called without parameters, so it returns fields for every entry, and the loop keeps only rows
' whose UserDefinedExTId equals the argument, in table order. Each kept row becomes a
' UserDefinedField.
Namespace Data.Collections

''' <summary>
''' A collection of user defined fields
''' </summary>
Public NotInheritable Class UserDefinedFieldsCollection
    Inherits EditableCollection(Of UserDefinedField)

#Region " Public Queries "
    Public Shared Function LoadByUserDefinedExTID(ByVal userDefinedExTID As Integer) As UserDefinedFieldsCollection
        Dim theObjs As New UserDefinedFieldsCollection

        Using theDal As New SqlDataAccessLayer
            theDal.CreateConnection(DatabaseHelper.GetConnectionString, Nothing)
            theDal.Query = "G_UserDefinedField_GetInfo"

            Using theTable As DataTable = theDal.ExecuteDataTable
                If Not theTable Is Nothing Then
                    ' Rows for other entries are skipped, so an id with no match gives an empty
                    ' collection.
                    For theCounter As Integer = 0 To theTable.Rows.Count - 1 Step 1
                        'make sure this exTid matches
                        If DirectCast(theTable.Rows(theCounter)("UserDefinedExTId"), Integer) = userDefinedExTID Then
                            Dim theObj As New UserDefinedField
                            theObj.UserDefinedFieldId = DirectCast(theTable.Rows(theCounter)("UserDefinedFieldId"), Int32)
                            theObj.UserDefinedExTId = DirectCast(theTable.Rows(theCounter)("UserDefinedExTId"), Int32)
                            ' Unlike the data loader, these String casts fail on DBNull, so
                            ' Description, DataClass and ToolTip must be non-null in every
                            ' matching row.
                            theObj.Description = DirectCast(theTable.Rows(theCounter)("Description"), System.String)
                            theObj.DataClass = DirectCast(theTable.Rows(theCounter)("DataClass"), System.String)
                            theObj.SortOrder = DirectCast(theTable.Rows(theCounter)("SortOrder"), Int32)
                            theObj.ToolTip = DirectCast(theTable.Rows(theCounter)("ToolTip"), System.String)
                            theObj.Active = DirectCast(theTable.Rows(theCounter)("Active"), Boolean)
                            theObjs.Add(theObj)
                        End If
                    Next
                End If
            End Using
        End Using

        ' The result is never Nothing: it is empty when the table is Nothing or nothing matches.
        Return theObjs
    End Function
#End Region


End Class

End Namespace
