' Presents a checked item collection as a list-box-style control whose callers work by index, by
' parallel text and data arrays, and by checked state. Events from the inner collection are raised
' again with this wrapper as the sender. The selection setters raise SelectedIndexChanged unless
' DoNoInvokeSelectedIndexChanged is set. Items added here are ClassForListBoxBinding pairs of
' display text and data, built from the List and ListItemData arrays by FillList or from a
' DataView. When EnableNavigation is on, a navigator is bound to Items and kept in step with the
' selected index in both directions.
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization

Public Class ClassLogicCheckedListBoxWrapper
    Inherits LogicClassControlBase


    Private _EnableNavigation As Boolean
    <ScriptIgnore()> _
    Public Property EnableNavigation() As Boolean
        Get
            Return _EnableNavigation
        End Get
        Set(value As Boolean)
            _EnableNavigation = value
            ' Every set rebuilds the navigator, even if the value is unchanged. True replaces any
            ' navigator assigned through the Navigator setter with a new one bound to the current
            ' Items, and False drops it to Nothing.
            InitializeNavigator()
        End Set
    End Property

    Public Sub New()
        ' Creating the collection here wires its events through WithEvents before any caller
        ' touches Items.
        _Items = New LogicCheckedListBoxItemCollection
    End Sub


    Public Sub New(ByVal _parent As LogicFormWrapper)
        _Items = New LogicCheckedListBoxItemCollection
        Parent = _parent
        If Not _parent Is Nothing Then
            ' The Contains check keeps this wrapper from being added twice to the parent's
            ' Controls.
            If Not _parent.Controls.Contains(Me) Then
                Parent.Controls.Add(Me)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Assigning a new collection through Items moves the handlers below to it, but an existing
    ''' navigator keeps its old DataSource until InitializeNavigator runs again.
    ''' </summary>
    Private WithEvents _Items As LogicCheckedListBoxItemCollection
    <ScriptIgnore()> _
    Public Property Items() As LogicCheckedListBoxItemCollection
        Get
            Return _Items
        End Get
        Set(value As LogicCheckedListBoxItemCollection)
            _Items = value
        End Set
    End Property


    Public Event Refresh()
    Private ListItems As String()
    Private m_ListItemData As String()

    Public Event ItemInserted(sender As Object, Item As Object, Index As Integer)

    Public Event ItemsCleared(Sender As Object, e As EventArgs)
    Public Event ItemAdded(Sender As Object, item As Object)
    Public Event ItemRemoved(Sender As Object, item As Object)
    Public Event IndexRemoved(Sender As Object, index As Integer)
    Public Event ItemCheckChanged(Sender As Object, index As Integer)
    Public Event SelectedIndexChanged(Sender As Object, e As EventArgs)
    ''' <summary>
    ''' When True, the Selected, ListIndex and SelectedIndex setters still store the index but raise
    ''' no SelectedIndexChanged.
    ''' </summary>
    Public Property DoNoInvokeSelectedIndexChanged As Boolean
    Private Sub _Items_IndexRemoved(sender As Object, index As Integer) Handles _Items.IndexRemoved
        RaiseEvent IndexRemoved(Me, index)
    End Sub
    Private Sub _Items_ItemAdded(sender As Object, Item As Object) Handles _Items.ItemAdded
        RaiseEvent ItemAdded(Me, Item)
    End Sub
    Private Sub _Items_ItemCheckedChanged(Index As Integer) Handles _Items.ItemCheckedChanged
        RaiseEvent ItemCheckChanged(Me, Index)
    End Sub
    Private Sub _Items_ItemInserted(sender As Object, Item As Object, Index As Integer) Handles _Items.ItemInserted
        RaiseEvent ItemInserted(Me, Item, Index)
    End Sub

    Private Sub _Items_ItemRemoved(sender As Object, Item As Object) Handles _Items.ItemRemoved
        RaiseEvent ItemRemoved(Me, Item)
    End Sub
    Private _SelectedIndex As Integer
    Private Sub _Items_ItemsCleared(sender As Object, e As EventArgs) Handles _Items.ItemsCleared
        ' Clearing resets the selection to -1 without raising SelectedIndexChanged or moving the
        ' navigator.
        _SelectedIndex = -1
        RaiseEvent ItemsCleared(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Reads give 1 for checked and 0 for unchecked, and any nonzero write checks the item. A write
    ''' also selects the index: wrapper(3) = 1 checks item 3 and sets the index to 3, but unlike
    ''' SelectedIndex it leaves the navigator where it is.
    ''' </summary>
    Default Public Property [Selected](Index As Integer) As Short
        Get
            If _Items.GetItemChecked(Index) Then
                Return 1
            Else
                Return 0
            End If
        End Get
        Set(value As Short)
            _Items.SetItemChecked(Index, IIf(value = 0, False, True))
            _SelectedIndex = Index
            Try
                If DoNoInvokeSelectedIndexChanged = False Then
                    RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                End If

            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Set
    End Property

    <ScriptIgnore()>
    <XmlIgnore()>
    Public Property ListIndex() As Integer

        Get
            Return _SelectedIndex
        End Get
        Set(value As Integer)
            _SelectedIndex = value
            Try
                If DoNoInvokeSelectedIndexChanged = False Then
                    RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                End If
            Catch ex As Exception
                Throw ex
            Finally
            End Try
            ' Keeps the navigator position equal to the selection; the value is passed on without
            ' a range check.
            If Not _Navigator Is Nothing Then
                _Navigator.Position = _SelectedIndex
            End If
        End Set
    End Property
    ''' <summary>
    ''' Behaves exactly like ListIndex, and both share _SelectedIndex.
    ''' </summary>
    <ScriptIgnore()>
    <XmlIgnore()>
    Public Property SelectedIndex() As Integer

        Get
            Return _SelectedIndex
        End Get
        Set(value As Integer)
            _SelectedIndex = value
            Try
                If DoNoInvokeSelectedIndexChanged = False Then
                    RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                End If
            Catch ex As Exception
                Throw ex
            Finally
            End Try
            If Not _Navigator Is Nothing Then
                _Navigator.Position = _SelectedIndex
            End If
        End Set
    End Property
    ReadOnly Property ListCount() As Integer
        Get
            Return _Items.Count
        End Get
    End Property

    <ScriptIgnore()> _
    <XmlIgnore()> _
    Public Property List() As String()
        Get
            ' A VB array bound is an upper index, so this array holds Count + 1 slots. Three items
            ' give length 4, with slot 3 left Nothing, which FillList skips if the array is set
            ' back through List.
            ListItems = New String(_Items.Count) {}
            Dim intcount As Integer = 0
            For Each s In _Items
                ListItems(intcount) = s.ToString
                intcount += 1
            Next
            Return ListItems
        End Get
        Set(value As String())
            ' Rebuilds Items at once. Setting ListItemData afterwards rebuilds them again, this
            ' time with the data paired in.
            ListItems = value
            FillList()
        End Set
    End Property
    <ScriptIgnore()>
    <XmlIgnore()>
    Public Property ListItemData() As String()
        Get
            Return m_ListItemData
        End Get
        Set(value As String())
            m_ListItemData = value
            FillList()
        End Set
    End Property

    ''' <summary>
    ''' Bindings return their Data, plain String items return 0, and any other object returns
    ''' itself. Index is not range-checked here.
    ''' </summary>
    Public Property ItemData(Optional Index As Integer = 0) As Object
        Get
            If TypeOf _Items.Item(Index) Is ClassForListBoxBinding Then
                Return DirectCast(Me.Items.Item(Index), ClassForListBoxBinding).Data
            ElseIf TypeOf _Items.Item(Index) Is String Then
                Return 0
            End If
            Return _Items.Item(Index)
        End Get
        Set(value As Object)
            If TypeOf _Items.Item(Index) Is ClassForListBoxBinding Then
                DirectCast(_Items.Item(Index), ClassForListBoxBinding).Data = value
            Else
                ' Concatenating with "" turns a Nothing item into empty text. The plain item is
                ' then replaced in place by a binding that carries the new data.
                Dim binding As New ClassForListBoxBinding(_Items.Item(Index) & "", value)
                ' Copies the item's current checked state onto the binding before it takes the
                ' plain item's place.
                binding.Checked = Me.GetItemChecked(Index)
                _Items.Item(Index) = binding
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts checked items, since checked state is what this wrapper treats as selection.
    ''' </summary>
    Public ReadOnly Property SelCount() As Integer
        Get
            Return _Items.CheckedItemIndexes.Count
        End Get
    End Property

    Private Sub FillList()
        ' The Items setter accepts Nothing, so there may be no collection to fill, and
        ' ListItemData may be set before there is a List.
        If _Items Is Nothing OrElse ListItems Is Nothing Then Exit Sub
        _Items.Clear()
        Dim intcount As Integer = 0
        ' m_ListItemData is indexed by the count of non-Nothing entries seen so far. For List
        ' {"a", Nothing, "b"} it reads data slots 0 and 1, so the two arrays line up only after
        ' Nothing entries are dropped. Items past the end of the data get none.
        For Each s In ListItems
            If s Is Nothing Then
                Continue For
            End If
            If m_ListItemData Is Nothing Then
                AddItem(s)
            Else
                ' Missing data, past the end or Nothing, adds the item with the default data 0.
                If intcount > UBound(m_ListItemData) OrElse m_ListItemData(intcount) Is Nothing Then
                    AddItem(s)
                Else
                    ' Empty data becomes 0. Other text is converted to AddItem's Integer
                    ' parameter, so "12" gives 12 and non-numeric text throws during the refill.
                    AddItem(s, IIf(String.IsNullOrEmpty(m_ListItemData(intcount)), 0, m_ListItemData(intcount)))
                End If
            End If
            intcount += 1
        Next
        ' Raised once, after the whole refill, not once per item.
        RaiseEvent Refresh()
    End Sub


    Public Sub AddItem(Item As String, Optional ItemData As Integer = 0)
        _Items.Add(New ClassForListBoxBinding(Item, ItemData))
    End Sub
    Public Sub Clear()
        _Items.Clear()
    End Sub
    Public Sub RemoveItem(Index As Integer)
        _Items.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Val reads the leading number of the data, so "12abc" gives 12. Any exception, such as an
    ''' index out of range, is swallowed and gives 0.
    ''' </summary>
    Public Function GetItemData(Index As Integer) As Integer
        Dim result As Integer = 0
        Try
            result = Val(ItemData(Index))
        Catch


        End Try
        Return result
    End Function


    ''' <summary>
    ''' Both field parameters are column ordinals in the view's rows. Passing ParaClear as False
    ''' appends to the existing items.
    ''' </summary>
    Public Sub AddItemsFromDataView(ParaDataView As DataView, ParaDataField As Integer, ParaDisplayField As Integer, _
                                    Optional ParaClear As Boolean = True)

        If ParaClear Then
            _Items.Clear()
        End If


        ' This walks the view, so its row filter and sort order decide the items and their order.
        For Each ele As DataRowView In ParaDataView

            ' The display column gives the text and the data column the data. Neither is converted
            ' here, and no Refresh is raised.
            _Items.Add(New ClassForListBoxBinding(ele.Item(ParaDisplayField), _
                                                     ele.Item(ParaDataField)))


        Next

    End Sub

    ''' <summary>
    ''' Only changes the checked state, without touching SelectedIndex or raising
    ''' SelectedIndexChanged, unlike the default property.
    ''' </summary>
    Public Sub SetSelected(index As Integer, value As Boolean)
        _Items.SetItemChecked(index, value)
    End Sub

    Public Function GetItemChecked(Index As Integer) As Boolean
        Return Items.GetItemChecked(Index)
    End Function
    Public Sub SetItemChecked(Index As Integer, Checked As Boolean)
        Me.Items.SetItemChecked(Index, Checked)

    End Sub
    ''' <summary>
    ''' Returns the same collection call as CheckedItems below, so selected and checked items are
    ''' one set.
    ''' </summary>
    ReadOnly Property SelectedItems As GenericListWrapper(Of Object)
        Get
            Return Me.Items.SelectedItems()
        End Get
    End Property


    Private WithEvents _Navigator As ClassLogicNavigatorWrapper
    <ScriptIgnore()>
    Property Navigator() As ClassLogicNavigatorWrapper
        Get
            ' With navigation off, reading the navigator throws. With it on, a Nothing navigator,
            ' such as one cleared through the setter, is created on demand.
            If Not _EnableNavigation Then Throw New WarningException("List does not support navigation")
            If _Navigator Is Nothing Then
                InitializeNavigator()
            End If
            Return _Navigator
        End Get
        Set(value As ClassLogicNavigatorWrapper)
            _Navigator = value
        End Set
    End Property

    Private Sub InitializeNavigator()
        If _EnableNavigation Then
            _Navigator = New ClassLogicNavigatorWrapper
            _Navigator.DataSource = Me.Items
        Else
            _Navigator = Nothing
        End If
    End Sub

    Private Sub _Navigator_CurrentChanged() Handles _Navigator.CurrentChanged
        ' Moving the navigator goes through ListIndex, so it raises SelectedIndexChanged (unless
        ' suppressed) and writes the position back to the navigator.
        Me.ListIndex = _Navigator.Position
    End Sub

    Private Sub _Navigator_ItemPositionChanged(index As Integer) Handles _Navigator.ItemPositionChanged
        ' Brings the collection's checked state into line with the binding's own Checked flag at
        ' that index. Plain items are left as they are.
        If TypeOf (Me.Items.Item(index)) Is ClassForListBoxBinding Then
            Items.SetItemChecked(index, DirectCast(Items.Item(index), ClassForListBoxBinding).Checked)
        End If

    End Sub

    Private Sub _Navigator_Rebind() Handles _Navigator.Rebind
        Try
            ' Only a non-binding current item triggers Refresh and reselection. Any exception,
            ' such as a position outside Items, is swallowed.
            If Not TypeOf (Me.Items.Item(_Navigator.Position)) Is ClassForListBoxBinding Then

                RaiseEvent Refresh()
                Me.SelectedIndex = _Navigator.Position
            End If

        Catch ex As Exception

        End Try

    End Sub

    <ScriptIgnore()>
    ReadOnly Property CheckedItems() As GenericListWrapper(Of Object)
        Get
            Return Me.Items.SelectedItems()
        End Get
    End Property

    Public ReadOnly Property SelectedIndexes As Integer()
        Get
            Return Me.Items.SelectedIndexes
        End Get
    End Property

    Public Function DataList() As List(Of ClassForListBoxBinding)
        Return Me.Items.DataList
    End Function
    Private Sub _Navigator_IndexesSwapped(index1 As Integer, index2 As Integer) Handles _Navigator.IndexesSwapped
        Try
            ' Swaps the checked states of the two indexes, but only when the item at index1 is not
            ' a binding; errors are swallowed.
            If Not TypeOf (Me.Items.Item(index1)) Is ClassForListBoxBinding Then

                Dim checked1 As Boolean = Items.GetItemChecked(index1)
                Dim checked2 As Boolean = Items.GetItemChecked(index2)


                Items.SetItemChecked(index2, checked1)
                Items.SetItemChecked(index1, checked2)


            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
