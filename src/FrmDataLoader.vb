' Runs a Windows Forms editor where a user enters decimal values for one school against the
' user-defined fields set up for a "CorporateOrganizer" request type. The constructor checks the
' command-line arguments and the database version, Load reads the field definitions, and LoadData
' merges any stored values with those fields into a sorted, bound grid list. SaveAll writes back
' rows that are new or changed, and stamps a modified date when a ModifiedDate field exists. Key
' and validation handlers limit the value column to a signed number with at most two decimals.
' BtnSave.Enabled doubles as the unsaved-changes flag that FormClosing checks. WndProc answers
' custom lock and unlock window messages by showing a modal lock splash and restoring form
' positions.
Imports System.ComponentModel
Imports CorporateOrganizerOperationValueLoader.BusinessLayer
Imports CorporateOrganizerOperationValueLoader.Data
Imports CorporateOrganizerOperationValueLoader.Data.Collections
Imports Microsoft.VisualBasic.ApplicationServices
Imports Zalnevel
Imports LockScreenHelper

Public Class FrmDataLoader

#Region "Initialization"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Try
            ' args(0) is the executable path, so exactly four elements means three parameters:
            ' connection string, user ID and school ID.
            Dim args As String() = Environment.GetCommandLineArgs()
            If (args.Length < 4) Then
                Throw New Exception("Execution Command Parameters missing.")
            ElseIf (args.Length > 4) Then
                Throw New Exception("Execution Command has to many Parameters. ")
            End If

            ' The shared connection string must be set before GetDatabaseVersion runs, since that
            ' call goes through DatabaseHelper.
            ETLSharedClass.ConnString = args(1)
            DatabaseHelper.DatabaseConnection = ETLSharedClass.ConnString

            Dim ver As Version = DatabaseHelper.GetDatabaseVersion
            ' A database older than the minimum aborts startup; for example, 10.2.4413.0 compared
            ' with 10.2.4414.0 is lower and throws.
            If (ver.CompareTo(_MinDBVersion) = -1) Then
                Throw New Exception(String.Format("Your current database version is {0}.  The application requires a minimum database version of {1}{2}Please update to the newest version of Zalnevel.",
                    ver, _MinDBVersion, Environment.NewLine))
            End If

            Dim id As Integer
            If Not Integer.TryParse(args(2), id) Then
                Throw New ArgumentException("Parameter Zalnevel UserID is missing.")
            Else
                ETLSharedClass.UserID = id
            End If

            ' TryParse writes straight into _schoolID, which Load and LoadData later use to pick
            ' the school's record and data rows.
            If Not Integer.TryParse(args(3), _schoolID) Then
                Throw New ArgumentException("Parameter Zalnevel School ID is missing.")
            End If

            Me.Size = New System.Drawing.Size(446, 550) 'set it back to normal
        Catch ex As Exception
            MessageBox.Show("Unable to start Corporate Organizer Data Loader: " & Environment.NewLine & ex.Message, "Startup Aborted", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    Private Sub FrmDataLoader_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' An enabled Save button is the only unsaved-changes marker: Yes saves and then
            ' closes, No closes and drops the edits, and Cancel keeps the form open.
            If (BtnSave.Enabled) Then
                Dim result = MessageBox.Show("There are unsaved changes. Save Now?", "Save Changes", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If result = DialogResult.Yes Then
                    SaveAll()
                ElseIf result = DialogResult.Cancel Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error Closing: " & ex.Message, "Error Closing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' If the save fails, the close is cancelled so the user's edits stay on screen.
            e.Cancel = True
        End Try

    End Sub

    ''' <summary>
    ''' Type row whose TypeId and PrimaryKey select both the field definitions and this school's
    ''' stored values.
    ''' </summary>
    Private _udfTableType As TypesTable
    Private _udfColl As UserDefinedFieldsCollection
    ''' <summary>
    ''' Rows shown in the grid; LoadData rebuilds the list on every call.
    ''' </summary>
    Private _UDDataList As New BindingList(Of UserDefinedData)
    Private _schoolID As Integer
    ''' <summary>
    ''' Set once the value column's editing TextBox has its key handlers, so they are attached only
    ''' once.
    ''' </summary>
    Private _IsHandlerAdded As Boolean
    ''' <summary>
    ''' Stays False while the grid is first bound, so the cell handlers neither enable Save nor move
    ''' the selection during loading.
    ''' </summary>
    Private loadCompleted As Boolean
    Private _centerName As String
    Private _versionNumber As Integer

    Dim _MinDBVersion As New Version("10.2.4414.0")
    ''' <summary>
    ''' Set by LoadData when it creates a row that has no stored value, so Save starts enabled and
    ''' the new rows get written.
    ''' </summary>
    Private _hasNewUnsavedValue As Boolean
    ''' <summary>
    ''' Starts as a placeholder built from the ModifiedDate field definition; LoadData swaps in the
    ''' stored row when one exists.
    ''' </summary>
    Private _modifiedDateUDF As UserDefinedData

    Private Sub FrmDataLoader_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim ai As AssemblyInfo = My.Application.Info
            ' Only the revision part of the assembly version is kept and shown.
            _versionNumber = ai.Version.Revision
            LblVersion.Text = "Version " & ai.Version.Revision

            FormHelper.SetupFormHelp(Me)

            Application.DoEvents()

            _udfTableType = TypesTable.LoadByGroupNameAndTypeDescription("UserDefinedEx", "CorporateOrganizer")

            ' A missing type row, or one whose key is not positive, means no request is set up, so
            ' the form closes.
            If (_udfTableType Is Nothing OrElse _udfTableType.PrimaryKey <= 0) Then
                MessageBox.Show("No data requests from Corporate Organizer Administrator", "Closing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                BtnSave.Enabled = False
                Me.Close()
                Exit Sub
            End If

            _udfColl = UserDefinedFieldsCollection.LoadByUserDefinedExTID(_udfTableType.PrimaryKey)

            If _udfColl IsNot Nothing AndAlso _udfColl.Count > 0 Then

                For Each fld In _udfColl
                    ' Field names match after trimming and ignoring case; the Instructions field's
                    ' tooltip text fills the instructions box.
                    If String.Compare(fld.Description.Trim(), "instructions", True) = 0 Then
                        Tbx_Instructions.Text = fld.ToolTip
                    End If

                    ' The ModifiedDate field gets a new "dat" row for this school with a
                    ' placeholder date, so SaveAll can create it when LoadData finds no stored
                    ' row.
                    If String.Compare(fld.Description.Trim(), "ModifiedDate", True) = 0 Then
                        'got it
                        _modifiedDateUDF = New UserDefinedData
                        _modifiedDateUDF.UserDefinedFieldId = fld.UserDefinedFieldId
                        _modifiedDateUDF.DataClass = "dat"
                        _modifiedDateUDF.DisplayText = fld.Description
                        _modifiedDateUDF.Tooltip = fld.ToolTip
                        _modifiedDateUDF.SortOrder = fld.SortOrder
                        _modifiedDateUDF.DatValue = Date.Parse("1/1/1900")
                        _modifiedDateUDF.TargetId = _schoolID
                        _hasNewUnsavedValue = False
                    End If
                Next
            Else
                MessageBox.Show("No data requests from Corporate Organizer Administrator", "Closing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                BtnSave.Enabled = False
                Me.Close()
                Exit Sub
            End If

            ' LoadData returns False when there are no active decimal fields to show, and the form
            ' then closes.
            If LoadData() = False Then
                Me.Close()
                Exit Sub
            End If

            ' Set only after binding, so value changes raised while the grid fills do not enable
            ' Save.
            loadCompleted = True

            ' Tooltip text is copied from the ColToolTip cell to the label and value cells; empty
            ' or blank text is skipped.
            For Each row As DataGridViewRow In DGView.Rows
                If (row.Cells("ColToolTip").Value IsNot Nothing) Then
                    Dim helpText As String = DirectCast(row.Cells("ColToolTip").Value, String)

                    If helpText.Trim.Length > 0 Then
                        row.Cells("ColDisplay").ToolTipText = helpText.Trim
                        row.Cells("ColDecValue").ToolTipText = helpText.Trim()
                    End If
                End If
            Next

            Dim schoolRecord As School = School.Load(_schoolID)
            LblSchool.Text = schoolRecord.SchoolName

            DGView.Refresh()
            AddHandler DGView.EditingControlShowing, AddressOf DGView_EditingControlShowing

            ' Save starts enabled only when LoadData created rows that are not in the database
            ' yet.
            If _hasNewUnsavedValue = True Then
                BtnSave.Enabled = True
            Else
                BtnSave.Enabled = False
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show("Error Closing: " & ex.Message, "Error Closing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            BtnSave.Enabled = False
            Me.Close()
        End Try
    End Sub

    Private Sub FrmDataLoader_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The selection moves to the value cell of the current row, so typing starts there.
        If DGView.RowCount > 0 Then
            ' The caret starts in the value column.
            DGView.CurrentCell = DGView.Rows(DGView.CurrentCell.RowIndex).Cells("ColDecValue")
        End If
        DGView.Focus()
    End Sub

#End Region

    Private Sub BtnExit_Click(sender As Object, e As EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            SaveAll()
            ' Reloading after the save lets the grid rows reflect the saved state before Save is
            ' disabled again.
            LoadData()
            BtnSave.Enabled = False
        Catch ex As Exception
            MessageBox.Show("Error Saving: " & ex.Message, "Error Saving", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DGView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGView.CellValueChanged
        ' Ignored until loading finishes; after that, any edited cell marks the form as having
        ' unsaved changes.
        If loadCompleted Then
            BtnSave.Enabled = True
        End If

    End Sub

    Private Sub Tbx_Instructions_GotFocus(sender As Object, e As EventArgs) Handles Tbx_Instructions.GotFocus
        'prevent scrolling, it just looks unprofessional
        DGView.Focus()

    End Sub

    Private Sub Tbx_KeyUp(sender As Object, e As KeyEventArgs)
        Dim txt As TextBox = sender
        e.SuppressKeyPress = True

        Dim currentText As String = txt.Text
        ' IndexOf returns -1 when there is no point, which gives loc = 2, so loc > 2 means a point
        ' exists. For "12.345" the point is at 2 and loc is 5; the length 6 is over 5, so the text
        ' is cut to "12.34" and the caret goes to the end.
        Dim loc As Integer = (currentText.IndexOf(".") + 3)

        If (loc > 2 AndAlso currentText.Length > loc) Then
            DGView.CurrentRow.Cells("ColDecValue").ErrorText = "Value may only have two digits right of the decimal point"
            MessageBox.Show("Value may only have two digits right of the decimal point", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            txt.Text = currentText.Substring(0, loc)
            txt.SelectionStart = loc
        End If
    End Sub

    Private Sub Tbx_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        Dim txt As TextBox = sender

        ' Only control characters, digits, "." and "-" get through; any other key is swallowed.
        If (Not Char.IsControl(e.KeyChar) AndAlso
            Not Char.IsDigit(e.KeyChar) AndAlso
            e.KeyChar <> "." AndAlso
            e.KeyChar <> "-" AndAlso
            e.KeyChar <> ChrW(Keys.Back)) Then ' pressing back is not keychar
            e.Handled = True
            Exit Sub
        End If

        If e.KeyChar = "." Then
            ' A second decimal point is refused; for example, typing "." into "3.5" does nothing.
            Dim idx As Integer = txt.Text.IndexOf(".")
            If (idx > -1) Then
                ' They already entered a decimal.
                e.Handled = True
                Exit Sub
            End If
        End If

        If e.KeyChar = "-" Then
            ' A minus sign is accepted only when the caret is at the start of the text.
            If txt.SelectionStart > 0 Then
                e.Handled = True
            End If
        End If

    End Sub

    Private Function LoadData() As Boolean
        Try

            'Let's get the data that's already in the DB
            Dim udColl As UserDefinedDataCollection = UserDefinedDataCollection.LoadByUserDefinedExTID(_schoolID, _udfTableType.TypeId)
            Dim udDict As New Dictionary(Of Integer, UserDefinedData)

            For Each ud In udColl
                ' Dictionary.Add throws on a repeated field id; the catch below re-raises that
                ' error with a "Error Loading Data" prefix.
                udDict.Add(ud.UserDefinedFieldId, ud)
            Next

            _UDDataList = New BindingList(Of UserDefinedData)

            LblLastUpdate.Text = ""

            For Each fld In _udfColl
                ' The date field is not shown as a grid row; its stored row replaces the
                ' placeholder and fills the last-update label.
                If String.Compare(fld.DataClass, "dat", True) = 0 Then
                    If udDict.ContainsKey(fld.UserDefinedFieldId) Then
                        _modifiedDateUDF = udDict(fld.UserDefinedFieldId)
                        LblLastUpdate.Text = "Last Modified: " & _modifiedDateUDF.DatValue.ToShortDateString
                    End If

                ElseIf String.Compare(fld.DataClass, "dec", True) = 0 AndAlso
                    fld.Active = True Then

                    Dim udd As UserDefinedData
                    If udDict.ContainsKey(fld.UserDefinedFieldId) Then
                        ' An existing row takes the field's current label, tooltip and sort order,
                        ' so changes to the definitions appear without touching the saved value.
                        udd = udDict(fld.UserDefinedFieldId)
                        udd.DisplayText = fld.Description
                        udd.Tooltip = fld.ToolTip
                        udd.SortOrder = fld.SortOrder
                    Else
                        ' A field with no stored value gets a new zero-valued row for this school,
                        ' and the form is flagged as having unsaved data.
                        udd = New UserDefinedData
                        udd.UserDefinedFieldId = fld.UserDefinedFieldId
                        udd.DataClass = "dec"
                        udd.DisplayText = fld.Description
                        udd.Tooltip = fld.ToolTip
                        udd.SortOrder = fld.SortOrder
                        udd.DecValue = 0
                        udd.TargetId = _schoolID
                        _hasNewUnsavedValue = True
                    End If
                    _UDDataList.Add(udd)
                End If
            Next

            If _UDDataList.Count = 0 Then
                MessageBox.Show("There are no Corporate Organizer information requests at this time.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' The list is wrapped in a sortable binding list so DGView.Sort can order the rows by
            ' the bound sort-order column.
            UserDefinedDataBindingSource.DataSource = New SortableBindingList(Of UserDefinedData)(_UDDataList)

            DGView.Sort(ColSortOrder, System.ComponentModel.ListSortDirection.Ascending)
            Return True
        Catch ex As Exception
            Throw New Exception("Error Loading Data: " & ex.Message)
        End Try
    End Function

    Public Sub SaveAll()
        Try
            ' The date is stamped on every save, even when no value changed, where the request
            ' has a ModifiedDate field.
            If _modifiedDateUDF IsNot Nothing Then
                ' The date change sits between BeginEdit and EndEdit before Save writes the row.
                _modifiedDateUDF.BeginEdit()
                _modifiedDateUDF.DatValue = Now
                _modifiedDateUDF.EndEdit()
                _modifiedDateUDF.Save()
            End If

            For Each ud As UserDefinedData In UserDefinedDataBindingSource
                ' Only rows that are changed or not yet stored are written.
                If (ud.IsDirty OrElse ud.IsNew) Then
                    ud.Save()
                End If
            Next
        Catch ex As Exception
            ' The exception is rethrown unchanged; BtnSave_Click and FormClosing show it to the
            ' user.
            Throw
        End Try
    End Sub

    Private Sub DGView_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGView.CellEnter
        If (loadCompleted AndAlso
            TypeOf (DGView.CurrentCell.Value) Is Decimal) Then
            ' When the entered cell holds a Decimal, a Right-arrow keystroke is sent to the
            ' focused control; this happens only after loading.
            SendKeys.Send("{RIGHT}")
        End If
    End Sub

    Private Sub DGView_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles DGView.CellStateChanged
        If (loadCompleted AndAlso
            String.Compare(DGView.Columns(e.Cell.ColumnIndex).Name, "ColDisplay", True) = 0) Then
            ' Entering the label column sends the selection one column to the right, which assumes
            ' the value column sits directly after it.
            DGView.CurrentCell = DGView.Item(e.Cell.ColumnIndex + 1, e.Cell.RowIndex)
            DGView.Focus()
        End If
    End Sub

    Private Sub DGView_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGView.CellValidating
        'check for double entries
        If String.Compare(DGView.Columns(e.ColumnIndex).Name, "ColDecValue", True) = 0 Then
            ' Spaces at the ends and comma separators are removed first, so "1,250.50" is checked
            ' as "1250.50".
            Dim valueText = CStr(e.FormattedValue).Trim().Replace(",", "")
            ' The cell's error marker is cleared before each check, so a corrected value removes
            ' an earlier error.
            DGView.CurrentRow.Cells("ColDecValue").ErrorText = "" 'clear it to start off with

            If Not IsNumeric(valueText) Then
                DGView.CurrentRow.Cells("ColDecValue").ErrorText = "Value must be a whole number, a decimal number or zero"
                NotifyUserAndForceRedo("Value must be a whole number, a decimal number or zero", e)
            End If
        End If
    End Sub

    Private Sub DGView_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DGView.EditingControlShowing
        ' The grid reuses its editing TextBox, so the handlers are attached once; attaching them
        ' again would run each one several times per key.
        If Not _IsHandlerAdded AndAlso DGView.CurrentCell.ColumnIndex = ColDecValue.Index Then
            ' e.Control is converted to TextBox; only the value column's editor is used here.
            Dim t As TextBox = e.Control

            If t IsNot Nothing Then
                AddHandler t.KeyPress, New KeyPressEventHandler(AddressOf Tbx_KeyPress)
                AddHandler t.KeyUp, AddressOf Tbx_KeyUp
                _IsHandlerAdded = True
            End If
        End If
    End Sub

    Private Shared Sub NotifyUserAndForceRedo(ByVal errorMessage As String, ByVal e As DataGridViewCellValidatingEventArgs)
        MessageBox.Show(errorMessage, "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Cancelling validation keeps the user in the cell until a numeric value is entered.
        e.Cancel = True
    End Sub

    Private lockScreen As LockScreenHelper.LockSplash = Nothing
    Private _formLoop As LockScreenHelper.FormIterate
    Private isLocked As Boolean
    Private maxSize As New Size

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' On the reposition message, the FormIterate helper is created on first use for this
        ' form's name, the open forms are moved, and the returned size is used to size the lock
        ' splash.
        If m.Msg = SharedModule.WIN32_MESSAGES.WM_REPOSITION Then
            If _formLoop Is Nothing Then
                _formLoop = New LockScreenHelper.FormIterate(Name)
            End If

            maxSize = _formLoop.RepositionOpenForms
            ' ShowLockSplash runs through Invoke and opens a modal dialog, whose message loop
            ' still lets the unlock message reach WndProc.
            Invoke(New MethodInvoker(AddressOf ShowLockSplash))

        ElseIf m.Msg = SharedModule.WIN32_MESSAGES.WM_UNLOCKED Then
            ' Unlocking closes and frees the splash and clears isLocked, so the next reposition
            ' message can show a splash again.
            If Not lockScreen Is Nothing Then
                lockScreen.Close()
                lockScreen.Dispose()
                lockScreen = Nothing
                isLocked = False
            End If

            If _formLoop IsNot Nothing Then _formLoop.RestoreOpenFormPositions()

        Else
            ' The two custom messages are handled here and are not passed on to the base class;
            ' all other messages are.
            MyBase.WndProc(m)
        End If

    End Sub

    Private Sub ShowLockSplash()
        ' isLocked stops a second splash from opening if another reposition message arrives while
        ' one is already showing.
        If Not isLocked Then
            isLocked = True
            lockScreen = New LockScreenHelper.LockSplash(Me, maxSize)
            lockScreen.ShowDialog(Me)
        End If
    End Sub


End Class
