' Models radio buttons whose checked state can be read as a Boolean or as a 0/1 number, and groups
' them so that only one stays checked. When a button's state changes, it first raises an internal
' event and then the public CheckedChanged. A group subscribes to that internal event for each
' member, so it has already unchecked the other members before outside handlers run. Assigning
' RadioButtonGroup adds the button to that group. DoNotInvokeCheckedChanged silences both events,
' so the group does not enforce exclusion for that change.
Imports System.Runtime.CompilerServices
Imports System.Web.Script.Serialization

Public Class ClassLogicRadioButtonWrapper
    Inherits LogicClassControlBase
    Property DoNotInvokeCheckedChanged As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A Nothing parent leaves the wrapper detached from any control collection.
    ''' </summary>
    Public Sub New(ByVal _parent As LogicFormWrapper)
        Me.Parent = _parent
        If _parent IsNot Nothing Then Parent.Controls.Add(Me)
    End Sub

    Event CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Friend and raised ahead of CheckedChanged, so only the group reacts to it, and it does so
    ''' before public subscribers.
    ''' </summary>
    Friend Event BeforeCheckedChangedInternal(ByVal Sender As Object, ByVal e As System.EventArgs)

    Private _Checked As Boolean
    ''' <summary>
    ''' Any nonzero value checks the button, so setting 5 reads back as 1, while 0 unchecks it.
    ''' </summary>
    Public Property Value As Int16
        Get
            Select Case Checked
                Case True
                    Return 1
                Case Else
                    Return 0
            End Select

        End Get
        Set(value As Int16)
            Select Case value
                Case 0
                    Checked = False
                Case Else
                    Checked = True
            End Select

        End Set
    End Property


    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' An unchanged value returns before any event fires, so sibling buttons that are
            ' already unchecked cost nothing in the group loop.
            If _Checked = value Then Exit Property
            _Checked = value
            Try
                Try
                    ' The new value is stored even when events are suppressed, which leaves other
                    ' group members untouched.
                    If Not DoNotInvokeCheckedChanged Then
                        RaiseEvent BeforeCheckedChangedInternal(Me, New EventArgs)
                        RaiseEvent CheckedChanged(Me, New EventArgs)
                    End If

                Catch ex As Exception
                    Throw ex

                End Try
            Finally

            End Try
        End Set
    End Property

    Private _SelectedCodes As String
    Public Property SelectedCodes As String
        Get
            Return _SelectedCodes
        End Get
        Set(value As String)
            _SelectedCodes = value
        End Set
    End Property


    Private _RadioButtonGroup As ClassLogicRadioButtonGroup
    <ScriptIgnore()>
    Public Property RadioButtonGroup As ClassLogicRadioButtonGroup
        Get
            Return _RadioButtonGroup
        End Get
        Set(value As ClassLogicRadioButtonGroup)
            _RadioButtonGroup = value
            ' The group's BeforeAddItem handler flags a button that is already a member, which
            ' guards against duplicate membership.
            If _RadioButtonGroup IsNot Nothing Then _RadioButtonGroup.Add(Me)
        End Set
    End Property


End Class

Public Class ClassLogicRadioButtonGroup
    Inherits GenericListWrapper(Of ClassLogicRadioButtonWrapper)
    Private DoNotInvokeChanged As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A duplicate member would also get a second ItemCheckedChanged subscription in ItemAdded.
    ''' </summary>
    Private Sub ClassLogicRadioButtonGroup_BeforeAddItem(sender As Object, item As ClassLogicRadioButtonWrapper, e As LogicHandledEventArgs) Handles Me.BeforeAddItem
        'in case the item was already added
        Try
            If Contains(item) Then
                e.handled = True
            End If


        Catch ex As Exception

        End Try

    End Sub


    Private Sub ClassLogicRadioButtonGroup_ItemAdded(sender As Object, Item As ClassLogicRadioButtonWrapper) Handles Me.ItemAdded
        ' This is the internal event, not CheckedChanged, so exclusion runs before public
        ' handlers.
        AddHandler Item.BeforeCheckedChangedInternal, AddressOf ItemCheckedChanged
    End Sub

    Private Sub ClassLogicRadioButtonGroup_ItemRemoved(sender As Object, Item As ClassLogicRadioButtonWrapper) Handles Me.ItemRemoved
        Try
            RemoveHandler Item.BeforeCheckedChangedInternal, AddressOf ItemCheckedChanged

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With A, B and C where B is checked, setting A to True enters here, and the loop unchecks B;
    ''' B's setter re-enters this method, which returns at once on the flag, and C exits early.
    ''' Unchecking a button changes no others, so a group can end with none checked.
    ''' </summary>
    Private Sub ItemCheckedChanged(Sender As Object, e As System.EventArgs)
        If DoNotInvokeChanged Then Exit Sub
        Try
            DoNotInvokeChanged = True
            If Sender Is Nothing Then
            ElseIf TypeOf Sender Is ClassLogicRadioButtonWrapper Then
                Dim NewCurrentItem As ClassLogicRadioButtonWrapper = Sender
                If NewCurrentItem.Checked Then
                    For Each Item As ClassLogicRadioButtonWrapper In Me
                        If Item Is NewCurrentItem Then Continue For
                        Item.Checked = False
                    Next
                End If

            End If

            ' Reset on both paths so a failure does not block later changes. A failure is passed on.
            DoNotInvokeChanged = False
        Catch ex As Exception
            DoNotInvokeChanged = False
            Throw
        End Try
    End Sub


End Class
