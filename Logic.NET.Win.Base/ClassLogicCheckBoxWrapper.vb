''' <summary>
''' Holds checkbox state for a LogicFormWrapper. Checked is the stored state, and Value reads and
''' writes it as a 0 or 1 integer. A change to Checked raises CheckedChanged unless
''' DoNotInvokeCheckedChanged is set. SelectedCodes is a separate string store.
''' </summary>
Public Class ClassLogicCheckBoxWrapper
    Inherits LogicClassControlBase
    ''' <summary>
    ''' Deshabilita el invocado al evento CheckedChanged, se otorga la responsabilidad a las Paginas
    ''' </summary>
    ''' <remarks></remarks>
    Private _DoNotInvokeCheckedChanged As Boolean
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public Property DoNotInvokeCheckedChanged As Boolean
        Get
            Return _DoNotInvokeCheckedChanged
        End Get
        Set(value As Boolean)
            _DoNotInvokeCheckedChanged = value
        End Set
    End Property
    Public Event CheckedChanged(Sender As Object, e As EventArgs)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_parent As LogicFormWrapper)
        MyBase.New()
        Me.Parent = _parent
        If _parent IsNot Nothing Then
            Parent.Controls.Add(Me)
        End If
    End Sub


    ''' <summary>
    ''' The getter returns 1 when checked and 0 otherwise. The setter treats 0 as unchecked and any
    ''' other number as checked, so setting 5 and reading it back gives 1.
    ''' </summary>
    Public Property Value As Int16
        Get
            If Checked Then
                Return 1
            End If
            Return 0
        End Get
        Set(value As Int16)
            Select Case value
                Case 0
                    Me.Checked = False
                    Exit Select
                Case Else
                    Me.Checked = True
                    Exit Select
            End Select
        End Set
    End Property

    Private _Checked As Boolean
    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' Setting the current value again returns here, before any event is raised. For
            ' example, setting True twice raises CheckedChanged only once.
            If _Checked = value Then Exit Property
            _Checked = value
            Try
                ' When the flag is True, the state still changes, but handlers are not told.
                If DoNotInvokeCheckedChanged = False Then
                    RaiseEvent CheckedChanged(Me, New EventArgs())
                End If
            Catch ex As Exception
                Throw ex
            Finally
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The string is stored as given and is not tied to Checked.
    ''' </summary>
    Private _SelectedCodes As String
    Public Property SelectedCodes As String
        Get
            Return _SelectedCodes
        End Get
        Set(value As String)
            _SelectedCodes = value
        End Set
    End Property
End Class
