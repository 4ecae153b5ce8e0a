''' <summary>
''' Owner of a grid's rows, columns and cell styles. It draws nothing; each change is raised as an
''' event for the host to redraw.
''' </summary>
Public Class LogicVirtualGrid
    ''' <summary>
    ''' Each event only relays a call from a row or column definition. Handlers get the row or
    ''' column index, or the changed definition itself, depending on the event.
    ''' </summary>
    Public Event RowRemoved(Index As Integer)
    Public Event RowUserDataUpdated(Row As Integer)
    Public Event RowHeightUpdated(Row As GridRowDef)
    Public Event ColVisibleUpdated(Col As GridColDef)
    Public Event ColWidthUpdated(Col As GridColDef)
    Public Event ColUserDataUpdated(Col As Integer)

    ''' <summary>
    ''' Set once in New, with this grid as owner, and never replaced.
    ''' </summary>
    Public ReadOnly Property Rows As GridRows
    Public ReadOnly Property Cols As GridCols

    ''' <summary>
    ''' Friend so the collections can reach it. ItemHasBeenRemoved swaps in a new list, so a
    ''' reference to Styles taken before a row removal keeps pointing at the old list.
    ''' </summary>
    Friend _Styles As New GenericListWrapper(Of GridCellStyle)
    Public ReadOnly Property Styles As GenericListWrapper(Of GridCellStyle)
        Get
            Return _Styles
        End Get
    End Property

    Public Sub New()
        Rows = New GridRows(Me)
        Cols = New GridCols(Me)
    End Sub

    ''' <summary>
    ''' The removed row's styles are dropped and later rows' styles move up one, so styles stay on
    ''' their rows.
    ''' </summary>
    Friend Sub ItemHasBeenRemoved(ByVal index As Integer)
        ' Example: with styles on rows 1, 2 and 4 and index 1 removed, the row-1 style is dropped,
        ' row 2 becomes 1 and row 4 becomes 3.
        Dim KeptStyles As New GenericListWrapper(Of GridCellStyle)
        For Each st As GridCellStyle In _Styles
            If st.Row = index Then Continue For
            If st.Row > index Then st.Row -= 1
            KeptStyles.Add(st)
        Next
        ' A fresh list is built rather than removing in place, so the For Each never changes the
        ' list it walks.
        _Styles = KeptStyles
        ' Raised after the styles are renumbered, so a handler that redraws already sees the new
        ' rows.
        RaiseEvent RowRemoved(index)
    End Sub

    Friend Sub RowUserDataChanged(ByVal row As Integer)
        RaiseEvent RowUserDataUpdated(row)
    End Sub

    Friend Sub onRowHeightChanged(ByVal Row As GridRowDef)
        RaiseEvent RowHeightUpdated(Row)
    End Sub

    Friend Sub ColVisibleChanged(ByVal Col As GridColDef)
        RaiseEvent ColVisibleUpdated(Col)
    End Sub

    Friend Sub ColWidthChanged(ByVal Col As GridColDef)
        RaiseEvent ColWidthUpdated(Col)
    End Sub

    Friend Sub ColUserDataChanged(ByVal col As Integer)
        RaiseEvent ColUserDataUpdated(col)
    End Sub
End Class

Public Class GridRowDef
    ''' <summary>
    ''' The owning collection, fixed at construction. Setters report through it rather than to the
    ''' grid.
    ''' </summary>
    Private ReadOnly Parent As GridRows
    ''' <summary>
    ''' Stored, not derived, so it is only as current as the collection keeps it. UserData reports
    ''' this stored value.
    ''' </summary>
    Public Property Index As Integer

    Public Sub New(ByVal Parent As GridRows)
        Me.Parent = Parent
    End Sub

    Private _Height As Integer
    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            ' Reports on every set, even an unchanged height, and passes the row object itself.
            _Height = value
            Parent.RowHeightChanged(Me)
        End Set
    End Property

    Private _UserData As Object
    Public Property UserData As Object
        Get
            Return _UserData
        End Get
        Set(value As Object)
            _UserData = value
            ' Unlike Height, this passes only the row's Index.
            Parent.RowUserDataChanged(Index)
        End Set
    End Property
End Class

Public Class GridColDef
    Private ReadOnly Parent As GridCols
    Public Property Index As Integer

    Public Sub New(ByVal Parent As GridCols)
        Me.Parent = Parent
    End Sub

    Private _Width As Integer
    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            _Width = value
            Parent.ColWidthChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Columns start visible.
    ''' </summary>
    Private _Visible As Boolean = True
    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            Parent.ColVisibleChanged(Me)
        End Set
    End Property

    Private _UserData As Object
    Public Property UserData As Object
        Get
            Return _UserData
        End Get
        Set(value As Object)
            _UserData = value
            ' Reports the column's stored Index, not the definition.
            Parent.ColUserDataChanged(Index)
        End Set
    End Property
End Class

''' <summary>
''' One style value set on one cell.
''' </summary>
Public Class GridCellStyle
    ''' <summary>
    ''' Zero-based grid positions. ItemHasBeenRemoved renumbers Row; Col is never changed there.
    ''' </summary>
    Public Property Row As Integer
    Public Property Col As Integer
    Public Property StyleType As CellStyleType
    Public Property Value As Object
End Class
