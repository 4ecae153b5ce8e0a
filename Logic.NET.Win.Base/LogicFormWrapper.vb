' Models a form apart from any one UI platform. It holds dialog state, owner and active-control
' tracking, tab grouping and cursor, and turns calls such as Show, ShowDialog, Close and
' ShowMessage into events. Most UI-facing calls first raise an event with a ByRef Handled flag; a
' host that sets it stops the call, otherwise the call falls through to the matching WinHelpers
' hook. Closing raises FormClosedInternal, then FormClosing (which can cancel), FormClosed, owner
' reactivation and AfterFormClosed, and only then marks IsFormClosed. In web mode, ShowInTab
' groups forms into one TabbedForms list held by the host form, and tab children read and write
' the host's list and selected index.
Option Explicit On

Imports System.Web.UI
Imports System.Web.Script.Serialization
Imports System.Drawing

''' <summary>
''' remarks class for form wrapper
''' </summary>
''' <remarks></remarks>
Public MustInherit Class LogicFormWrapper
    Inherits LogicClassControlBase

    ''' <summary>
    ''' Shared, so a handler hears cursor changes from every form instance, and it gets no sender to
    ''' tell them apart.
    ''' </summary>
    Public Shared Event CursorChanged()
    Public Event MessageBox(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef Result As LogicMsgBoxResult)
    ''' <summary>
    ''' Handlers write the chosen result into Result.Data, which the blocking ShowMessage overload
    ''' returns.
    ''' </summary>
    Public Event MessageBoxObject(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef Result As ClassObjectBase)
    ''' <summary>
    ''' For this and the other callback events, a handler that takes the message sets Handled to
    ''' True; otherwise ShowMessage tries WinHelpers and then throws.
    ''' </summary>
    Public Event MessageBoxCallBack(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef Handled As Boolean, ByRef callback As Action(Of LogicMsgBoxResult))
    Public Event MessageBoxCallBackArgs_1(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef handled As Boolean, callback As Action(Of LogicMsgBoxResult, Object), arg As Object)
    Public Event MessageBoxCallBackArgs_2(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef handled As Boolean, callback As Action(Of LogicMsgBoxResult, Object, Object), arg1 As Object, arg2 As Object)
    Public Event MessageBoxCallBackArgs_3(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef handled As Boolean, callback As Action(Of LogicMsgBoxResult, Object, Object, Object), arg1 As Object, arg2 As Object, arg3 As Object)
    Public Event MessageBoxCallBackParamArray(Prompt As String, Buttons As LogicMsgBoxStyle, Title As String, ByRef handled As Boolean, callback As Action(Of LogicMsgBoxResult, Object()), args As Object())
    Public Event UnRegisterInternal(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Disposing(ByVal sender As Object)
    Public Event FormClosing(ByVal sender As Object, ByVal e As LogicFormClosingEventArgs)
    Public Event FormClosed(ByVal sender As Object, ByVal e As LogicFormClosedEventArgs)
    Public Event AfterFormClosed(ByVal sender As Object, ByVal e As LogicFormClosedEventArgs)
    Public Event Shown(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Setting handled to True in these two events skips WinHelpers.onShowForm or onShowDialogForm.
    ''' </summary>
    Public Event FormShowInternal(ByVal f As LogicFormWrapper, ByRef handled As Boolean)
    Public Event FormShowDialogInternal(ByVal f As LogicFormWrapper, ByRef handled As Boolean)
    Public Event FormHideInternal(f As LogicFormWrapper)
    ''' <summary>
    ''' Raised before FormClosing; setting Handled to True ends the close with no further events,
    ''' and IsFormClosed stays False.
    ''' </summary>
    Public Event FormClosedInternal(ByVal sender As Object, ByRef Handled As Boolean)
    Public Event Load(ByVal sender As Object, ByVal e As EventArgs)
    Public Event RefreshForm(Sender As Object)
    Public Event ControlDeactivated(Sender As Object, c As LogicClassControlBase)
    Public Event ControlActivated(Sender As Object, c As LogicClassControlBase)
    Public Event AfterFormShown(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Raised only by DisplayError, and only in web mode.
    ''' </summary>
    Public Event ExceptionEvent(ByVal sender As Object, ByVal ex As Exception, ByRef Handled As Boolean)

    Public Property Modal As Boolean = False
    Public Property InvokePaint As Boolean = True
    <ScriptIgnore>
    Public Property CheckPoint As String
    <ScriptIgnore>
    Public DoNotInvokeDialogResult As Boolean = False
    ''' <summary>
    ''' Type : LogicDialogResult
    ''' </summary>
    ''' <remarks></remarks>
    Private _DialogResult As LogicDialogResult = LogicDialogResult.None
    Public Property DialogResult As LogicDialogResult
        Get
            Return _DialogResult
        End Get
        Set(value As LogicDialogResult)
            _DialogResult = value
            ' Setting Ok, for example, closes the form, while setting None only stores it. The
            ' guard is reset on both the normal and the exception path, so later assignments still
            ' close.
            If Not DoNotInvokeDialogResult AndAlso _DialogResult <> LogicDialogResult.None Then
                Try
                    DoNotInvokeDialogResult = True
                    CloseForm()
                    DoNotInvokeDialogResult = False
                Catch ex As Exception
                    DoNotInvokeDialogResult = False
                    Throw ex
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Type : LogicClassControlBase
    ''' </summary>
    ''' <remarks></remarks>
    <ScriptIgnore>
    Public Property ActiveControl As LogicClassControlBase
    ''' <summary>
    ''' Type : LogicClassControlBase
    ''' Pop us (ModalpopupExtender in web and dockPanel in win)
    ''' </summary>
    ''' <remarks></remarks>
    <ScriptIgnore>
    Public Property Owner As LogicClassControlBase
    Public Event Paint(sender As LogicFormWrapper)
    ''' <summary>
    ''' Set by Close once it passes the suppression checks, even if a handler then handles or
    ''' cancels the close; CloseForm does not set it.
    ''' </summary>
    Dim VarFormClosed As Boolean

    ''' <summary>
    ''' Close path used by the DialogResult setter. It raises the same sequence as Close, but it has
    ''' no WebApplication exemption, does not set VarFormClosed and does not remove a tab child from
    ''' its host's list.
    ''' </summary>
    Private Sub CloseForm(Optional CloseReason As LogicCloseReason = LogicCloseReason.None)

        ' In web mode with DoNotRaiseFormClose set, only UnRegisterInternal is raised and none of
        ' the closing events run.
        If WinHelpers.ApplicationMode = AppMode.Web Then
            If _DoNotRaiseFormClose = True Then
                RaiseEvent UnRegisterInternal(Me, New EventArgs)
                Exit Sub
            End If
        End If

        ' While SupressEvents is True, nothing is raised and the form stays marked open.
        If SupressEvents Then Exit Sub
        Dim Handled As Boolean = False
        RaiseEvent FormClosedInternal(Me, Handled)
        If Handled Then Exit Sub

        Dim e As New LogicFormClosingEventArgs(CloseReason, False)
        RaiseEvent FormClosing(Me, e)
        If e.Cancel Then Exit Sub

        Dim ex As New LogicFormClosedEventArgs(CloseReason)
        RaiseEvent FormClosed(Me, ex)
        ' ControlDeactivated is raised with Owner as both sender and control even when Owner is
        ' Nothing; only the activation is guarded.
        RaiseEvent ControlDeactivated(Owner, Owner)
        If Not Owner Is Nothing Then
            ActiveControl = Owner
            RaiseEvent ControlActivated(Owner, Owner)
        End If
        RaiseEvent AfterFormClosed(Me, ex)
        ' Set only after AfterFormClosed, so every closing handler still sees the form as open.
        IsFormClosed = True
        If WinHelpers.ApplicationMode = AppMode.Web Then
            ' A tab host clears the shared list on close, which drops all of its tab children at
            ' once.
            If IsTabbedMDI Then
                TabbedForms.Clear()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Close Form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close(Optional CloseReason As LogicCloseReason = LogicCloseReason.None)

        ' A WebApplication close reason skips the DoNotRaiseFormClose check, so the full event
        ' sequence runs even when the flag is set.
        If CloseReason <> LogicCloseReason.WebApplication Then
            If WinHelpers.ApplicationMode = AppMode.Web Then
                If _DoNotRaiseFormClose = True Then
                    RaiseEvent UnRegisterInternal(Me, New EventArgs)
                    Exit Sub
                End If
            End If
        End If


        If SupressEvents Then Exit Sub
        VarFormClosed = True
        Dim Handled As Boolean = False
        RaiseEvent FormClosedInternal(Me, Handled)
        If Handled Then Exit Sub

        Dim e As New LogicFormClosingEventArgs(CloseReason, False)
        RaiseEvent FormClosing(Me, e)
        If e.Cancel Then Exit Sub

        Dim ex As New LogicFormClosedEventArgs(CloseReason)
        RaiseEvent FormClosed(Me, ex)
        RaiseEvent ControlDeactivated(Owner, Owner)
        If Not Owner Is Nothing Then
            ActiveControl = Owner
            RaiseEvent ControlActivated(Owner, Owner)
        End If
        RaiseEvent AfterFormClosed(Me, ex)
        IsFormClosed = True
        If WinHelpers.ApplicationMode = AppMode.Web Then
            ' A web tab child takes itself out of its host's list, while the host itself clears
            ' the list below.
            If Not ParentTabForm Is Nothing Then
                If IsTabbedMDI = False Then
                    If ParentTabForm.TabbedForms.Contains(Me) Then
                        ParentTabForm.TabbedForms.Remove(Me)
                    End If
                End If
            End If
            If IsTabbedMDI Then
                TabbedForms.Clear()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises Load without resetting IsFormClosed or activating the form, unlike RaiseFormLoad; the
    ''' class's own Load handler still resets both flags.
    ''' </summary>
    Public Sub LoadForm()
        RaiseEvent Load(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Raises FormClosing alone; the caller reads e.Cancel and decides whether to go on.
    ''' </summary>
    Public Sub RaiseFormClosing(ByVal e As LogicFormClosingEventArgs)
        RaiseEvent FormClosing(Me, e)
    End Sub
    ''' <summary>
    ''' Runs the tail of the close sequence for a host that already did the closing step, but unlike
    ''' Close it never sets IsFormClosed to True.
    ''' </summary>
    Public Sub RaiseFormClosed(ByVal CloseReason As LogicCloseReason)
        Dim ex As New LogicFormClosedEventArgs(CloseReason)
        RaiseEvent FormClosed(Me, ex)
        RaiseEvent ControlDeactivated(Owner, Owner)
        If Not Owner Is Nothing Then
            ActiveControl = Owner
            RaiseEvent ControlActivated(Owner, Owner)
        End If

        RaiseEvent AfterFormClosed(Me, ex)
        If WinHelpers.ApplicationMode = AppMode.Web Then
            If IsTabbedMDI Then
                TabbedForms.Clear()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks the form open and makes it the active control before Load handlers run.
    ''' </summary>
    Public Sub RaiseFormLoad(e As EventArgs)
        IsFormClosed = False
        ActivateMe()
        RaiseEvent Load(Me, e)
    End Sub
    ''' <summary>
    ''' Shown always comes before AfterFormShown, so the second event can rely on the work of the
    ''' first.
    ''' </summary>
    Public Sub RaiseFormShown(e As EventArgs)
        IsFormClosed = False
        RaiseEvent Shown(Me, e)
        RaiseEvent AfterFormShown(Me, e)
    End Sub
    ''' <summary>
    ''' A modeless show leaves no owner to reactivate on close. Owner is cleared before the show
    ''' event and cleared again after WinHelpers returns, in case the hook set one.
    ''' </summary>
    Public Sub Show()
        Modal = False
        ActivateMe()
        Owner = Nothing ' to make sure the last Owner not used in modal form , other wise it will get activated after form close
        Dim handled As Boolean = False
        RaiseEvent FormShowInternal(Me, handled)
        If handled Then Exit Sub
        WinHelpers.onShowForm(Me)
        Owner = Nothing ' to make sure the last Owner not used in modal form , other wise it will get activated after form close


    End Sub
    ''' <summary>
    ''' With no owner given, closing this dialog reactivates nothing.
    ''' </summary>
    Public Sub ShowDialog()
        IsFormClosed = False

        Modal = True
        ActivateMe()
        Owner = Nothing ' to make sure the last Owner not used in modal form , other wise it will get activated after form close
        Dim handled As Boolean = False
        RaiseEvent FormShowDialogInternal(Me, handled)
        If handled Then Exit Sub
        WinHelpers.onShowDialogForm(Me)

    End Sub
    ''' <summary>
    ''' Storing the owner makes the close sequence set ActiveControl to it and raise
    ''' ControlActivated for it.
    ''' </summary>
    Public Sub ShowDialog(ByVal owner As LogicClassControlBase)
        IsFormClosed = False

        Modal = True
        ActivateMe()
        Me.Owner = owner
        Dim handled As Boolean = False
        RaiseEvent FormShowDialogInternal(Me, handled)
        If handled Then Exit Sub
        WinHelpers.onShowDialogForm(Me)

    End Sub
    ''' <summary>
    ''' Reload / Rebind Form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh()
        ' Rebinding is left entirely to RefreshForm handlers.
        RaiseEvent RefreshForm(Me)

    End Sub
    Private _Cursor As LogicCursors = LogicCursors.Default
    <ScriptIgnore>
    Public Property Cursor As LogicCursors
        Get
            Return _Cursor
        End Get
        Set(value As LogicCursors)
            ' CursorChanged is raised on every assignment, even when the value is the same.
            _Cursor = value
            RaiseEvent CursorChanged()
        End Set
    End Property
    Public Sub DoEvents()
        WinHelpers.onDoevents()

    End Sub
    ''' <summary>
    ''' ByRef holder passed to MessageBoxObject; it is replaced by a new instance on each blocking
    ''' ShowMessage call.
    ''' </summary>
    Private TempResultData As ClassObjectBase
    ''' <summary>
    ''' Show a message and raise callback event when the result recieved
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal callback As Action(Of LogicMsgBoxResult))
        ' Order is event handlers first, then WinHelpers.onMessageBox. The event gets Title & "",
        ' so a Nothing title becomes an empty string, while WinHelpers gets the raw Title.
        Dim Handled As Boolean = False
        RaiseEvent MessageBoxCallBack(Prompt, Buttons, Title & "", Handled, callback)
        If Handled Then Exit Sub
        WinHelpers.onMessageBox(Prompt, Buttons, Title, Handled, callback)
        If Handled Then Exit Sub
        ' When nobody takes the message, the caller gets an exception whose message ends with the
        ' prompt text, not a silent no-op.
        Throw New Exception("Message box callback not handled" & vbNewLine & "Message Text" & vbNewLine & Prompt)

    End Sub
    ''' <summary>
    ''' The extra argument is passed through untouched, so the handler can give it back to the
    ''' callback along with the result.
    ''' </summary>
    Public Overloads Sub ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal callback As Action(Of LogicMsgBoxResult, Object), arg As Object)
        Dim Handled As Boolean = False
        RaiseEvent MessageBoxCallBackArgs_1(Prompt, Buttons, Title & "", Handled, callback, arg)
        If Handled Then Exit Sub
        WinHelpers.onMessageBox(Prompt, Buttons, Title, Handled, callback, arg)
        If Handled Then Exit Sub
        Throw New Exception("Message box callback not handled" & vbNewLine & "Message Text" & vbNewLine & Prompt)
    End Sub
    Public Overloads Sub ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal callback As Action(Of LogicMsgBoxResult, Object, Object), arg1 As Object, arg2 As Object)
        Dim Handled As Boolean = False
        RaiseEvent MessageBoxCallBackArgs_2(Prompt, Buttons, Title & "", Handled, callback, arg1, arg2)
        If Handled Then Exit Sub
        WinHelpers.onMessageBox(Prompt, Buttons, Title, Handled, callback, arg1, arg2)
        If Handled Then Exit Sub
        Throw New Exception("Message box callback not handled" & vbNewLine & "Message Text" & vbNewLine & Prompt)

    End Sub
    Public Overloads Sub ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal callback As Action(Of LogicMsgBoxResult, Object, Object, Object), arg1 As Object, arg2 As Object, arg3 As Object)
        Dim Handled As Boolean = False
        RaiseEvent MessageBoxCallBackArgs_3(Prompt, Buttons, Title & "", Handled, callback, arg1, arg2, arg3)
        If Handled Then Exit Sub
        WinHelpers.onMessageBox(Prompt, Buttons, Title, Handled, callback, arg1, arg2, arg3)
        If Handled Then Exit Sub
        Throw New Exception("Message box callback not handled" & vbNewLine & "Message Text" & vbNewLine & Prompt)

    End Sub
    ''' <summary>
    ''' With no extra arguments, args is an empty array, not Nothing.
    ''' </summary>
    Public Overloads Sub ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal callback As Action(Of LogicMsgBoxResult, Object()), ParamArray args() As Object)
        Dim Handled As Boolean = False
        RaiseEvent MessageBoxCallBackParamArray(Prompt, Buttons, Title & "", Handled, callback, args)
        If Handled Then Exit Sub
        WinHelpers.onMessageBox(Prompt, Buttons, Title, Handled, callback, args)
        If Handled Then Exit Sub
        Throw New Exception("Message box callback not handled" & vbNewLine & "Message Text" & vbNewLine & Prompt)

    End Sub
    ''' <summary>
    ''' Blocking overload that asks WinHelpers first, the reverse of the callback overloads, and
    ''' only then raises MessageBoxObject.
    ''' </summary>
    Public Overloads Function ShowMessage(ByVal [Prompt] As String, ByVal [Buttons] As LogicMsgBoxStyle, ByVal [Title] As Object, ByVal ControlToFocus As String) As LogicMsgBoxResult
        Dim HandledResult As LogicMsgBoxResult
        Dim Handled As Boolean
        WinHelpers.onMessageBox(Prompt, Buttons, Title, HandledResult, Handled)
        If Handled Then Return HandledResult

        TempResultData = New ClassObjectBase
        ' With no MessageBoxObject handler attached, for example, the call returns Ok.
        TempResultData.Data = LogicMsgBoxResult.Ok 'Temporary result
        RaiseEvent MessageBoxObject(Prompt, Buttons, Title, TempResultData)
        Return TempResultData.Data
    End Function
    ''' <summary>
    ''' Return type LogicMsgBoxResult
    ''' </summary>
    ''' <param name="Prompt"></param>
    ''' <param name="Buttons"></param>
    ''' <param name="Title"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ShowMessage(ByVal [Prompt] As String, Optional ByVal [Buttons] As LogicMsgBoxStyle = LogicMsgBoxStyle.ApplicationModal, Optional ByVal [Title] As Object = Nothing) As LogicMsgBoxResult
        ' Defaults give an ApplicationModal style and a Nothing title, and an empty ControlToFocus
        ' is passed on.
        Return ShowMessage(Prompt, Buttons, Title, "")
    End Function
    ''' <summary>
    ''' In web mode the original exception goes to ExceptionEvent and is rethrown if not handled.
    ''' Otherwise WinHelpers gets the possibly wrapped exception, and it is thrown if still
    ''' unhandled.
    ''' </summary>
    Public Overridable Sub DisplayError(ByVal ex As Exception)
        Dim e As Exception = ex
        Dim Handled As Boolean = False
        ' Trim of Nothing gives an empty string, so an unset CheckPoint skips the wrapping. With
        ' CheckPoint "Save", the message starts "Error Position : Save" followed by a newline and
        ' ex.ToString().
        If Trim(CheckPoint) <> "" Then
            e = New Exception("Error Position : " & CheckPoint & vbNewLine & ex.ToString)
        End If
        If WinHelpers.ApplicationMode = AppMode.Web Then
            RaiseEvent ExceptionEvent(Me, ex, Handled)
            If Not Handled Then Throw ex
        Else
            WinHelpers.onDisplayError(Me, e, Handled)
        End If
        If Not Handled Then Throw e
    End Sub
    Public Sub SendKeys([keys] As String)
        WinHelpers.onSendKeys([keys])
    End Sub
    Public Sub EnterPress(e As LogicKeyEventArgs)
        WinHelpers.onEnterPress(e)
    End Sub
    ''' <summary>
    ''' To hide in modal reply in web
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Hide()
        ' Only raises FormHideInternal; IsFormClosed, Modal and Owner are left as they are.
        RaiseEvent FormHideInternal(Me)
    End Sub
    Public Sub SuspendLayout()

    End Sub
    Public Sub ResumeLayout()

    End Sub

    Private _FormCategory As LogicFormGroup
    Public Property FormCategory As LogicFormGroup
        Get
            Return _FormCategory
        End Get
        Set(value As LogicFormGroup)
            _FormCategory = value
        End Set
    End Property

    ''' <summary>
    ''' Type: Size
    ''' </summary>
    ''' <remarks></remarks>
    <ScriptIgnore>
    Public Property ClientSize As Size
        Get
            ' Maps straight onto Width and Height, with no border or caption adjustment.
            ClientSize = New Size(Me.Width, Me.Height)
        End Get
        Set(value As Size)
            Me.Width = value.Width
            Me.Height = value.Height
        End Set
    End Property

    ''' <summary>
    ''' Both Friend methods keep ActiveControl in step with the control events raised from this
    ''' form.
    ''' </summary>
    Friend Sub ActivateControl(ByVal C As LogicClassControlBase)
        ActiveControl = C
        RaiseEvent ControlActivated(Me, C)
    End Sub
    Friend Sub DeActivateControl(ByVal C As LogicClassControlBase)
        ' ActiveControl is cleared only if C is the current one, but the event is always raised.
        If ActiveControl Is C Then ActiveControl = Nothing
        RaiseEvent ControlDeactivated(Me, C)
    End Sub
    ''' <summary>
    ''' Set current form as active from control set Owner to nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ActivateMe()
        ' The form counts as a control here, so activating it makes it the active control.
        ActiveControl = Me

        RaiseEvent ControlActivated(Me, Me)
    End Sub
    Private _FormBaseType As FormBaseType
    Public Property FormBaseType As FormBaseType
        Get
            Return _FormBaseType
        End Get
        Set(ByVal value As FormBaseType)
            _FormBaseType = value
        End Set
    End Property
    ''' <summary>
    ''' Default the value of the property won't prevent of raising Form_Closing,
    ''' Form_Closed events when closing the form, but, the value prevent of raising 
    ''' UnRegisterInternal event that cause unloading a web form when closing the form.
    ''' </summary>
    ''' <remarks></remarks>
    Dim _DoNotRaiseFormClose As Boolean = False
    ''' <summary>
    ''' In web mode, True makes Close and CloseForm raise only UnRegisterInternal unless the close
    ''' reason is WebApplication.
    ''' </summary>
    Public Property DoNotRaiseFormClose As Boolean
        Get
            Return _DoNotRaiseFormClose
        End Get
        Set(value As Boolean)
            _DoNotRaiseFormClose = value
        End Set
    End Property
    Public Sub New()
        _DoNotRaiseFormClose = False
        IsFormClosed = False
    End Sub
    ''' <summary>
    ''' Because this resets the flag, a DoNotRaiseFormClose value set before Load is lost once Load
    ''' is raised.
    ''' </summary>
    Private Sub LogicFormWrapper_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Its called after new form is instantiated
        _DoNotRaiseFormClose = False
        IsFormClosed = False
    End Sub
    Public Sub InvokePaintEvent()
        RaiseEvent Paint(Me)
    End Sub
    Dim _TabbedForms As New GenericListWrapper(Of LogicFormWrapper)
    ''' <summary>
    ''' Type: GenericListWrapper(Of LogicFormWrapper)
    ''' </summary>
    ''' <remarks></remarks>
    <ScriptIgnore>
    Public Property TabbedForms As GenericListWrapper(Of LogicFormWrapper)
        Get
            ' A tab child returns its host's list, so all tabs share one list. The setter always
            ' replaces this form's own list, which a tab child's getter does not read.
            If _ParentTabForm Is Nothing OrElse IsTabbedForm = False Then
                Return _TabbedForms
            Else
                Return _ParentTabForm.TabbedForms
            End If
        End Get
        Set(Value As GenericListWrapper(Of LogicFormWrapper))
            _TabbedForms = Value

        End Set
    End Property
    ''' <summary>
    ''' -1 means no tab is selected; a tab child keeps no index of its own and uses the host's.
    ''' </summary>
    Dim _SelectedTabIndex As Integer = -1
    Public Property SelectedTabIndex As Integer
        Get
            If IsTabbedForm AndAlso Not ParentTabForm Is Nothing Then
                Return _ParentTabForm.SelectedTabIndex
            Else
                Return _SelectedTabIndex
            End If
        End Get
        Set(value As Integer)
            If IsTabbedForm AndAlso Not ParentTabForm Is Nothing Then
                ParentTabForm.SelectedTabIndex = value
            Else
                _SelectedTabIndex = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Friend, so only ShowInTab in this class's assembly marks a form as a tab child.
    ''' </summary>
    Friend _IsTabbedForm As Boolean
    <ScriptIgnore()>
    Public ReadOnly Property IsTabbedForm As Boolean
        Get
            Return _IsTabbedForm
        End Get
    End Property
    Dim _ParentTabForm As LogicFormWrapper
    <ScriptIgnore()>
    Public ReadOnly Property ParentTabForm As LogicFormWrapper
        Get
            Return _ParentTabForm
        End Get
    End Property
    ''' <summary>
    ''' Type: String
    ''' used in htt parameter to display tabbed form
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TabWebURL As String
    ''' <summary>
    ''' Set on the host by ShowInTab; it makes the host clear the shared list when it closes.
    ''' </summary>
    Dim IsTabbedMDI As Boolean
    ''' <summary>
    ''' Example: host H has an empty list, and A.ShowInTab(H) inserts H at 0, sets H.IsTabbedMDI,
    ''' appends A at 1 and selects 1, which is stored on H because A is now a tab child. Calling it
    ''' again adds nothing, and outside web mode only Show runs.
    ''' </summary>
    Public Sub ShowInTab(Parent As LogicFormWrapper)
        If WinHelpers.ApplicationMode = AppMode.Web Then
            _ParentTabForm = Parent
            If Parent.TabbedForms.Contains(Parent) = False Then
                Parent.TabbedForms.Insert(0, Parent)
                Parent.IsTabbedMDI = True
            End If
            If Parent.TabbedForms.Contains(Me) = False Then
                Parent.TabbedForms.Add(Me)
                _IsTabbedForm = True
            End If
            SelectedTabIndex = Parent.TabbedForms.IndexOf(Me)
        End If
        Show()


    End Sub
    ''' <summary>
    ''' Type: List of TabbedFormInfo
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property TabbedFormList As List(Of TabbedFormInfo)
        Get
            ' Builds a new list of Text and TabWebURL from the shared list, in tab order with the
            ' host first.
            Dim FormList As New List(Of TabbedFormInfo)
            For Each LF In TabbedForms
                Dim TFI As New TabbedFormInfo
                TFI.Text = LF.Text
                TFI.URL = LF.TabWebURL
                FormList.Add(TFI)
            Next
            Return FormList
        End Get
    End Property
    ''' <summary>
    ''' Type : String
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FormID As String = Replace(LCase(Guid.NewGuid().ToString("N")), "-", "", 1, -1, CompareMethod.Text)

    ''' <summary>
    ''' Type: Boolean
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsFormClosed As Boolean

End Class
