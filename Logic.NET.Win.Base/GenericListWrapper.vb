' Wraps a generic list so that adding, inserting, removing, clearing and setting items raise
' events around the base list operation. Add, Insert, Remove and RemoveAt first raise a Before
' event, and a handler that sets handled on the LogicHandledEventArgs cancels both the base call
' and the events that follow it. Because these members use Shadows, calls made through a List(Of
' T) reference go straight to the base methods and raise none of these events.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

<Serializable()> _
	Public Class GenericListWrapper(Of T)
	Inherits System.Collections.Generic.List(Of T)


#Region "  events  "
	'we delegated add, a procedure wrapper for add events so we can fire it from here.
	Public Event BeforeAddItem(ByVal sender As Object, ByVal item As T, ByVal e As LogicHandledEventArgs)
	Public Event BeforeRemoveItem(ByVal sender As Object, ByVal item As T, ByVal e As LogicHandledEventArgs)
	Public Event BeforeRemoveIndex(ByVal sender As Object, ByVal Index As Integer, ByVal e As LogicHandledEventArgs)

	Public Event ItemsChanged(ByVal sender As Object, ByVal e As EventArgs)
	Public Event ItemAdded(ByVal sender As Object, ByVal Item As T)
	Public Event ItemInserted(ByVal sender As Object, ByVal Item As T, ByVal Index As Integer)
	Public Event ItemRemoved(ByVal sender As Object, ByVal Item As T)
	Public Event IndexRemoved(ByVal sender As Object, ByVal index As Integer)

	Public Event ItemsCleared(ByVal sender As Object, ByVal e As EventArgs)
	Public Event ItemValueChanged(ByVal index As Integer)

	''' <summary>
	''' Has the shape of an EventArgs handler, so it can be attached to other objects' events; it
	''' ignores its arguments and raises ItemsChanged with this list as sender.
	''' </summary>
	Protected Sub BubbleEvent(ByVal sender As Object, ByVal e As EventArgs)
           RaiseEvent ItemsChanged(Me, New EventArgs)
       End Sub


#End Region


#Region "  contstructors "

       Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Binary serialization skips this field, so a deserialized list starts with False.
	''' </summary>
	<NonSerialized()> _
	Private _DoNotAddItems As Boolean

	<Xml.Serialization.XmlIgnore()> _
	<Web.Script.Serialization.ScriptIgnoreAttribute()> _
 Public Property DoNotAddItems() As Boolean
		Get
			Return _DoNotAddItems
		End Get
		Set(ByVal value As Boolean)
			_DoNotAddItems = value
		End Set
	End Property

	Public Sub New(ByVal capacity As Integer)
		MyBase.New(capacity)
	End Sub

	Public Sub New(ByVal collection As IEnumerable(Of T))


		MyBase.New(collection)
	End Sub

#End Region

	''' <summary>
	''' Add and Insert share the first flag, and Remove and RemoveAt share the second; each flag is
	''' True only while its Before event is being raised.
	''' </summary>
	Dim DoNotInvokeBeforeAddItem, DoNotInvokeBeforeRemoveItem As Boolean

	Public Shadows Sub Add(ByVal item As T)
		Try

			Dim args As New LogicHandledEventArgs
			If Not DoNotInvokeBeforeAddItem Then
				DoNotInvokeBeforeAddItem = True
				' While handlers run, the flag is True, so a handler that calls Add or Insert on
				' this list adds the item directly without a nested BeforeAddItem.
				RaiseEvent BeforeAddItem(Me, item, args)
				DoNotInvokeBeforeAddItem = False
			End If
               If Not args.handled Then
				MyBase.Add(item)
				RaiseEvent ItemAdded(Me, item)
				RaiseEvent ItemsChanged(Me, New EventArgs)
			End If


		Catch ex As Exception
			' Clears the guard if a handler throws, so later adds still raise BeforeAddItem, and
			' passes the exception on to the caller.
			DoNotInvokeBeforeAddItem = False ' just in case.
			Throw
		End Try
	End Sub

	''' <summary>
	''' No BeforeAddItem is raised, so handlers cannot cancel this. The collection is enumerated a
	''' second time after the base add to raise ItemAdded for each item, then ItemsChanged once.
	''' </summary>
	Public Shadows Sub AddRange(ByVal collection As IEnumerable(Of T))
		MyBase.AddRange(collection)
		For Each item As T In collection
			RaiseEvent ItemAdded(Me, item)
		Next
		RaiseEvent ItemsChanged(Me, New EventArgs)
	End Sub

	Public Shadows Sub Remove(ByVal item As T)
		Try
			Dim args As New LogicHandledEventArgs
			If Not DoNotInvokeBeforeRemoveItem Then
				DoNotInvokeBeforeRemoveItem = True
				RaiseEvent BeforeRemoveItem(Me, item, args)
				DoNotInvokeBeforeRemoveItem = False
			End If
               If Not args.handled Then
				' ItemRemoved fires only when the item was found, and no ItemsChanged is raised
				' here.
				If MyBase.Remove(item) Then RaiseEvent ItemRemoved(Me, item)
			End If
		Catch ex As Exception
			DoNotInvokeBeforeRemoveItem = False
			Throw
		End Try
	End Sub

	Public Shadows Sub RemoveAt(ByVal index As Integer)
		Try
			Dim args As New LogicHandledEventArgs
			If Not DoNotInvokeBeforeRemoveItem Then
				DoNotInvokeBeforeRemoveItem = True
				RaiseEvent BeforeRemoveIndex(Me, index, args)
				DoNotInvokeBeforeRemoveItem = False
			End If
               If Not args.handled Then
				' An index outside 0 to Count-1 throws here, after BeforeRemoveIndex has already
				' run. If an item is removed at index 2 of 5, IndexRemoved reports 2, which now
				' holds the former item 3.
				MyBase.RemoveAt(index)
				RaiseEvent IndexRemoved(Me, index)
			End If
		Catch ex As Exception
			DoNotInvokeBeforeRemoveItem = False
			Throw
		End Try
	End Sub


	Public Shadows Sub Insert(ByVal index As Integer, ByVal item As T)
		Try

			Dim args As New LogicHandledEventArgs
			If Not DoNotInvokeBeforeAddItem Then
				DoNotInvokeBeforeAddItem = True
				RaiseEvent BeforeAddItem(Me, item, args)
				DoNotInvokeBeforeAddItem = False
			End If
               If Not args.handled Then
				MyBase.Insert(index, item)
				RaiseEvent ItemInserted(Me, item, index)
				RaiseEvent ItemsChanged(Me, New EventArgs)
			End If

		Catch ex As Exception
			DoNotInvokeBeforeAddItem = False ' just in case.
			Throw
		End Try
	End Sub


	''' <summary>
	''' Raises no Before event, so a clear cannot be cancelled.
	''' </summary>
	Public Shadows Sub Clear()
		MyBase.Clear()
		RaiseEvent ItemsCleared(Me, New EventArgs)
		RaiseEvent ItemsChanged(Me, New EventArgs)
	End Sub

	Default Public Shadows Property Item(ByVal Index As Integer) As T
		Get
			Return MyBase.Item(Index)
		End Get
		Set(ByVal value As T)
			' Raises only ItemValueChanged, which carries no sender, and not ItemsChanged.
			MyBase.Item(Index) = value
			RaiseEvent ItemValueChanged(Index)
		End Set
	End Property

End Class
