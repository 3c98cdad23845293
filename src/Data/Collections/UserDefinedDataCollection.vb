' Loads the user-defined data rows for one target and one extension table entry through a stored
' procedure, building one UserDefinedData per row and copying only the value column that matches
' its DataClass. During the load it resets the shared ETLSharedClass.SORTORDER and raises it to
' the largest SortOrder among the loaded objects, and that value stays set after the call.
' IsAnyMemberDirty reports whether any loaded item has changed.
Imports CorporateOrganizerOperationValueLoader.BusinessLayer

Namespace Data.Collections

''' <summary>
''' A collection of user defined data for a user defined extension table entry
''' </summary>
Public NotInheritable Class UserDefinedDataCollection
    Inherits EditableCollection(Of UserDefinedData)

#Region " Public Queries "
    Public Shared Function LoadByUserDefinedExTID(ByVal targetID As Integer, ByVal userDefinedExTID As Integer) As UserDefinedDataCollection
        Dim theObjs As New UserDefinedDataCollection

        ' Passing Nothing as the transaction makes the data access layer own its connection, and
        ' ExecuteDataTable opens and closes that connection itself.
        Using theDal As New SqlDataAccessLayer
            theDal.CreateConnection(DatabaseHelper.GetConnectionString, Nothing)
            theDal.Query = "G_UserDefinedData_GetInfoByTargetID"
            theDal.AddParameter("@TargetID", targetID)
            theDal.AddParameter("@UserDefinedExTID", userDefinedExTID)
            ' Resetting to 0 before the loop makes the maximum reflect only this load, and a
            ' negative SortOrder never lowers it below 0.
            ETLSharedClass.SORTORDER = 0

            Using theTable As DataTable = theDal.ExecuteDataTable
                If Not theTable Is Nothing Then
                    For theCounter As Integer = 0 To theTable.Rows.Count - 1 Step 1
                        Dim theObj As New UserDefinedData
                        ' DirectCast needs a non-null Int32 here, so a DBNull in any of these id
                        ' columns raises InvalidCastException.
                        theObj.UserDefinedDataId = DirectCast(theTable.Rows(theCounter)("UserDefinedDataId"), Int32)
                        theObj.UserDefinedFieldId = DirectCast(theTable.Rows(theCounter)("UserDefinedFieldID"), Int32)
                        theObj.TargetId = DirectCast(theTable.Rows(theCounter)("TargetID"), Int32)
                        theObj.DataClass = theTable.Rows(theCounter)("DataClass").ToString

                        ' The match is exact and case-sensitive. For example, a row with "dat"
                        ' sets only DatValue and leaves the other value properties at their
                        ' defaults, while "DAT" falls through to Case Else.
                        Select Case theObj.DataClass
                            Case "boo"
                                theObj.BooValue = DatabaseHelper.NullableBoolean(theTable.Rows(theCounter)("BooValue"))
                            Case "dat"
                                theObj.DatValue = DatabaseHelper.NullableDate(theTable.Rows(theCounter)("DatValue"))
                            Case "dec"
                                theObj.DecValue = DatabaseHelper.NullableDecimal(theTable.Rows(theCounter)("DecValue"))
                            Case "txt"
                                theObj.TxtValue = DatabaseHelper.NullableString(theTable.Rows(theCounter)("TxtValue"))
                            Case Else
                                ' An unknown class stops the whole load, and the partly built
                                ' collection is discarded.
                                Throw New InvalidOperationException("InternalInsert: DataClass property for UserDefinedData record: " & theObj.UserDefinedDataId & " is invalid.  Unable to continue.")
                        End Select

                        ' For example, sort orders 2, 5 and 3 leave SORTORDER at 5.
                        If theObj.SortOrder > ETLSharedClass.SORTORDER Then
                            ETLSharedClass.SORTORDER = theObj.SortOrder
                        End If

                        theObjs.Add(theObj)
                    Next
                End If
            End Using
        End Using

        Return theObjs
    End Function

#End Region

#Region "Base class overrides"
    <Obsolete("Since IsDirty works correctly now, is this needed?")> _
    Public ReadOnly Property IsAnyMemberDirty As Boolean
        Get
            ' The loop stops at the first dirty item, and an empty collection returns False.
            For Each theObj As UserDefinedData In Me
                If theObj.IsDirty Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property
#End Region

End Class

End Namespace
