''' <summary>
''' One row of ClassLogicNavigatorWrapper.OrderedList: its position, its data and its order value.
''' </summary>
Public Class OrderedListDet
    Public Property Index As Integer
    Public Property Data As String
    Public Property Order As Integer
End Class
