' Wraps a list of arbitrary objects and tracks, by position, which items are checked and an
' integer data value for each position. Checked state sits in a set of indexes and item data in a
' dictionary keyed by index, both held apart from the items. Handlers for the base list's removal
' and clear events keep both aligned with item positions. The query members scan positions 0 to
' Count-1 to build their results.
Imports System.Web.Script.Serialization
Public Class LogicCheckedListBoxItemCollection
    Inherits GenericListWrapper(Of Object)
    ''' <summary>
    ''' IndexRemoved swaps in a new set, so a reference to this set taken earlier goes stale after
    ''' any removal.
    ''' </summary>
    Friend CheckedItemIndexes As New HashSet(Of Integer)
    Friend ItemDataCollection As New Dictionary(Of Integer, Integer)
    Friend Event ItemCheckedChanged(Index As Integer)
    Private SelectedIndex As Integer = -1

    Public Overloads Sub Add(Item As Object, Checked As Boolean)
        ' The item is appended first, so Count - 1 is its position. The event fires even when
        ' Checked is False.
        Add(Item)
        SetItemChecked(Count - 1, Checked)
    End Sub

    Friend Property ItemData(Index) As Integer
        Get
            If ItemDataCollection.ContainsKey(Index) Then Return ItemDataCollection(Index)
            ' Nothing for an Integer property is 0, so an unset index reads the same as one set to
            ' 0.
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If ItemDataCollection.ContainsKey(Index) Then
                ItemDataCollection(Index) = value
            Else
                ItemDataCollection.Add(Index, value)
            End If
        End Set
    End Property

    Public Function GetItemChecked(Index As Integer) As Boolean
        If CheckedItemIndexes.Contains(Index) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' There is no bounds check. An index at or beyond Count is stored but never shows in
    ''' SelectedIndexes or SelectedItems. ItemCheckedChanged fires even if the state did not change.
    ''' </summary>
    Public Sub SetItemChecked(Index As Integer, Checked As Boolean)
        If Checked = False Then
            If CheckedItemIndexes.Contains(Index) Then CheckedItemIndexes.Remove(Index)
        Else
            If CheckedItemIndexes.Contains(Index) = False Then CheckedItemIndexes.Add(Index)
        End If
        RaiseEvent ItemCheckedChanged(Index)
    End Sub

    Public Function DataList() As List(Of ClassForListBoxBinding)
        Dim rv As New List(Of ClassForListBoxBinding)
        For index = 0 To Me.Count - 1
            ' Text comes from the item's ToString and Data is an empty string, so values from
            ' ItemData are not carried over.
            Dim NewItem As New ClassForListBoxBinding(Me(index).ToString, "")
            NewItem.Checked = GetItemChecked(index)
            rv.Add(NewItem)
        Next
        Return rv
    End Function

    Public ReadOnly Property SelectedIndexes As Integer()
        Get
            Dim rv As New GenericListWrapper(Of Integer)
            For index = 0 To Count - 1
                If GetItemChecked(index) Then rv.Add(index)
            Next
            Return rv.ToArray
        End Get
    End Property

    ''' <summary>
    ''' JavaScriptSerializer skips this property, while SelectedIndexes is still serialized.
    ''' </summary>
    <ScriptIgnore()> _
    Public ReadOnly Property SelectedItems As GenericListWrapper(Of Object)
        Get
            Dim rv As New GenericListWrapper(Of Object)
            For index = 0 To Count - 1
                If GetItemChecked(index) Then rv.Add(Me(index))
            Next
            Return rv
        End Get
    End Property
    
    ''' <summary>
    ''' Keeps checked positions and item data aligned after a removal. Positions above the removed
    ''' one move down by one, and the removed position is dropped. Example: checked {1, 3, 5},
    ''' remove 3 → {1, 4}.
    ''' </summary>
    Private Sub LogicCheckedListBoxItemCollection_IndexRemoved(sender As Object, index As Integer) Handles MyBase.IndexRemoved
        ' New collections are built rather than edited during enumeration, and the entry at the
        ' removed index is dropped.
        Dim NewCheckedItemIndexes As New HashSet(Of Integer)
        For Each i As Integer In CheckedItemIndexes
            If i > index Then
                NewCheckedItemIndexes.Add(i - 1)
            ElseIf i < index Then
                NewCheckedItemIndexes.Add(i)
            End If
        Next
        CheckedItemIndexes = NewCheckedItemIndexes
        Dim NewItemDataCollection As New Dictionary(Of Integer, Integer)
        For Each d In ItemDataCollection
            If d.Key > index Then
                NewItemDataCollection.Add(d.Key - 1, d.Value)
            ElseIf d.Key < index Then
                NewItemDataCollection.Add(d.Key, d.Value)
            End If
        Next
        ItemDataCollection = NewItemDataCollection
    End Sub

    Private Sub LogicCheckedListBoxItemCollection_ItemsCleared(sender As Object, e As EventArgs) Handles MyBase.ItemsCleared
        ' Without this, old checks and data would carry over to new items added at the same
        ' positions.
        CheckedItemIndexes.Clear()
        ItemDataCollection.Clear()
    End Sub
End Class

Public Class ClassForListBoxBinding
    Public Text As String
    ''' <summary>
    ''' JavaScriptSerializer skips Data, so only Text and Checked are serialized.
    ''' </summary>
    <ScriptIgnore()> _
    Public Data As Object
    Public Checked As Boolean = False
    Overrides Function ToString() As String
        Return Text
    End Function
    Sub New (ParaText As String, ParaData As Object)
        Text = ParaText
        Data = ParaData
    End Sub
End Class
