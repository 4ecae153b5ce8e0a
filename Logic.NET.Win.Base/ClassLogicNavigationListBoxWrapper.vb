' Presents one list control backed by two list wrappers, a plain list and a checked list, and
' routes calls through whichever one Style selects. InitializeListBox points ActiveListBox and
' _Navigator at the chosen wrapper, shows it and refills it. FillList rebuilds the items from the
' stored ListItems and m_ListItemData arrays. The List and Style setters end in a refill, and so
' does the ListItemData setter once a list is held, while AddItem, Clear, RemoveItem and
' AddItemsFromDataView change the active list directly. Item, selection and navigator events from
' the wrappers are re-raised with this wrapper as the sender.
Imports System.Web.Script.Serialization


Public Class ClassLogicNavigationListBoxWrapper
    Inherits LogicClassControlBase


    Private CurrIndex As Integer
    Private NewIndex As Integer
    Private CurrItem As ClassForListBoxBinding

    ''' <summary>
    ''' Typed as Object, so member calls through it such as Items.Add or SelectedIndex are bound at
    ''' run time against whichever wrapper it holds.
    ''' </summary>
    Private ActiveListBox As Object

    ''' <summary>
    ''' Source strings for FillList, also overwritten each time the List getter runs.
    ''' </summary>
    Private ListItems() As String

    ''' <summary>
    ''' Item data kept as strings, one slot per source string plus one; FillList turns each entry
    ''' into a whole-number string.
    ''' </summary>
    Private m_ListItemData() As String


    Public Event SelectedIndexChanged(ByVal OldIndex As Integer, ByVal NetIndex As Integer)
    Public Event DataSourceChanged(ByVal Sender As Object, ByVal e As EventArgs)

    Private DoNotInvokeSelectedIndexChanged As Boolean

    Public Event ItemPositionChanged(ByVal index As Integer)

    Private WithEvents StandardListBox As ClassLogicListBoxWrapper
    Private WithEvents CheckBoxListBox As ClassLogicCheckedListBoxWrapper
    Public Event ItemInserted(ByVal sender As Object, ByVal Item As Object, ByVal Index As Integer)
    Public Event ItemsCleared(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event ItemAdded(ByVal Sender As Object, ByVal item As Object)
    Public Event ItemRemoved(ByVal Sender As Object, ByVal item As Object)
    Public Event IndexRemoved(ByVal Sender As Object, ByVal index As Integer)
    Public Event ItemCheckChanged(ByVal Sender As Object, ByVal index As Integer)

    ''' <summary>
    ''' Assigning this WithEvents field moves its handlers to the new navigator, so
    ''' ItemPositionChanged follows the active wrapper.
    ''' </summary>
    Private WithEvents _Navigator As ClassLogicNavigatorWrapper

    Public Sub New()
        MyBase.New()

        ' Both wrappers are built up front and kept; only ActiveListBox and _Navigator change when
        ' Style does.
        StandardListBox = New ClassLogicListBoxWrapper
        CheckBoxListBox = New ClassLogicCheckedListBoxWrapper
        ActiveListBox = StandardListBox
        StandardListBox.EnableNavigation = True
        CheckBoxListBox.EnableNavigation = True
        InitializeListBox()

    End Sub

    Public Sub New(ByVal _parent As LogicFormWrapper)
        MyBase.New()
        ' The parent's Controls gets this control only when it is absent, so it is never added
        ' twice.
        Me.Parent = _parent
        If _parent IsNot Nothing Then
            If Not _parent.Controls.Contains(Me) Then
                Me.Parent.Controls.Add(Me)
            End If
        End If
        ' The child lists get the same parent. _Navigator is attached by InitializeListBox.
        StandardListBox = New ClassLogicListBoxWrapper(Me.Parent)
        CheckBoxListBox = New ClassLogicCheckedListBoxWrapper(Me.Parent)
        ActiveListBox = StandardListBox
        StandardListBox.EnableNavigation = True
        CheckBoxListBox.EnableNavigation = True
        InitializeListBox()
    End Sub

    Public Property ListIndex() As Integer
        Get
            ' Reads follow m_Style, while writes go through ActiveListBox. Both point at the same
            ' list once InitializeListBox has run.
            If m_Style = EnumListStyle.CheckBox Then
                Return CheckBoxListBox.SelectedIndex
            End If
            Return StandardListBox.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            ActiveListBox.SelectedIndex = Value
        End Set
    End Property

    Public ReadOnly Property ListCount() As Integer
        Get
            Return ActiveListBox.Items.Count
        End Get
    End Property

    Private m_Style As EnumListStyle = EnumListStyle.Standard
    <System.ComponentModel.Category("Behavior (Navigator)"), _
    System.ComponentModel.DefaultValue(EnumListStyle.Standard)> _
    Public Property Style() As EnumListStyle
        Get
            Return m_Style
        End Get
        Set(ByVal Value As EnumListStyle)
            ' InitializeListBox already refills the new list, so the FillList after it clears and
            ' fills the list a second time and DataSourceChanged fires for both passes.
            m_Style = Value
            InitializeListBox()
            FillList()
        End Set
    End Property

    <System.ComponentModel.Category("Behavior (Navigator)"), _
    System.ComponentModel.DefaultValue(EnumListStyle.Standard)> _
    Public Enum EnumListStyle
        Standard
        CheckBox
    End Enum

    Private Sub FillList()
        ' Without source strings there is nothing to pair the data with, so the data array is
        ' reset and the current items are left untouched.
        If ListItems Is Nothing Then
            m_ListItemData = Nothing
            Exit Sub
        End If

        ActiveListBox.Items.Clear()
        If m_ListItemData Is Nothing Then
            ' ReDim takes an upper bound, so the array gets ListItems.Length + 1 slots; for 3
            ' strings the indices run from 0 to 3, and Preserve below keeps existing values while
            ' padding or trimming to that size.
            ReDim m_ListItemData(ListItems.Length)
        End If

        ReDim Preserve m_ListItemData(ListItems.Length)
        Dim n As Integer = 0
        For n = 0 To m_ListItemData.Length - 1
            ' Each entry becomes the whole number Val reads from its start, so "12abc" gives "12",
            ' while "abc" or Nothing gives "0".
            m_ListItemData(n) = CInt(Val(m_ListItemData(n) & ""))
        Next
        n = 0
        ' Nothing entries, such as the trailing slot the List getter leaves, are skipped and do
        ' not advance n. Each AddItem raises DataSourceChanged, and one more event follows the
        ' loop.
        For Each item As String In ListItems
            If item Is Nothing Then
                Continue For
            End If
            ' The string entry is converted to Integer for AddItem's ItemData parameter; the loop
            ' above makes sure it parses.
            AddItem(item, m_ListItemData(n))
            n += 1
        Next
        RaiseEvent DataSourceChanged(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Returns the checked wrapper's items whether or not it is the active list; GetListBoxItems
    ''' does the same for the plain wrapper.
    ''' </summary>
    Public Function GetCheckedLisItems() As LogicCheckedListBoxItemCollection
        Return CheckBoxListBox.Items
    End Function

    Public Function GetListBoxItems() As GenericListWrapper(Of Object)
        Return StandardListBox.Items
    End Function

    Public Property List() As String()
        Get
            ' Using the count as upper bound leaves one extra slot at the end holding Nothing, so
            ' 3 items give an array of 4. Reading also replaces ListItems, so a later Style change
            ' refills from the current items.
            ReDim ListItems(ActiveListBox.Items.Count)
            Dim n As Integer = 0

            For Each item In ActiveListBox.Items
                ListItems(n) = item.ToString
                n += 1

            Next
            Return ListItems
        End Get
        Set(ByVal Value() As String)
            ListItems = Value
            FillList()
        End Set
    End Property

    Public Property ListItemData() As String()
        Get
            Return m_ListItemData
        End Get
        Set(ByVal Value() As String)
            m_ListItemData = Value
            ' Data set before the list is kept for it, since filling without a list drops the data.
            If ListItems IsNot Nothing Then FillList()
        End Set
    End Property
    Public Sub AddItem(ByVal Item As String, Optional ByVal ItemData As Integer = 0)
        ' Display text and data are paired in a ClassForListBoxBinding, and DataSourceChanged
        ' fires on every call.
        ActiveListBox.Items.Add(New ClassForListBoxBinding(Item, ItemData))
        RaiseEvent DataSourceChanged(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Clear and RemoveItem change only the displayed list; ListItems and m_ListItemData keep their
    ''' contents.
    ''' </summary>
    Public Sub Clear()
        ActiveListBox.Items.Clear()
    End Sub

    Public Sub RemoveItem(ByVal Index As Integer)
        ActiveListBox.Items.RemoveAt(Index)
    End Sub
    ''' <summary>
    ''' Default member, so wrapper(i) reads or sets a check state as 1 or 0, and any nonzero value
    ''' checks the item. In Standard style the getter returns 0 and the setter does nothing.
    ''' </summary>
    Default Public Property Selected(ByVal Index As Integer) As Int16
        Get
            If TypeOf ActiveListBox Is ClassLogicCheckedListBoxWrapper Then
                If CType(ActiveListBox, ClassLogicCheckedListBoxWrapper).Items.GetItemChecked(Index) Then
                    Return 1
                End If
            End If
            Return 0
        End Get
        Set(ByVal Value As Int16)
            If TypeOf ActiveListBox Is ClassLogicCheckedListBoxWrapper Then
                CType(ActiveListBox, ClassLogicCheckedListBoxWrapper).Items.SetItemChecked(Index, IIf(Value = 0, False, True))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Late-bound through ActiveListBox, so the item at Index must expose a Data member at run
    ''' time; Index defaults to 0.
    ''' </summary>
    Public Property ItemData(Optional ByVal Index As Integer = 0) As Object
        Get
            Return ActiveListBox.Items(Index).Data
        End Get
        Set(ByVal Value As Object)
            ActiveListBox.Items(Index).Data = Value
        End Set
    End Property

    ''' <summary>
    ''' A checked list reports its own count, while a plain list counts 1 when a row is selected and
    ''' 0 otherwise.
    ''' </summary>
    Public ReadOnly Property SelCount() As Integer
        Get
            If TypeOf ActiveListBox Is ClassLogicCheckedListBoxWrapper Then
                Return CType(ActiveListBox, ClassLogicCheckedListBoxWrapper).SelCount
            ElseIf TypeOf ActiveListBox Is ClassLogicListBoxWrapper Then
                If CType(ActiveListBox, ClassLogicListBoxWrapper).SelectedIndex >= 0 Then
                    Return 1
                End If
                Return 0
            End If
            Return 0
        End Get
    End Property

    Private Sub InitializeListBox()
        m_Style = Style
        ActiveListBox = StandardListBox
        If m_Style = EnumListStyle.CheckBox Then
            ActiveListBox = CheckBoxListBox
            _Navigator = CheckBoxListBox.Navigator
        Else
            ActiveListBox = StandardListBox
            _Navigator = StandardListBox.Navigator
        End If
        ' The newly active list is emptied, shown and raised above the other before FillList
        ' repopulates it. During construction ListItems is still Nothing, so the list stays empty.
        ActiveListBox.Items.Clear()
        ActiveListBox.Visible = True
        ActiveListBox.BringToFront()
        FillList()
    End Sub

    Private Function GetItemData(ByVal Index As Integer) As Integer
        ' Reads through StandardListBox's default member or CheckBoxListBox.ItemData and parses
        ' with Val. Any exception is swallowed and the function returns 0.
        Try
            If Style = EnumListStyle.Standard Then
                Return Val(StandardListBox(Index))
            End If
            Return Val(CheckBoxListBox.ItemData(Index))

        Catch ex As Exception

        End Try

    End Function

    Public Sub SelectedItemMoveUp()

    End Sub
    Public Sub SelectedItemMoveDown()

    End Sub

    Public Sub AddItemsFromDataView(ByVal ParaDataView As System.Data.DataView, ByVal ParaDataField As Integer, ByVal ParaDisplayField As Integer, Optional ByVal ParaClear As Boolean = True)
        ' When ParaClear is False, the rows are appended after the existing items.
        If ParaClear Then
            ActiveListBox.Items.Clear()
        End If
        ' Rows come from the view, so its RowFilter and Sort limit and order them. The field
        ' arguments are column ordinals.
        For Each row As System.Data.DataRowView In ParaDataView
            ' Display column first and data column second, matching AddItem's order. These rows
            ' are not written to ListItems or m_ListItemData, the arrays FillList rebuilds from.
            ActiveListBox.Items.Add(New ClassForListBoxBinding(row(ParaDisplayField), row(ParaDataField)))
        Next

        ' One DataSourceChanged covers the whole batch, since rows go straight to the list rather
        ' than through AddItem.
        RaiseEvent DataSourceChanged(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Handlers for both wrappers stay attached whichever one is active, and each re-raises with Me
    ''' as sender so listeners see this wrapper.
    ''' </summary>
    Private Sub CheckBoxListBox_IndexRemoved(ByVal Sender As Object, ByVal index As Integer) Handles CheckBoxListBox.IndexRemoved
        RaiseEvent IndexRemoved(Me, index)
    End Sub

    Private Sub CheckBoxListBox_ItemAdded(ByVal Sender As Object, ByVal item As Object) Handles CheckBoxListBox.ItemAdded
        RaiseEvent ItemAdded(Me, item)
    End Sub

    Private Sub CheckBoxListBox_ItemCheckChanged(ByVal Sender As Object, ByVal index As Integer) Handles CheckBoxListBox.ItemCheckChanged
        RaiseEvent ItemCheckChanged(Me, index)
    End Sub

    Private Sub CheckBoxListBox_ItemInserted(ByVal sender As Object, ByVal Item As Object, ByVal Index As Integer) Handles CheckBoxListBox.ItemInserted
        RaiseEvent ItemInserted(Me, Item, Index)
    End Sub

    Private Sub CheckBoxListBox_ItemRemoved(ByVal Sender As Object, ByVal item As Object) Handles CheckBoxListBox.ItemRemoved
        RaiseEvent ItemRemoved(Me, item)
    End Sub

    Private Sub CheckBoxListBox_ItemsCleared(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CheckBoxListBox.ItemsCleared
        RaiseEvent ItemsCleared(Me, e)
    End Sub

    Private Sub StandardListBox_IndexRemoved(ByVal Sender As Object, ByVal index As Integer) Handles StandardListBox.IndexRemoved
        RaiseEvent IndexRemoved(Me, index)
    End Sub

    Private Sub StandardListBox_ItemAdded(ByVal Sender As Object, ByVal item As Object) Handles StandardListBox.ItemAdded
        RaiseEvent ItemAdded(Me, item)
    End Sub

    Private Sub StandardListBox_ItemInserted(ByVal sender As Object, ByVal Item As Object, ByVal Index As Integer) Handles StandardListBox.ItemInserted
        RaiseEvent ItemInserted(Me, Item, Index)
    End Sub

    Private Sub StandardListBox_ItemRemoved(ByVal Sender As Object, ByVal item As Object) Handles StandardListBox.ItemRemoved
        RaiseEvent ItemRemoved(Me, item)
    End Sub

    Private Sub StandardListBox_ItemsCleared(ByVal Sender As Object, ByVal e As System.EventArgs) Handles StandardListBox.ItemsCleared
        RaiseEvent ItemsCleared(Me, e)
    End Sub

    ''' <summary>
    ''' ScriptIgnore keeps the navigator out of JavaScriptSerializer output. The getter picks by
    ''' m_Style, so it returns the navigator InitializeListBox gave to _Navigator.
    ''' </summary>
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public ReadOnly Property Navigator() As ClassLogicNavigatorWrapper
        Get
            If m_Style = EnumListStyle.CheckBox Then
                Return CheckBoxListBox.Navigator
            End If
            Return StandardListBox.Navigator
        End Get
    End Property

    Private Sub _Navigator_CurrentChanged() Handles _Navigator.CurrentChanged

    End Sub


    ''' <summary>
    ''' Forwards from whichever navigator _Navigator currently holds.
    ''' </summary>
    Private Sub _Navigator_ItemPositionChanged(ByVal index As Integer) Handles _Navigator.ItemPositionChanged
        RaiseEvent ItemPositionChanged(index)
    End Sub

    Private Sub StandardListBox_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles StandardListBox.SelectedIndexChanged
        ' The first argument is passed as 0 rather than a prior index, and the second is read from
        ' ListIndex, which follows m_Style.
        RaiseEvent SelectedIndexChanged(0, ListIndex)
    End Sub

    Private Sub CheckBoxListBox_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CheckBoxListBox.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged(0, ListIndex)
    End Sub


End Class
