Imports System.Collections.ObjectModel

Namespace BusinessLayer

    ''' <summary>
    ''' Base of the collections that the loaders fill. An item added here counts as read from the
    ''' database, so its current values become its loaded ones.
    ''' </summary>
    Public MustInherit Class EditableCollection(Of T As EditableDataType)
        Inherits Collection(Of T)

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            item.MarkAsLoaded()
            MyBase.InsertItem(index, item)
        End Sub

    End Class

End Namespace
