''' <summary>
''' Keeps the ordered row and column definition lists of a LogicVirtualGrid, and each entry carries
''' an Index equal to its list position. Setting Count, directly or through Add, grows a list by
''' appending new definitions or shrinks it by dropping entries from the end, then raises a
''' count-changed event. When rows shrink, grid styles on the removed rows are discarded as well.
''' Each collection holds the grid passed to its constructor and forwards per-item changes such as
''' height, width, visibility and user data to it.
''' </summary>
Public Class GridRows


    Public Event RowCountChanged()
    Public Event RowAdded()


    Friend Property Rows() As System.Collections.Generic.List(Of GridRowDef)

    Private _Frozen As Integer

    Public Property Frozen() As Integer

        Get
            Return _Frozen
        End Get
        Set(ByVal value As Integer)
            _Frozen = value

        End Set

    End Property

    Private _Fixed As Integer

    Public Property Fixed() As Integer

        Get
            Return _Fixed
        End Get
        Set(ByVal value As Integer)
            _Fixed = value

        End Set

    End Property
    Public Property ColDef() As GridCols
    Friend Grid As LogicVirtualGrid
    Public Sub New(ByVal G As LogicVirtualGrid)
        _Rows = New System.Collections.Generic.List(Of GridRowDef)
        ' Rows start with one fixed row, whereas GridCols starts with none.
        _Fixed = 1

        Grid = G

    End Sub

    Public Sub Add()


        ' Goes through the Count setter, so each new row gets its Index and both RowCountChanged
        ' and RowAdded fire.
        Count = Count + 1

    End Sub

    Public Sub Add(ByVal RowsToAdd As Integer)

        Count = Count + RowsToAdd

    End Sub
    Public Sub Clear()


        ' Empties the list directly and bypasses UpdateRows, so no event is raised and Grid.Styles
        ' is left as it was.
        Rows.Clear()


    End Sub

    Private Sub UpdateRows(ByVal NewCount As Integer)

        If NewCount = Rows.Count Then Exit Sub


        If NewCount > Rows.Count Then
            Dim idx As Integer
            Do While Rows.Count < NewCount

                idx = Rows.Count
                ' Index is the position the row will occupy; growing from 2 to 4 rows appends rows
                ' with Index 2 and 3.
                Dim Row As New GridRowDef(Me) With {.Index = idx}

                Rows.Add(Row)

            Loop
            RaiseEvent RowCountChanged()
            RaiseEvent RowAdded()
        ElseIf NewCount < Rows.Count Then


            ' Only styles whose Row is below NewCount survive; shrinking 5 rows to 3 keeps styles
            ' on rows 0, 1 and 2 and drops those on rows 3 and 4.
            Dim KeptStyles As New Base.GenericListWrapper(Of GridCellStyle)
            'Adjust Styles
            For Each st As GridCellStyle In Grid.Styles
                If st.Row < NewCount Then KeptStyles.Add(st)
            Next

            Do While Rows.Count > NewCount
                Rows.RemoveAt(Rows.Count - 1)
            Loop

            ' The grid's style list is replaced by the filtered copy rather than edited in place.
            Grid._Styles = KeptStyles

            RaiseEvent RowCountChanged()
        End If


    End Sub
    Public Property Count() As Integer
        Get
            Return Rows.Count
        End Get
        Set(ByVal value As Integer)

            UpdateRows(value)

        End Set
    End Property

    Default Public Property db(ByVal Index As Integer) As GridRowDef
        Get
            Return Rows(Index)
        End Get
        Set(ByVal value As GridRowDef)


            Rows(Index) = value

        End Set
    End Property
    Public Sub RemoveItem()

        Rows.RemoveAt(Rows.Count - 1)
    End Sub

    Public Sub RemoveItem(ByVal index As Integer)

        Rows.RemoveAt(index)
        ' Rows after the removed one shift down, so their Index is renumbered to match; removing
        ' index 1 of 4 rows turns Index 2 and 3 into 1 and 2.
        For k = index To Rows.Count - 1 : Rows(k).Index = k : Next
        Grid.ItemHasBeenRemoved(index)
    End Sub
    Public Property MaxSize() As Integer
    Public Property MinSize() As Integer
    Friend Sub RowUserDataChanged(ByVal row As Integer)
        Grid.RowUserDataChanged(row)
    End Sub
    Public Sub RowHeightChanged(ByVal Row As GridRowDef)
        Grid.onRowHeightChanged(Row)
    End Sub


    Public Sub Insert(ByVal index As Integer)
        Dim r As New GridRowDef(Me)

        Rows.Insert(index, r)
        ' Starting the loop at index also gives the new row its Index, since the constructor call
        ' sets none; every later row moves up by one.
        For k = index To Rows.Count - 1 : Rows(k).Index = k : Next
        RaiseEvent RowCountChanged()
    End Sub
End Class

Public Class GridCols
    Public Event ColCountChanged()


    Public Property Frozen() As Integer

    Private _Fixed As Integer

    Public Property Fixed() As Integer

        Get
            Return _Fixed
        End Get
        Set(ByVal value As Integer)
            _Fixed = value

        End Set

    End Property
    Public Property Cols() As System.Collections.Generic.List(Of GridColDef)
    Friend Grid As LogicVirtualGrid


    Sub New(ByVal G As LogicVirtualGrid)

        Frozen = 0
        Fixed = 0
        Cols = New System.Collections.Generic.List(Of GridColDef)
        Grid = G


    End Sub

    Public Sub Clear()

        Cols.Clear()
    End Sub

    Private Sub UpdateCols(ByVal NewCount As Integer)

        If NewCount = Cols.Count Then Exit Sub

        If NewCount > Cols.Count Then
            Dim idx As Integer
            Do While Cols.Count < NewCount

                idx = Cols.Count
                Dim Col As New GridColDef(Me) With {.Index = idx}
                Cols.Add(Col)
            Loop
        ElseIf NewCount < Cols.Count Then


            Do While Cols.Count > NewCount
                Cols.RemoveAt(Cols.Count - 1)
            Loop


        End If
        ' Unlike rows, the column event fires after both growth and shrinkage, and removed columns
        ' leave the grid's styles untouched.
        RaiseEvent ColCountChanged()
    End Sub
    Public Property Count() As Integer
        Get
            Return Cols.Count
        End Get
        Set(ByVal value As Integer)

            UpdateCols(value)

        End Set
    End Property
    Default Public Property Columns(ByVal Index As Integer) As GridColDef
        Get
            Return Cols(Index)
        End Get
        Set(ByVal value As GridColDef)


            Cols(Index) = value

        End Set
    End Property
    Public Sub ColumnUIChanged(ByVal Col As GridColDef)
    End Sub
    Public Sub ColVisibleChanged(ByVal Col As GridColDef)
        Grid.ColVisibleChanged(Col)
    End Sub

    Public Sub ColWidthChanged(ByVal Col As GridColDef)
        Grid.ColWidthChanged(Col)
    End Sub
    Public Property MaxSize() As Integer
    Public Property MinSize() As Integer
    Friend Sub ColUserDataChanged(ByVal col As Integer)
        Grid.ColUserDataChanged(col)
    End Sub
End Class
