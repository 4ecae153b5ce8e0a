' Wraps a list of items in list-box style selection logic. Items holds the entries. Each public
' selection setter, whether by value, text, item, item data, list index or navigator position,
' ends in SelectedIndex, while clears and removals write the selection field directly and raise no
' selection event. Entries come either from DataSource, which BindData turns into DataRow,
' DataRowView or plain enumerated objects, or from AddItem and AddItemsFromDataView, which wrap
' text and data in ClassComboBoxWrapperBinding. DisplayMember and ValueMember choose the column or
' property that supplies text and value. Events from the inner list are re-raised with this
' control as sender, private flags mute some of them while the list is rebuilt, and an optional
' navigator is kept in step with the selection in both directions.
Imports System.ComponentModel
Imports System.Web.Script.Serialization

Public Class ClassLogicListBoxWrapper : Inherits LogicClassControlBase

    ''' <summary>
    ''' Raised only while DoNotInvokeItemsChanged is False; DoNotUpdateUI sets that flag, and
    ''' AddItemsFromDataView and the navigator rebind set it for the length of their rebuild.
    ''' </summary>
    Public Event ItemsChanged()

    Public Sub New()
    End Sub


    ''' <summary>
    ''' When a parent is given, the control adds itself to the parent's Controls collection; with
    ''' Nothing, Parent is simply left as Nothing.
    ''' </summary>
    Public Sub New(ByVal _parent As LogicFormWrapper)
        Me.Parent = _parent
        If _parent IsNot Nothing Then
            Me.Parent.Controls.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Inner list whose events are handled further down and re-raised as this class's events.
    ''' ScriptIgnore keeps Items out of JavaScriptSerializer output.
    ''' </summary>
    Private WithEvents _Items As New GenericListWrapper(Of Object)
    <ScriptIgnore()>
    Public ReadOnly Property Items As GenericListWrapper(Of Object)
        Get
            Return _Items

        End Get

    End Property

    Public Event ItemInserted(ByVal sender As Object, ByVal Item As Object, ByVal Index As Integer)
    Public Event ItemsCleared(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event ItemAdded(ByVal Sender As Object, ByVal item As Object)
    Public Event ItemRemoved(ByVal Sender As Object, ByVal item As Object)
    Public Event IndexRemoved(ByVal Sender As Object, ByVal index As Integer)
    Public Event ItemCheckChanged(ByVal Sender As Object, ByVal index As Integer)
    ''' <summary>
    ''' When blank or whitespace, text falls back to each item's ToString. Otherwise it names a
    ''' column for DataRow and DataRowView items, or a public property for other items. ValueMember
    ''' works the same way for values, and the item itself is returned when ValueMember is blank.
    ''' </summary>
    Public Property DisplayMember As String
    Public Property ValueMember As String

    Public Event SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event DataSourceChanged(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' When True, a change of SelectedIndex raises no SelectedIndexChanged, but the navigator
    ''' position is still written.
    ''' </summary>
    Public Property DoNoInvokeSelectedIndexChanged As Boolean
    Private _EnableNavigation As Boolean
    <ScriptIgnore()>
    Public Property EnableNavigation As Boolean
        Get
            Return _EnableNavigation

        End Get
        Set(ByVal value As Boolean)
            _EnableNavigation = value
            InitializeNavigator()
        End Set
    End Property
    Private DoNotInvokeItemsChanged As Boolean
    <ScriptIgnore()>
    Public Property DoNotUpdateUI As Boolean
        Get
            Return DoNotInvokeItemsChanged
        End Get
        Set(ByVal value As Boolean)
            DoNotInvokeItemsChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Set only inside the navigator rebind, where it also stops the cleared handler from resetting
    ''' the selection.
    ''' </summary>
    Private DoNotInvokeItemsCleared As Boolean
    Private DoNotInvokeItemsAdded As Boolean
    ''' <summary>
    ''' -1 means no selection; the value, text and item getters then return Nothing or an empty
    ''' string.
    ''' </summary>
    Private _SelectedIndex As Integer = -1
    Public Property SelectedIndex As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current index raises nothing, but the navigator position below is
            ' written on every assignment, changed or not.
            If value = _SelectedIndex Then
            Else
                _SelectedIndex = value

                Try

                    Try
                        If DoNoInvokeSelectedIndexChanged = False Then
                            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                        End If
                    Catch ex As Exception
                        Throw ex
                    End Try
                Finally

                End Try
            End If
            If _Navigator IsNot Nothing Then _Navigator.Position = _SelectedIndex
        End Set
    End Property


    Public ReadOnly Property ListCount As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Property ListIndex As Integer
        Get
            Return SelectedIndex
        End Get
        Set(ByVal value As Integer)
            SelectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the selected item's text. Assigning selects the first item whose text matches ignoring
    ''' case, and leaves the selection as it was when none matches.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return SelectedText
        End Get
        Set(ByVal value As String)
            SelectedText = value
        End Set
    End Property

    Public Function GetPropertyValue(ByVal obj As Object, ByVal PropName As String) As Object
        'Create Instance of PropertyInfo class. This class will provide the property with name in PropName from the Type Class
        If TypeOf obj Is DataRow OrElse TypeOf obj Is DataRowView Then Return obj(PropName)
        ' Rows and row views have already been read through their column indexer above. Any other
        ' object needs a public property named PropName, otherwise GetProperty returns Nothing and
        ' the GetValue call throws.
        Dim typ As Type = obj.GetType()
        Dim prpinfoObj As System.Reflection.PropertyInfo
        prpinfoObj = typ.GetProperty(PropName)
        Dim objReturn As Object
        objReturn = prpinfoObj.GetValue(obj, System.Reflection.BindingFlags.GetProperty, Nothing, Nothing, Nothing)
        Return objReturn
    End Function

    Private Function GetSelectedValue() As Object
        If _SelectedIndex < 0 Then
            Return Nothing
        End If

        ' With ValueMember set but no DataSource, the result is Nothing even for items added
        ' through AddItem. For example, after AddItem("A", 5) with ValueMember "Id" and no
        ' DataSource, the value is Nothing.
        If Trim(ValueMember) <> "" Then
            If _DataSource Is Nothing Then
                Return Nothing
            End If

            ' The casts match what BindData and the rebind store: DataRow items for a DataTable
            ' source and DataRowView items for a DataView source.
            If TypeOf _DataSource Is DataTable Then
                Return CType(Items(_SelectedIndex), DataRow)(ValueMember)
            ElseIf TypeOf _DataSource Is DataView Then
                Return CType(Items(_SelectedIndex), DataRowView)(ValueMember)
            Else
                Return GetPropertyValue(Items(_SelectedIndex), ValueMember)
            End If

        Else
            Return Items(_SelectedIndex)
        End If
    End Function

    Private Function GetSelectedText() As String
        If _SelectedIndex < 0 Then
            Return ""
        End If

        ' Mirrors GetSelectedText's counterpart for values, using DisplayMember; without a
        ' DataSource a set DisplayMember yields an empty string.
        If Trim(DisplayMember) <> "" Then
            If _DataSource Is Nothing Then
                Return ""
            End If

            If TypeOf _DataSource Is DataTable Then
                Return CType(Items(_SelectedIndex), DataRow)(DisplayMember)
            ElseIf TypeOf _DataSource Is DataView Then
                Return CType(Items(_SelectedIndex), DataRowView)(DisplayMember)
            Else
                Return GetPropertyValue(Items(_SelectedIndex), DisplayMember)
            End If

        Else
            Return Items(_SelectedIndex).ToString
        End If
    End Function

    ''' <summary>
    '''     Gets or sets the value(s) of the specified data member for the selected item(s) in the list box
    ''' </summary>    
    <ScriptIgnore()>
    Public Property SelectedValue As Object
        Get
            Return GetSelectedValue()
        End Get
        Set(ByVal value As Object)
            ' Scans from index 0 and stops at the first match, so with duplicates the lowest index
            ' wins. When nothing matches, the selection stays as it was.
            For index = 0 To Items.Count - 1
                If TypeOf (Items(index)) Is ClassComboBoxWrapperBinding Then

                    Dim itmThis As ClassComboBoxWrapperBinding = Items(index)

                    ' Binding items match on either Data or Text, both compared as strings, so a
                    ' value of 5 matches Data 5 and a value of "Apple" matches text "Apple".
                    If itmThis.Data & "" = value & "" Then
                        SelectedIndex = index
                        Exit Property
                    ElseIf itmThis.Text = value & "" Then
                        SelectedIndex = index
                        Exit Property
                    End If

                Else
                    If Trim(ValueMember) <> "" Then
                        Dim itemValue As Object = GetPropertyValue(Items(index), ValueMember)

                        ' Uses VB's late-bound = comparison, so an Integer 5 matches a column or
                        ' property holding a Long 5.
                        If itemValue = value Then
                            SelectedIndex = index
                            Exit Property
                        End If
                    Else
                        ' Without ValueMember, Object.Equals uses the item's own equality: boxed
                        ' value types match by value, and reference types match by whatever Equals
                        ' they define.
                        If Object.Equals(Items(index), value) Then
                            SelectedIndex = index
                            Exit Property

                        End If
                    End If
                End If


            Next index

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the text of the selected item in the list box.
    ''' </summary>
    <ScriptIgnore()>
    Public Property SelectedText As String
        Get
            Return GetSelectedText()
        End Get
        Set(ByVal value As String)
            For index = 0 To Items.Count - 1
                If Trim(DisplayMember) <> "" Then
                    ' Case-insensitive through ToUpper, so "apple" selects "Apple".
                    ' SetListIndexOnBasisOfItemText compares exactly instead.
                    If GetPropertyValue(Items(index), DisplayMember).ToString.ToUpper = value.ToString.ToUpper Then
                        SelectedIndex = index
                        Exit Property
                    End If
                Else
                    If Items(index).ToString.ToUpper = value.ToString.ToUpper Then
                        SelectedIndex = index
                        Exit Property

                    End If
                End If

            Next index

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets currently selected item in the ListBox.
    ''' </summary>
    <ScriptIgnore()>
    Public Property SelectedItem As Object
        Get
            If _SelectedIndex < 0 Then
                Return Nothing
            End If

            Return Items(_SelectedIndex)
        End Get
        Set(ByVal value As Object)
            For index = 0 To Items.Count - 1
                ' Matches by ToString rather than by reference. The first item with the same text
                ' as value is selected, which can be an earlier item than value itself.
                If Items(index).ToString = value.ToString Then
                    SelectedIndex = index
                    Exit Property
                End If
            Next
        End Set
    End Property


    Private _DataSource As Object


    <ScriptIgnore()>
    Public Property [DataSource] As Object
        Get
            Return _DataSource
        End Get
        Set(ByVal value As Object)
            ' The navigator is repointed and DataSourceChanged is raised before BindData runs, so
            ' handlers of that event still see the old Items.
            _DataSource = value
            If _Navigator IsNot Nothing Then _Navigator.DataSource = _DataSource
            RaiseEvent DataSourceChanged(Me, New EventArgs)
            Call BindData()
        End Set
    End Property

    Private Sub BindData()
        Items.Clear()
        If _DataSource Is Nothing Then Exit Sub

        ' A DataTable contributes every row of its Rows collection in table order, regardless of
        ' DefaultView sort or filter; the navigator rebind reads DefaultView instead. Any other
        ' source must implement IEnumerable, or the cast throws.
        If TypeOf _DataSource Is DataTable Then
            For Each itm As DataRow In CType(_DataSource, DataTable).Rows
                Items.Add(itm)
            Next
        ElseIf TypeOf _DataSource Is DataView Then
            For Each itm As DataRowView In CType(_DataSource, DataView)
                Items.Add(itm)
            Next
        Else
            For Each itm In CType(_DataSource, System.Collections.IEnumerable)
                Items.Add(itm)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Raises DataSourceChanged on every call, in addition to any ItemAdded forwarded from the
    ''' inner list.
    ''' </summary>
    Public Sub AddItem(ByVal [Item] As String, Optional ByVal [ItemData] As Integer = 0)
        Items.Add(New ClassComboBoxWrapperBinding([Item], [ItemData]))
        RaiseEvent DataSourceChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Default property, so lb(2) reads the data of item 2: Data for binding items, 0 for plain
    ''' strings, and the item itself otherwise.
    ''' </summary>
    Default Public Property [ItemData](ByVal Index As Integer) As Object
        Get
            If TypeOf (Items(Index)) Is ClassComboBoxWrapperBinding Then
                Return CType(Items(Index), ClassComboBoxWrapperBinding).Data
            ElseIf TypeOf (Items(Index)) Is String Then
                Return 0
            Else
                Return Items(Index)
            End If
        End Get
        Set(ByVal value As Object)
            If TypeOf (Items(Index)) Is ClassComboBoxWrapperBinding Then
                CType(Items(Index), ClassComboBoxWrapperBinding).Data = value
            Else
                ' A non-binding item is replaced by a binding whose text is the item converted to
                ' a string. For example, a plain "Apple" becomes a binding with text "Apple" and
                ' the given data.
                Items(Index) = New ClassComboBoxWrapperBinding(Items(Index) & "", value)
            End If
        End Set
    End Property
    Public Sub AddItemsFromDataView(ByVal ParaDataView As DataView, ByVal ParaDataField As Integer, ByVal ParaDisplayField As Integer, Optional ByVal ParaClear As Boolean = True)

        Dim KeepItemsChangedMuted As Boolean = DoNotInvokeItemsChanged
        Try


            If ParaClear Then
                Items.Clear()
                ' The selection is reset directly, without SelectedIndexChanged. A clearing fill
                ' therefore raises DataSourceChanged twice: once after the clear and once after
                ' the rows are added.
                _SelectedIndex = -1
                RaiseEvent DataSourceChanged(Me, New EventArgs)
            End If

            DoNotInvokeItemsChanged = True
            ' The view is read, so its sort and filter decide which rows are added and in which
            ' order. Both field arguments are column ordinals.
            For Each datRow As DataRowView In ParaDataView
                ' Display text goes first and data second, the same order AddItem uses. Each added
                ' row can still raise ItemAdded.
                Items.Add(New ClassComboBoxWrapperBinding(datRow(ParaDisplayField), datRow(ParaDataField)))
            Next datRow

            DoNotInvokeItemsChanged = KeepItemsChangedMuted

            RaiseEvent DataSourceChanged(Me, New EventArgs)
        Catch ex As Exception
            ' The flag is restored here so a failed fill does not leave ItemsChanged muted unless
            ' DoNotUpdateUI had muted it.
            DoNotInvokeItemsChanged = KeepItemsChangedMuted
            Throw ex

        End Try

    End Sub

    Public Sub RemoveItem(ByVal Index As Integer)
        ' Index must be valid for Items. The selection is adjusted by writing the field, so no
        ' SelectedIndexChanged is raised.
        Items.RemoveAt(Index)
        ' Removing the selected item resets the selection to -1, and a selection after the removed
        ' index moves down with its item. For example, with 5 items and index 3 selected, removing
        ' index 1 leaves index 2 selected.
        If Index = _SelectedIndex Then
            _SelectedIndex = -1
        ElseIf Index < _SelectedIndex Then
            _SelectedIndex -= 1
        End If
        ' Catches a selection that still points past the end after the adjustment and resets it to
        ' -1.
        If _SelectedIndex > Items.Count - 1 Then _SelectedIndex = -1
        RaiseEvent DataSourceChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Returns the binding Text, the string itself or ToString. Unlike ItemList, it ignores
    ''' DisplayMember.
    ''' </summary>
    Public Function [List](ByVal Index As Integer) As String
        If TypeOf (Items(Index)) Is ClassComboBoxWrapperBinding Then
            Return CType(Items(Index), ClassComboBoxWrapperBinding).Text
        ElseIf TypeOf (Items(Index)) Is String Then
            Return CType(Items(Index), String)
        Else
            Return Items(Index).ToString
        End If
    End Function


    Public Sub SetListIndexOnBasisOfItemData(ByVal ParaItemData As Integer)
        ' Only binding items are checked. When none has matching Data, the selection is unchanged.
        ' The match is selected through SelectedItem, which compares by ToString.
        For Each itmObj In Items
            If TypeOf (itmObj) Is ClassComboBoxWrapperBinding Then
                Dim itmOI As ClassComboBoxWrapperBinding = itmObj
                If itmOI.Data = ParaItemData Then
                    SelectedItem = itmObj
                    Exit Sub
                End If
            End If
        Next
    End Sub


    Public Sub SetListIndexOnBasisOfItemText(ByVal ParaItemText As String, Optional ByVal ParaAddItem As Boolean = False, Optional ByVal ParaItemData As Integer = 0)
        Dim foundObj = False
        ' Exact, case-sensitive match on binding Text or plain strings. The Exit Sub on a match
        ' means the code after the loop runs only when nothing matched.
        For Each itmObj In Items
            If TypeOf (itmObj) Is ClassComboBoxWrapperBinding Then
                Dim itmOI As ClassComboBoxWrapperBinding = itmObj
                If itmOI.Text = ParaItemText Then
                    SelectedItem = itmObj
                    foundObj = True
                    Exit Sub
                End If
            ElseIf TypeOf (itmObj) Is String Then
                Dim itmOI As String = itmObj
                If itmOI = ParaItemText Then
                    SelectedItem = itmObj
                    foundObj = True
                    Exit Sub
                End If
            End If
        Next

        If foundObj = False Then
            ' A missing text is appended and selected. For example, with 3 items the new one lands
            ' at index 3, and ListIndex becomes 3.
            If ParaAddItem Then
                Call AddItem(ParaItemText, ParaItemData)
                ListIndex = ListCount - 1

            End If
        End If
    End Sub

    Private Sub _Items_IndexRemoved(ByVal sender As Object, ByVal index As Integer) Handles _Items.IndexRemoved
        RaiseEvent IndexRemoved(Me, index)
    End Sub

    Private Sub _Items_ItemAdded(ByVal sender As Object, ByVal Item As Object) Handles _Items.ItemAdded
        ' Muted by DoNotInvokeItemsAdded while the navigator rebind refills the list.
        If DoNotInvokeItemsAdded Then Exit Sub
        RaiseEvent ItemAdded(Me, Item)
    End Sub

    Private Sub _Items_ItemInserted(ByVal sender As Object, ByVal Item As Object, ByVal Index As Integer) Handles _Items.ItemInserted
        RaiseEvent ItemInserted(Me, Item, Index)
    End Sub

    Private Sub _Items_ItemRemoved(ByVal sender As Object, ByVal Item As Object) Handles _Items.ItemRemoved
        RaiseEvent ItemRemoved(Me, Item)
    End Sub

    Private Sub _Items_ItemsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Items.ItemsChanged
        If DoNotInvokeItemsChanged Then Exit Sub
        RaiseEvent ItemsChanged()
    End Sub
    Private Sub _Items_ItemsCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Items.ItemsCleared
        If DoNotInvokeItemsCleared Then Exit Sub
        ' A muted clear also skips this reset. That lets the rebind's DataTable and DataView
        ' branches keep the old index until the saved position is restored.
        _SelectedIndex = -1
        RaiseEvent ItemsCleared(Me, e)
    End Sub


    Private WithEvents _Navigator As ClassLogicNavigatorWrapper
    <ScriptIgnore()>
    Public Property Navigator As ClassLogicNavigatorWrapper
        Get
            ' Reading Navigator while navigation is off throws WarningException. While navigation
            ' is on, a navigator that was set to Nothing is created on demand.
            If _EnableNavigation = False Then
                Throw New WarningException("List does not support navigation")
            End If
            If _Navigator Is Nothing Then InitializeNavigator()
            Return _Navigator

        End Get
        Set(ByVal value As ClassLogicNavigatorWrapper)
            _Navigator = value
        End Set
    End Property

    Private Sub InitializeNavigator()
        If _EnableNavigation = False Then
            _Navigator = Nothing
            Exit Sub
        End If

        ' Binds the new navigator to DataSource, or to Items when no data source is set, so
        ' entries built by AddItem can be navigated too.
        _Navigator = New ClassLogicNavigatorWrapper

        If DataSource Is Nothing Then
            _Navigator.DataSource = Items
        Else
            _Navigator.DataSource = DataSource
        End If
    End Sub
    Private Sub _Navigator_CurrentChanged() Handles _Navigator.CurrentChanged
        ' Navigator moves go through the SelectedIndex setter, so they raise SelectedIndexChanged
        ' and write the same position back to the navigator.
        SelectedIndex = _Navigator.Position
    End Sub

    Private Sub _Navigator_Rebind() Handles _Navigator.Rebind
        Dim KeepItemsChangedMuted As Boolean = DoNotInvokeItemsChanged
        Try
            If _DataSource IsNot Nothing Then

                ' Saved before the rebuild so that the selection returns to the same index
                ' afterwards, raising SelectedIndexChanged only if the index moved.
                Dim SavedPosition = _Navigator.Position
                Dim RebindView As DataView = Nothing

                If TypeOf _DataSource Is DataTable Then
                    ' In the DataTable branch, clear, change and add notifications all stay muted
                    ' for the whole rebuild. The Finally block restores every flag, including
                    ' after an exception, and keeps changes muted when DoNotUpdateUI is set.
                    DoNotInvokeItemsCleared = True
                    DoNotInvokeItemsChanged = True
                    Items.Clear()
                    DoNotInvokeItemsAdded = True


                    RebindView = CType(_DataSource, DataTable).DefaultView

                    For Each itm As DataRowView In RebindView
                        ' Stores each underlying DataRow in DefaultView order. The item type
                        ' matches BindData's, but the order follows the view's sort and filter.
                        Items.Add(itm.Row)
                    Next
                    DoNotInvokeItemsAdded = False

                ElseIf TypeOf _DataSource Is DataView Then
                    ' In this branch only clear and add notifications are muted; ItemsChanged
                    ' stays as the caller left it. Items are the view's DataRowView objects, as in
                    ' BindData.
                    DoNotInvokeItemsCleared = True

                    Items.Clear()

                    DoNotInvokeItemsCleared = False


                    DoNotInvokeItemsAdded = True
                    RebindView = CType(_DataSource, DataView)

                    For Each itm As DataRowView In RebindView
                        Items.Add(itm)
                    Next

                Else
                    DoNotInvokeItemsCleared = True
                    Items.Clear()

                    DoNotInvokeItemsCleared = False

                    DoNotInvokeItemsAdded = True
                    ' Other sources are reloaded by reassigning DataSource from the navigator,
                    ' which runs the setter, raises DataSourceChanged and calls BindData. Its
                    ' clear runs with clear notifications unmuted, so the cleared handler may
                    ' reset the selection to -1 before the saved position is restored.
                    DataSource = _Navigator.DataSource
                End If

                SelectedIndex = SavedPosition

            End If


        Catch ex As Exception
            Throw ex

        Finally
            DoNotInvokeItemsCleared = False
            DoNotInvokeItemsChanged = KeepItemsChangedMuted

            DoNotInvokeItemsAdded = False
        End Try

    End Sub

    Public Event ItemValueChanged(ByVal index As Integer)

    ''' <summary>
    ''' Forwards value changes with only the index; no sender is passed.
    ''' </summary>
    Private Sub _Items_ItemValueChanged(ByVal index As Integer) Handles _Items.ItemValueChanged
        RaiseEvent ItemValueChanged(index)

    End Sub

    Public ReadOnly Property ItemList As String()
        Get
            Dim itemTexts As New List(Of String)

            ' With navigation on, a DisplayMember and a table or view source, texts are read
            ' straight from the view rather than from Items. The list therefore follows the
            ' current view order even when Items was built in table order.
            If EnableNavigation AndAlso Trim(DisplayMember) <> "" AndAlso (TypeOf _DataSource Is DataTable OrElse TypeOf _DataSource Is DataView) Then
                Dim navView As DataView = Nothing
                If TypeOf _DataSource Is DataTable Then
                    navView = CType(_DataSource, DataTable).DefaultView
                ElseIf TypeOf _DataSource Is DataView Then
                    navView = CType(_DataSource, DataView)
                End If

                If navView IsNot Nothing Then
                    For Each itm In navView
                        itemTexts.Add(itm(DisplayMember))
                    Next
                End If
            Else
                For index = 0 To Items.Count - 1

                    If TypeOf (Items(index)) Is ClassComboBoxWrapperBinding Then
                        itemTexts.Add(CType(Items(index), ClassComboBoxWrapperBinding).Text)
                    ElseIf TypeOf (Items(index)) Is String Then
                        itemTexts.Add(CType(Items(index), String))
                    Else
                        ' Data-bound rows and row views use DisplayMember through their column
                        ' indexer. Other objects, and every item when DisplayMember or DataSource
                        ' is unset, use ToString.
                        If DataSource IsNot Nothing Then
                            If Trim(DisplayMember) <> "" Then
                                If TypeOf _DataSource Is DataTable Then
                                    itemTexts.Add(Items(index)(DisplayMember))
                                ElseIf TypeOf _DataSource Is DataView Then
                                    itemTexts.Add(Items(index)(DisplayMember))
                                Else
                                    itemTexts.Add(Items(index).ToString)
                                End If
                            Else
                                itemTexts.Add(Items(index).ToString)
                            End If
                        Else
                            itemTexts.Add(Items(index).ToString)
                        End If
                    End If
                Next
            End If


            Return itemTexts.ToArray
        End Get
    End Property

End Class
