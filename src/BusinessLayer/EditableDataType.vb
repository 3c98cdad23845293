Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace BusinessLayer

    ''' <summary>
    ''' Base of the editable data classes. It keeps the values as loaded from the database, which
    ''' the update procedures send as their @original values, tracks the new and dirty states and
    ''' saves through the derived class's Internal methods.
    ''' </summary>
    Public MustInherit Class EditableDataType
        Implements IEditableObject
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' A copy of the record as read from the database or last saved, or Nothing while the
        ''' record has not been loaded.
        ''' </summary>
        Protected m_originallyLoadedData As Object
        Private _isNew As Boolean = True
        ''' <summary>
        ''' The values at BeginEdit, which CancelEdit puts back; Nothing outside an edit.
        ''' </summary>
        Private _editCopy As EditableDataType

#Region "Derived Class Members"

        Public MustOverride Property PrimaryKey() As Integer

        Protected MustOverride Sub InternalInsert(ByVal existingTransaction As SqlTransaction)
        Protected MustOverride Sub InternalUpdate(ByVal existingTransaction As SqlTransaction)
        Protected MustOverride Sub InternalDelete(ByVal existingTransaction As SqlTransaction)
        Protected MustOverride Sub InternalRead()
        Protected MustOverride Sub RestoreOriginalValues(ByVal obj As Object)

#End Region

#Region "State Properties"

        ''' <summary>
        ''' True until a key is assigned, by a loader or by an insert.
        ''' </summary>
        Public ReadOnly Property IsNew() As Boolean
            Get
                Return _isNew
            End Get
        End Property

        ''' <summary>
        ''' True when the current values differ from the loaded ones by the class's own Equals.
        ''' </summary>
        Public ReadOnly Property IsDirty() As Boolean
            Get
                Return m_originallyLoadedData IsNot Nothing AndAlso Not Equals(m_originallyLoadedData)
            End Get
        End Property

        Public ReadOnly Property IsInEdit() As Boolean
            Get
                Return _editCopy IsNot Nothing
            End Get
        End Property

        Protected ReadOnly Property LoadedData() As Object
            Get
                Return m_originallyLoadedData
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Inserts a new record, updates a dirty one and otherwise does nothing. The saved values
        ''' then count as the loaded ones.
        ''' </summary>
        Public Sub Save()
            If _isNew Then
                InternalInsert(Nothing)
            ElseIf IsDirty Then
                InternalUpdate(Nothing)
            Else
                Return
            End If
            MarkAsLoaded()
        End Sub

        ''' <summary>
        ''' A record that was read but not yet recorded as loaded, as a Load function returns it,
        ''' is recorded here, before its first edit.
        ''' </summary>
        Public Sub BeginEdit() Implements IEditableObject.BeginEdit
            If _editCopy Is Nothing Then
                If m_originallyLoadedData Is Nothing AndAlso Not _isNew Then MarkAsLoaded()
                _editCopy = CopyValues()
            End If
        End Sub

        Public Sub EndEdit() Implements IEditableObject.EndEdit
            _editCopy = Nothing
        End Sub

        Public Sub CancelEdit() Implements IEditableObject.CancelEdit
            If _editCopy IsNot Nothing Then
                RestoreOriginalValues(_editCopy)
                _editCopy = Nothing
            End If
        End Sub

#End Region

#Region "Protected Methods"

        Protected Sub NotifyPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Protected Sub SetNewFlag(ByVal value As Boolean)
            _isNew = value
        End Sub

        Protected Sub StoreLoadedData(ByVal data As Object)
            m_originallyLoadedData = data
        End Sub

        ''' <summary>
        ''' Records the current values as the ones read from the database.
        ''' </summary>
        Friend Sub MarkAsLoaded()
            Dim loaded As EditableDataType = CopyValues()
            loaded.m_originallyLoadedData = Nothing
            StoreLoadedData(loaded)
        End Sub

#End Region

        ''' <summary>
        ''' A copy of this record's fields, without its event handlers or edit state.
        ''' </summary>
        Private Function CopyValues() As EditableDataType
            Dim copy As EditableDataType = DirectCast(MemberwiseClone(), EditableDataType)
            copy.PropertyChangedEvent = Nothing
            copy._editCopy = Nothing
            Return copy
        End Function

    End Class

End Namespace
