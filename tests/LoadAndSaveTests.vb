Imports System.Globalization
Imports CorporateOrganizerOperationValueLoader.Data.Collections

''' <summary>
''' Each test drives a real FrmDataLoader through LoaderRun against freshly reset sample data.
''' </summary>
Public Class LoadAndSaveTests

    Public Sub New()
        HostData.Reset()
    End Sub

    ''' <summary>
    ''' The grid's rows as "name=value".
    ''' </summary>
    Private Shared Function Rows(ByVal form As FrmDataLoader) As String()
        ' The invariant culture and the fixed "0.00" format keep the expected strings the same
        ' whatever the machine's locale.
        Return form.DGView.Rows.Cast(Of DataGridViewRow).Select(
            Function(row) CStr(row.Cells("ColDisplay").Value) & "=" & CDec(row.Cells("ColDecValue").Value).ToString("0.00", CultureInfo.InvariantCulture)).ToArray()
    End Function

    ''' <summary>
    ''' Types a value into a row's value cell and leaves the cell.
    ''' </summary>
    Private Shared Sub EnterValue(ByVal form As FrmDataLoader, ByVal row As Integer, ByVal text As String)
        ' The value cell is made current first because the grid's BeginEdit edits the current
        ' cell.
        form.DGView.CurrentCell = form.DGView.Rows(row).Cells("ColDecValue")
        form.DGView.BeginEdit(True)
        ' The text is set on the editing control, as typing would do, so the grid's own parsing
        ' and validation run when the edit ends.
        form.DGView.EditingControl.Text = text
        ' EndEdit returns False if the grid rejects the value, so this assertion catches a failed
        ' commit.
        Assert.True(form.DGView.EndEdit())
    End Sub

    <Fact>
    Public Sub LoadsTheSchoolsRequestInSortOrder()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    Assert.Equal("Maple Grove Learning Center", form.LblSchool.Text)
                    Assert.StartsWith("Enter the figures for the month", form.Tbx_Instructions.Text)
                    ' The expected text is built with the running culture's short date format,
                    ' which is the format the form is expected to apply to the stored modified
                    ' date.
                    Assert.Equal("Last Modified: " & #11/30/2026#.ToShortDateString(), form.LblLastUpdate.Text)
                    ' Rows come in sort order, not in field id order, and a requested value with
                    ' no stored row shows as 0.00.
                    Assert.Equal({"Full-Time Staff=7.50", "Classrooms=0.00", "Enrolled Students=42.00", "Monthly Tuition Revenue=0.00"}, Rows(form))
                    ' The field's long description becomes the tooltip on both cells of its row.
                    Assert.Equal({"Staff working 30 hours a week or more", "Staff working 30 hours a week or more"},
                                 {form.DGView.Rows(0).Cells("ColDisplay").ToolTipText, form.DGView.Rows(0).Cells("ColDecValue").ToolTipText})
                    ' Two requested values are not stored yet.
                    Assert.True(form.BtnSave.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub SaveStoresNewAndChangedValuesAndTheDateThenReloads()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    ' Row 1 is a value that had no stored row; the checks below find it stored as
                    ' field 15.
                    EnterValue(form, 1, "12.25")
                    form.BtnSave.PerformClick()
                    ' A successful save reloads the form, so nothing is dirty any more and Save is
                    ' disabled again.
                    Assert.False(form.BtnSave.Enabled)
                    Assert.Equal("Last Modified: " & Date.Today.ToShortDateString(), form.LblLastUpdate.Text)
                End Sub)
        ' No message box appeared, so the save raised no error.
        Assert.Empty(run.Messages)
        Dim data As DataSet = HostData.Read()
        Assert.Equal(12.25D, CDec(HostData.StoredRow(data, 15)("DecValue")))
        ' Field 14 was never typed into but is still stored, as 0, because the save writes every
        ' requested value that was missing.
        Assert.Equal(0D, CDec(HostData.StoredRow(data, 14)("DecValue")))
        ' Field 11 holds the modified date; only its date part is compared because the stored
        ' value may carry a time.
        Assert.Equal(Date.Today, CDate(HostData.StoredRow(data, 11)("DatValue")).Date)

        ' A second run loads from storage again, which proves the value persists and that a clean
        ' load leaves Save disabled.
        Dim again As New LoaderRun()
        again.Run(Sub(form)
                      Assert.Equal("Classrooms=12.25", Rows(form)(1))
                      Assert.False(form.BtnSave.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub WithoutAModifiedDateFieldSaveStillStoresTheValues()
        ' Deleting the ModifiedDate field definition checks that the save skips the date write
        ' rather than failing.
        HostData.Edit(Sub(data) data.Tables("UserDefinedField").Select("Description = 'ModifiedDate'")(0).Delete())
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    EnterValue(form, 1, "12.25")
                    form.BtnSave.PerformClick()
                    Assert.False(form.BtnSave.Enabled)
                End Sub)
        Assert.Empty(run.Messages)
        Assert.Equal(12.25D, CDec(HostData.StoredRow(HostData.Read(), 15)("DecValue")))
    End Sub

    <Fact>
    Public Sub SaveReportsAConcurrencyErrorWhenTheStoredRowChangedSinceLoading()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    ' The stored row changes while the form is open and after it has loaded, so
                    ' the original value the form remembers no longer matches.
                    HostData.Edit(Sub(data) HostData.StoredRow(data, 13)("DecValue") = 8D)
                    EnterValue(form, 0, "9")
                    form.BtnSave.PerformClick()
                    ' A failed save leaves Save enabled, so the user can try again.
                    Assert.True(form.BtnSave.Enabled)
                End Sub)
        ' The expected text is built from a new DBConcurrencyException, so it matches the
        ' runtime's own wording.
        Assert.Contains(run.Messages, Function(m) m.StartsWith("Error Saving: ") AndAlso m.Contains(New DBConcurrencyException().Message))
        ' The other writer's value of 8 survives, and the form's 9 was not written.
        Assert.Equal(8D, CDec(HostData.StoredRow(HostData.Read(), 13)("DecValue")))
    End Sub

    <Fact>
    Public Sub ClosingWithUnsavedChangesAsksAndYesSaves()
        ' With every requested value stored, Save starts disabled.
        HostData.Edit(Sub(data)
                          ' Adds stored rows for the two requested fields that had none, so every
                          ' value exists and the form loads clean.
                          For Each fieldId As Integer In {14, 15}
                              data.Tables("UserDefinedData").Rows.Add(20 + fieldId, fieldId, 1, DBNull.Value, DBNull.Value, 1D, DBNull.Value)
                          Next
                      End Sub)
        ' Yes answers the Yes/No/Cancel box that the form raises when it closes with unsaved
        ' changes.
        Dim run As New LoaderRun With {.Answer = DialogResult.Yes}
        run.Run(Sub(form)
                    Assert.False(form.BtnSave.Enabled)
                    ' Row 2 is stored as field 12, which the last check reads back as 43.
                    EnterValue(form, 2, "43")
                    Assert.True(form.BtnSave.Enabled)
                End Sub)
        ' The close prompt is the only message box, and answering Yes saves before the form exits.
        Assert.Equal({"Save Changes: There are unsaved changes. Save Now?"}, run.Messages)
        Assert.Equal(43D, CDec(HostData.StoredRow(HostData.Read(), 12)("DecValue")))
    End Sub

    <Fact>
    Public Sub WithoutARequestTheFormSaysSoAndCloses()
        ' Removing the CorporateOrganizer row from TypesTable leaves the form with no request to
        ' show.
        HostData.Edit(Sub(data) data.Tables("TypesTable").Select("TypeDescription = 'CorporateOrganizer'")(0).Delete())
        Dim run As New LoaderRun()
        run.Run()
        ' The form reports the missing request and closes by itself, so no steps are needed.
        Assert.Equal({"Closing: No data requests from Corporate Organizer Administrator"}, run.Messages)
    End Sub

End Class
