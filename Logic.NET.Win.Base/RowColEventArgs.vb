Public Class RowColEventArgs
    Inherits EventArgs
    Implements IDisposable
    Public ReadOnly Col As Integer
    Public ReadOnly Row As Integer
    ''' <summary>
    ''' A value of -1 means no previous position. The two-argument constructor keeps it.
    ''' </summary>
    Public ReadOnly OldRow As Integer = -1
    Public ReadOnly OldCol As Integer = -1
    ''' <summary>
    ''' Writable so that handlers can set it. Whoever raised the event decides what it does.
    ''' </summary>
    Public Cancel As Boolean
    Sub New(ByVal row As Integer, ByVal col As Integer)
        Me.Col = col
        Me.Row = row
    End Sub

    Sub New(ByVal oldrow As Integer, ByVal newrow As Integer, ByVal oldcol As Integer, ByVal newcol As Integer)
        Me.Col = newcol
        Me.Row = newrow
        Me.OldCol = oldcol
        Me.OldRow = oldrow
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here. The flag only records that Dispose ran.
        If Not Me.disposedValue Then
            If disposing Then
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
