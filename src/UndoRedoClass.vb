''' <summary>
''' History of snapshots for undo and redo. AddItem drops every item past the current one, so a
''' new edit after an undo starts a new branch. Items that can be cloned (such as FormMain's row
''' arrays) are handed out as copies, so editing what CurrentItem returned leaves the history as it
''' was.
''' </summary>
Public Class UndoRedoClass(Of T)

    Private items As New List(Of T)
    ''' <summary>
    ''' Index of the current item; -1 while the history is empty.
    ''' </summary>
    Private current As Integer = -1

    Public Sub AddItem(ByVal item As T)
        items.RemoveRange(current + 1, items.Count - current - 1)
        items.Add(item)
        current = items.Count - 1
    End Sub

    Public Sub Undo()
        If CanUndo Then current = current - 1
    End Sub

    Public Sub Redo()
        If CanRedo Then current = current + 1
    End Sub

    Public ReadOnly Property CurrentItem As T
        Get
            If TypeOf items(current) Is ICloneable Then Return CType(CType(items(current), ICloneable).Clone(), T)
            Return items(current)
        End Get
    End Property

    Public ReadOnly Property CanUndo As Boolean
        Get
            Return current > 0
        End Get
    End Property

    Public ReadOnly Property CanRedo As Boolean
        Get
            Return current < items.Count - 1
        End Get
    End Property

    Public Sub Clear()
        items.Clear()
        current = -1
    End Sub

End Class
