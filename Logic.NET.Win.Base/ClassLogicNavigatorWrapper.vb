' Reorders the items of a bound data source by moving the current item up, down, to the top or to
' the bottom, with the current index kept in Position. When the source is a DataTable whose
' default view is sorted, a move rewrites numbers in the column named by that sort, after a
' one-time pass numbers the view's rows from SeedValue + 1. Any other source has its items swapped
' in place, late bound, one neighbour at a time. Each move raises its click event first, then
' calls ResetBindings to raise Rebind, and any real change of Position raises CurrentChanged.
' OrderedList reads or writes the table's order numbers row by row.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Linq
Imports System.Web.Script.Serialization

''' <summary>
''' Designer metadata: DataSource and DataMember form the complex binding pair, and CurrentChanged
''' is the event a designer wires by default.
''' </summary>
<DefaultProperty("DataSource"), ComplexBindingProperties("DataSource", "DataMember"), DefaultEvent("CurrentChanged")> _
Public Class ClassLogicNavigatorWrapper
    Inherits LogicClassControlBase

#Region "Constructor"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets Parent and, when one is given, adds this control to the parent's Controls; a Nothing
    ''' parent leaves it unattached.
    ''' </summary>
    Public Sub New(ByVal _parent As LogicFormWrapper)
        Me.Parent = _parent
        If _parent Is Nothing = False Then
            Parent.Controls.Add(Me)
        End If
    End Sub
#End Region

#Region "Declarations"
    ''' <summary>
    ''' -1 means no current item; MoveUp and MoveFirst need a value above 0, MoveDown and MoveLast
    ''' one from 0 to Count - 2.
    ''' </summary>
    Private _Position As Integer = -1
    Private _DataSource As Object
    Private _DataMember As String
#End Region

#Region "Position Property"
    ''' <summary>
    ''' Excluded from JavaScriptSerializer output, as is DataSource, while DataMember, SeedValue and
    ''' OrderedList carry no such attribute.
    ''' </summary>
    <ScriptIgnoreAttribute()> _
    Public Property Position() As Integer
        Get
            Return _Position
        End Get
        Set(ByVal value As Integer)
            ' Only a real change raises CurrentChanged, so setting the same index twice in a row,
            ' as the list moves do, raises it once.
            If _Position <> value Then
                _Position = value
                RaiseEvent CurrentChanged()
            End If
        End Set
    End Property
#End Region

#Region "DataSource Property"
    <ScriptIgnoreAttribute()> _
    Public Property DataSource() As Object
        Get
            Return _DataSource
        End Get
        Set(ByVal value As Object)
            ' Setting a new source doesn't reset Position or raise any event.
            _DataSource = value
        End Set
    End Property
#End Region

#Region "Data Member Property"
    ''' <summary>
    ''' GetOrderedList reads this as the name of the column shown in each entry's Data; blank falls
    ''' back to the first column.
    ''' </summary>
    Public Property DataMember() As String
        Get
            Return _DataMember
        End Get
        Set(ByVal value As String)
            _DataMember = value
        End Set
    End Property
#End Region

#Region "ResetBindings Function"
    ''' <summary>
    ''' Rebind is the notice listeners get to reload after row values or list items are rewritten.
    ''' </summary>
    Public Sub ResetBindings()
        RaiseEvent Rebind()
    End Sub
#End Region

#Region "Order Field Function"
    ''' <summary>
    ''' Returns the view's whole Sort expression, which the rest of the class uses as a column name;
    ''' Nothing when the source is neither a DataTable nor a DataView.
    ''' </summary>
    Private ReadOnly Property OrderField() As String
        Get
            If TypeOf DataSource Is DataTable Then
                With DirectCast(DataSource, DataTable)
                    Return .DefaultView.Sort
                End With
            ElseIf TypeOf DataSource Is System.Data.DataView Then
                With DirectCast(DataSource, DataView)
                    Return .Sort
                End With
            End If
            Return Nothing
        End Get
    End Property
#End Region

#Region "SeedValue Property"
    ''' <summary>
    ''' Offset for the order numbers: view slot k holds k + SeedValue + 1, so with 0 the rows are
    ''' numbered 1, 2, 3.
    ''' </summary>
    Private m_SeedValue As Integer
    <DefaultValue(0)> _
    Public Property SeedValue() As Integer
        Get
            Return m_SeedValue
        End Get
        Set(ByVal value As Integer)
            m_SeedValue = value
        End Set
    End Property
#End Region

#Region "InitializeDataTable Function"
    Private Sub InitializeDataTable()
        ' Runs at most once per order column: it needs a DataTable source, a non-blank sort naming
        ' an existing column, and no INITIALIZED marker on that column.
        If DataSource Is Nothing = True Then Exit Sub
        If TypeOf DataSource Is DataTable = False Then Exit Sub
        If Trim(OrderField) = "" Then Exit Sub
        If DirectCast(DataSource, DataTable).Columns.Contains(OrderField) = False Then Exit Sub
        If DirectCast(DataSource, DataTable).Columns(OrderField).ExtendedProperties("INITIALIZED") Is Nothing = False Then Exit Sub
        Dim i As Integer = SeedValue
        ' The view's rows are copied to a list first, so new numbers that re-sort the view can't
        ' change which row gets which number. Example: SeedValue 10 and three rows give 11, 12, 13
        ' in current view order.
        Dim rows As List(Of DataRowView) = DirectCast(DataSource, DataTable).DefaultView.Cast(Of DataRowView).ToList()
        ' Every row enters edit mode before any write, and EndEdit commits them all afterward.
        rows.ForEach(Sub(row As DataRowView) row.BeginEdit())
        rows.ForEach(Sub(row As DataRowView)
                         i += 1
                         row(OrderField) = i
                     End Sub)
        rows.ForEach(Sub(row As DataRowView) row.EndEdit())
        ResetBindings()
        ' The marker is set after numbering, so later moves and OrderedList reads keep the numbers
        ' they write instead of renumbering.
        DirectCast(DataSource, DataTable).Columns(OrderField).ExtendedProperties.Add("INITIALIZED", True)
    End Sub
#End Region

#Region "AcceptChanges Function"
    Private Sub AcceptChanges()
        If TypeOf _DataSource Is DataTable Then
            ' Rows whose only change is the order column are marked Unchanged, so reorders made
            ' here won't show in GetChanges or in a data adapter update. Other pending inserts,
            ' edits and deletes are kept.
            For Each r As DataRow In DirectCast(_DataSource, DataTable).Rows
                If r.RowState = DataRowState.Modified AndAlso r.Table.Columns.Cast(Of DataColumn).All(Function(c) c.ColumnName = OrderField OrElse Equals(r(c, DataRowVersion.Original), r(c))) Then r.AcceptChanges()
            Next
        End If
    End Sub
#End Region

#Region "MoveUp Function"
    ''' <summary>
    ''' PrevClick is raised before any check, even when nothing moves.
    ''' </summary>
    Public Sub MoveUp()
        RaiseEvent PrevClick(Me, New EventArgs)
        If DataSource Is Nothing = False Then
            If Position > 0 Then
                Dim i As Integer = Position
                If TypeOf _DataSource Is DataTable Then
                    If (OrderField & "") <> "" Then
                        InitializeDataTable()
                        i = Position
                        Dim row, row1 As DataRowView
                        ' Both rows are fetched before either write, so a re-sort after the first
                        ' write doesn't change the second target. Example: Position 2, SeedValue
                        ' 0, orders 1, 2, 3: row 2 gets 2 and the row above gets 3, swapping slot
                        ' numbers, and Position becomes 1.
                        row = _DataSource.DefaultView(i)
                        row1 = _DataSource.DefaultView(i - 1)
                        i -= 1
                        row(OrderField) = i + SeedValue + 1
                        ' AcceptChanges after each write keeps an order edit alone from leaving
                        ' the row Modified.
                        AcceptChanges()
                        row1(OrderField) = i + 1 + SeedValue + 1
                        AcceptChanges()
                    End If
                    ' With no sort column the table is only rebound and Position stays where it
                    ' was.
                    ResetBindings()
                    Position = i
                Else
                    i = Position
                    Dim obj, obj2 As Object

                    ' Non-table sources are indexed late bound and need a read/write default
                    ' indexer. The item at Position and the one above trade places,
                    ' ItemPositionChanged is raised per written index, then IndexesSwapped for the
                    ' pair. Example: Position 3 swaps items 3 and 2 and leaves Position at 2.
                    obj = _DataSource(Position)
                    i -= 1
                    obj2 = _DataSource(i)

                    _DataSource(i) = obj
                    RaiseEvent ItemPositionChanged(i)
                    Position = i

                    _DataSource(i + 1) = obj2
                    RaiseEvent ItemPositionChanged(i + 1)

                    RaiseEvent IndexesSwapped(i, i + 1)


                    Position = i
                    ResetBindings()
                End If
            End If
        End If
    End Sub
#End Region

#Region "Count ReadOnly Property"
    ''' <summary>
    ''' Counts the table's Rows collection for a DataTable, the view's rows for a DataView, and
    ''' otherwise reads Count late bound.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            If DataSource Is Nothing = True Then
                Return 0
            ElseIf TypeOf DataSource Is DataTable Then
                With DirectCast(DataSource, DataTable)
                    Return .Rows.Count
                End With
            ElseIf TypeOf DataSource Is DataView Then
                With DirectCast(DataSource, DataView)
                    Return .Count
                End With
            Else
                Return DataSource.Count
            End If
        End Get
    End Property
#End Region

#Region "MoveDown Function"
    Public Sub MoveDown()
        RaiseEvent NextClick(Me, New EventArgs)
        If DataSource Is Nothing = False Then
            ' The current item must exist and not already be last.
            If Position >= 0 AndAlso Position < Count - 1 Then
                Dim i As Integer = Position
                If TypeOf _DataSource Is DataTable Then
                    If (OrderField & "") <> "" Then
                        InitializeDataTable()
                        i = Position
                        Dim row, row1 As DataRowView
                        ' Example: Position 1, SeedValue 0, orders 1, 2, 3: row 1 gets 3 and row 2
                        ' gets 2, swapping slot numbers, and Position becomes 2.
                        row = _DataSource.DefaultView(i)
                        row1 = _DataSource.DefaultView(i + 1)
                        i += 1
                        row(OrderField) = i + SeedValue + 1
                        AcceptChanges()
                        row1(OrderField) = i - 1 + SeedValue + 1
                        AcceptChanges()
                    End If
                    ResetBindings()
                    Position = i
                Else
                    i = Position
                    Dim obj, obj2 As Object

                    obj = _DataSource(Position)
                    i += 1
                    obj2 = _DataSource(i)

                    ' Swaps the item at Position with the next one, raising ItemPositionChanged
                    ' per written index and IndexesSwapped with the higher index first.
                    _DataSource(i) = obj
                    RaiseEvent ItemPositionChanged(i)
                    _DataSource(i - 1) = obj2
                    RaiseEvent ItemPositionChanged(i - 1)

                    RaiseEvent IndexesSwapped(i, i - 1)

                    Position = i
                    ResetBindings()
                End If
            End If
        End If
    End Sub
#End Region

#Region "MoveLast Function"
    Public Sub MoveLast()
        Try
            RaiseEvent LastClick(Me, New EventArgs)
            If DataSource Is Nothing = False Then
                If Position >= 0 AndAlso Position < Count - 1 Then
                    Dim i As Integer = Position
                    If TypeOf _DataSource Is DataTable Then
                        If (OrderField & "") <> "" Then
                            InitializeDataTable()
                            i = Position
                            Dim row, row1 As DataRowView
                            ' The moved row gets one past the last slot number and the last row
                            ' takes the last slot's number. The view rows from the original
                            ' position to the end are then read again and numbered on from the
                            ' original slot's number. Example: SeedValue 0, A1 B2 C3 D4, Position
                            ' 1: B gets 5 and D 4, the re-sorted view reads C, D, B from index 1,
                            ' these get 2, 3, 4, giving A1 C2 D3 B4, and Position becomes 3.
                            row1 = _DataSource.DefaultView(Count - 1)
                            row = _DataSource.DefaultView(i)
                            row(OrderField) = Count + SeedValue + 1
                            AcceptChanges()
                            row1(OrderField) = Count - 1 + SeedValue + 1
                            Dim _rows As New List(Of DataRowView)
                            Dim origin As Integer = i
                            i -= 1
                            While i < Count - 1
                                i += 1
                                row = _DataSource.DefaultView(i)
                                _rows.Add(row)
                            End While
                            i = origin
                            For Each row In _rows
                                i += 1
                                row(OrderField) = i - 1 + SeedValue + 1
                                AcceptChanges()
                            Next
                            i = Count - 1
                        End If
                        ResetBindings()
                    Else
                        i = Position
                        ' Bubbles the item to the end by swapping it with each following
                        ' neighbour, raising the swap events per step; Position is set once after
                        ' the loop.
                        While i < Count - 1
                            Dim obj, obj2 As Object
                            obj = _DataSource(i)
                            i += 1
                            obj2 = _DataSource(i)

                            _DataSource(i) = obj
                            RaiseEvent ItemPositionChanged(i)

                            _DataSource(i - 1) = obj2
                            RaiseEvent ItemPositionChanged(i - 1)

                            RaiseEvent IndexesSwapped(i, i - 1)

                        End While
                        ResetBindings()
                    End If

                    Position = i
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "MoveFirst Function"
    Public Sub MoveFirst()
        ' FirstClick is raised before any check, even when nothing moves.
        RaiseEvent FirstClick(Me, New EventArgs)

        If _DataSource Is Nothing = False Then
            If Position > 0 Then
                Dim i As Integer = Position
                If TypeOf _DataSource Is DataTable Then
                    If (OrderField & "") <> "" Then
                        InitializeDataTable()
                        i = Position
                        Dim row, row1 As DataRowView
                        ' The moved row gets SeedValue, one below slot 0's number, and the first
                        ' row takes slot 0's number. The view rows from the original position down
                        ' to 0 are then read again and numbered downward. Example: SeedValue 0, A1
                        ' B2 C3 D4, Position 2: C gets 0 and A 1, the re-sorted view gives B, A, C
                        ' from index 2 down, these get 3, 2, 1, leaving C1 A2 B3 D4 and Position
                        ' 0.
                        row1 = _DataSource.DefaultView(0)
                        row = _DataSource.DefaultView(i)
                        row(OrderField) = SeedValue
                        AcceptChanges()
                        row1(OrderField) = 0 + SeedValue + 1
                        Dim _rows As New List(Of DataRowView)
                        i += 1
                        Dim origin As Integer = i
                        While i > 0
                            i -= 1
                            row = _DataSource.DefaultView(i)
                            _rows.Add(row)
                        End While
                        i = origin - 1
                        For Each row In _rows
                            i -= 1
                            row(OrderField) = i + 1 + SeedValue + 1
                            AcceptChanges()
                        Next

                        i = 0

                    End If
                    ResetBindings()
                Else
                    i = Position
                    ' Bubbles the item to index 0 by successive swaps; Position follows it at each
                    ' step, so CurrentChanged is raised once per step.
                    While i > 0
                        Dim obj, obj2 As Object

                        obj = _DataSource(i)
                        i -= 1
                        obj2 = _DataSource(i)

                        _DataSource(i) = obj
                        RaiseEvent ItemPositionChanged(i)
                        Position = i

                        _DataSource(i + 1) = obj2
                        RaiseEvent ItemPositionChanged(i + 1)

                        RaiseEvent IndexesSwapped(i, i + 1)
                    End While
                    ResetBindings()
                End If
                Position = i
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reading this runs InitializeDataTable, so the order column can be numbered and Rebind raised
    ''' as a side effect, also when the control is serialized.
    ''' </summary>
    Public Property OrderedList() As List(Of OrderedListDet)
        Get
            Return GetOrderedList()
        End Get
        Set(ByVal value As List(Of OrderedListDet))
            SetOrderedList(value)
        End Set
    End Property
    ''' <summary>
    ''' Walks the table's Rows collection, not its sorted view, so Index is a Rows position and
    ''' entries come in storage order; a non-table source gives an empty list.
    ''' </summary>
    Private Function GetOrderedList() As List(Of OrderedListDet)
        Dim Lst As New List(Of OrderedListDet)
        InitializeDataTable()
        Dim x As Integer = 0
        If TypeOf _DataSource Is DataTable Then
            With DirectCast(_DataSource, DataTable)
                For x = 0 To .Rows.Count - 1
                    With .Rows(x)
                        Dim oListDet As New OrderedListDet
                        oListDet.Index = x
                        If Trim(_DataMember) <> "" Then
                            oListDet.Data = .Item(_DataMember) & ""
                        Else
                            oListDet.Data = .Item(0) & ""
                        End If
                        ' Without an order column every Order is 0.
                        oListDet.Order = If(Trim(OrderField) = "", 0, Val(.Item(OrderField)))
                        Lst.Add(oListDet)
                    End With
                Next
            End With
        End If
        Return Lst
    End Function
    Private Sub SetOrderedList(ByVal LstOrder As List(Of OrderedListDet))
        If TypeOf _DataSource Is DataTable Then
            With DirectCast(_DataSource, DataTable)
                ' Index is read as a Rows position, as OrderedList gives it, so a re-sort of the
                ' view after a write doesn't move the next lookup. A null list throws, non-table
                ' sources are ignored, and no AcceptChanges is called here.
                For Each orDet As OrderedListDet In LstOrder
                    Dim rowtoUpdate As DataRow = .Rows(orDet.Index)
                    rowtoUpdate(OrderField) = orDet.Order
                Next

            End With
        End If
    End Sub

#Region "Current Changed"
    ''' <summary>
    ''' CurrentChanged follows Position changes; the other two are raised only by moves on non-table
    ''' sources.
    ''' </summary>
    Public Event CurrentChanged()
    Public Event ItemPositionChanged(ByVal index As Integer)
    Public Event IndexesSwapped(ByVal index1 As Integer, ByVal index2 As Integer)

#End Region

#Region "RebindEvent"
    Public Event Rebind()
#End Region

#Region "FirstClick"
    ''' <summary>
    ''' Each is raised at the start of its matching move, before any check, so it fires even when no
    ''' item moves.
    ''' </summary>
    Public Event FirstClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PrevClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event NextClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event LastClick(ByVal sender As Object, ByVal e As EventArgs)
#End Region

End Class
