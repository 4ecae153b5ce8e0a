Imports System.Globalization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Minimal concrete form that the tests create, show and close.
''' </summary>
Public Class TestForm
    Inherits LogicFormWrapper
End Class

''' <summary>
''' The tests change shared state: WinHelpers handlers and ApplicationMode, the application time
''' zone and the TZ variable. Parallel runs are therefore turned off above, and each test restores
''' what it changed in Finally.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub RegistryValuesGoThroughTheHostsHandlers()
        ' Plays the host's registry. Entries are keyed by key, value name and user, so the entry
        ' for user "7" and the one without a user never collide.
        Dim store As New Dictionary(Of String, Object)
        Dim setter As Registry.SetRegistryValueEventHandler = Sub(k, v, value, u) store(k & "\" & v & "@" & u) = value
        ' The handler hands back its answer through ByRef r. A missing entry yields the caller's
        ' default d.
        Dim getter As Registry.GetRegistryValueEventHandler =
            Sub(k As String, v As String, d As Object, ByRef r As Object, u As String)
                r = If(store.ContainsKey(k & "\" & v & "@" & u), store(k & "\" & v & "@" & u), d)
            End Sub
        ' With no GetRegistryValue handler, GetValue returns Nothing, not the default 10.
        Assert.Null(Registry.GetValue("App", "Width", 10))
        AddHandler Registry.SetRegistryValue, setter
        AddHandler Registry.GetRegistryValue, getter
        Try
            Registry.SetValue("App", "Width", 640)
            ' The fourth argument is the user, so this writes a second entry beside the 640 one
            ' instead of overwriting it.
            Registry.SetValue("App", "Width", 800, "7")
            Assert.Equal(640, Registry.GetValue("App", "Width", 10))
            Assert.Equal(800, Registry.GetValue("App", "Width", 10, "7"))
            ' Height was never stored, so the handler returns the default 10.
            Assert.Equal(10, Registry.GetValue("App", "Height", 10))
        Finally
            ' The events are Shared, so handlers left attached would reach later tests.
            RemoveHandler Registry.SetRegistryValue, setter
            RemoveHandler Registry.GetRegistryValue, getter
        End Try
    End Sub

    <Fact>
    Public Sub FormLifecycleReachesTheHostAndClosesInOrder()
        Dim shown As New List(Of String)
        ' ShowForm and ShowFormDialog are where the host displays a form. Here they only record
        ' which call was made.
        Dim onShow As WinHelpers.ShowFormEventHandler = Sub(f) shown.Add("show " & f.Text)
        Dim onDialog As WinHelpers.ShowFormDialogEventHandler = Sub(f) shown.Add("dialog " & f.Text)
        AddHandler WinHelpers.ShowForm, onShow
        AddHandler WinHelpers.ShowFormDialog, onDialog
        Try
            Dim owner As New TestForm With {.Text = "owner"}
            Dim f As New TestForm With {.Text = "child"}
            f.Show()
            ' Show and ShowDialog each reach their own handler exactly once. Passing an owner to
            ' ShowDialog marks the form Modal.
            f.ShowDialog(owner)
            Assert.Equal({"show child", "dialog child"}, shown)
            Assert.True(f.Modal)

            Dim events As New List(Of String)
            Dim cancel As Boolean = True
            ' The closing handler reads cancel when it runs, so changing the local later changes
            ' how the next Close ends.
            AddHandler f.FormClosing, Sub(s, e) e.Cancel = cancel
            AddHandler f.FormClosed, Sub(s, e) events.Add("closed")
            ' AfterFormClosed runs after FormClosed. By then ActiveControl is the owner given to
            ' ShowDialog, as the cast and the expected "active owner" show.
            AddHandler f.AfterFormClosed, Sub(s, e) events.Add("after, active " & CType(f.ActiveControl, TestForm).Text)
            ' A cancelled close raises neither closed event and leaves IsFormClosed False.
            f.Close()
            Assert.Empty(events)
            Assert.False(f.IsFormClosed)
            cancel = False
            ' Same handlers, now not cancelling, with an explicit reason: both events fire,
            ' FormClosed first.
            f.Close(LogicCloseReason.UserClosing)
            Assert.Equal({"closed", "after, active owner"}, events)
            Assert.True(f.IsFormClosed)

            Dim d As New TestForm
            d.ShowDialog()
            ' Setting DialogResult on a form shown with ShowDialog and no owner closes it.
            d.DialogResult = LogicDialogResult.OK
            Assert.True(d.IsFormClosed)
        Finally
            RemoveHandler WinHelpers.ShowForm, onShow
            RemoveHandler WinHelpers.ShowFormDialog, onDialog
        End Try
    End Sub

    <Fact>
    Public Sub MessagesAndErrorsAreRoutedToTheHost()
        Dim f As New TestForm
        ' No host: the plain overload answers Ok, a callback nobody takes throws.
        Assert.Equal(LogicMsgBoxResult.Ok, f.ShowMessage("Saved"))
        ' Assert.Throws needs the exact type, so the unanswered callback throws a plain Exception.
        Assert.Throws(Of Exception)(Sub() f.ShowMessage("Delete?", LogicMsgBoxStyle.YesNo, "Q", Sub(r) Return))

        Dim asked As New List(Of String)
        ' Host message box: it records prompt and title, answers No, and sets h to say the box was
        ' shown.
        Dim box As WinHelpers.MessageBoxEventHandlerEventHandler =
            Sub(p As String, b As LogicMsgBoxStyle, t As String, ByRef r As LogicMsgBoxResult, ByRef h As Boolean)
                asked.Add(p & "|" & t)
                r = LogicMsgBoxResult.No
                h = True
            End Sub
        Dim answered As LogicMsgBoxResult
        AddHandler WinHelpers.MessageBoxEventHandler, box
        ' Form-level handler for the callback overload. It claims the message and answers at once
        ' by calling cb with Yes.
        AddHandler f.MessageBoxCallBack, Sub(p As String, b As LogicMsgBoxStyle, t As String, ByRef h As Boolean, ByRef cb As Action(Of LogicMsgBoxResult))
                                             h = True
                                             cb(LogicMsgBoxResult.Yes)
                                         End Sub
        Try
            ' The overload without a callback goes to the shared MessageBoxEventHandler and
            ' returns its No. The form's MessageBoxCallBack is left alone.
            Assert.Equal(LogicMsgBoxResult.No, f.ShowMessage("Delete?", LogicMsgBoxStyle.YesNo, "Q"))
            f.ShowMessage("Delete?", LogicMsgBoxStyle.YesNo, "Q", Sub(r) answered = r)
            Assert.Equal(LogicMsgBoxResult.Yes, answered)

            WinHelpers.ApplicationMode = AppMode.Web
            ' In web mode an Information message is thrown as LogicMessageException. The YesNo
            ' question just after still reaches the host handler and gets No.
            Dim ex = Assert.Throws(Of LogicMessageException)(Sub() WinHelpers.ShowMessage("Saved", LogicMsgBoxStyle.Information, "Note", "TxtName"))
            Assert.Equal({"Saved", "Note", "TxtName"}, {ex.Message, ex.Title, ex.ControlToFocus})
            Assert.Equal(LogicMsgBoxResult.No, WinHelpers.ShowMessage("Sure?", LogicMsgBoxStyle.YesNo Or LogicMsgBoxStyle.Question, "Ask"))
            ' Only the two questions reached the host; the Information message shown in web mode
            ' never did.
            Assert.Equal({"Delete?|Q", "Sure?|Ask"}, asked)
            ' With h set, the form's DisplayError returns quietly instead of throwing.
            AddHandler f.ExceptionEvent, Sub(s As Object, e As Exception, ByRef h As Boolean) h = True
            f.DisplayError(New InvalidOperationException("handled by the host"))
        Finally
            ' ApplicationMode is shared, so it is put back even when an assert fails.
            WinHelpers.ApplicationMode = AppMode.Windows
            RemoveHandler WinHelpers.MessageBoxEventHandler, box
        End Try

        Dim failure As New InvalidOperationException("disk full")
        ' With no error handler, the shared DisplayError rethrows the very same instance,
        ' unwrapped.
        Assert.Same(failure, Assert.Throws(Of InvalidOperationException)(Sub() WinHelpers.DisplayError(failure)))
        Dim shownErrors As New List(Of String)
        Dim onError As WinHelpers.DisplayErrorFormEventHandlerEventHandler =
            Sub(frm As LogicFormWrapper, e As Exception, ByRef h As Boolean)
                shownErrors.Add(e.Message)
                h = True
            End Sub
        Dim input As WinHelpers.InputBoxEventHandler =
            Sub(p As String, t As String, d As String, x As Integer, y As Integer, ByRef r As String)
                r = d & " typed"
            End Sub
        ' With no InputBox handler, the default "none" comes back unchanged.
        Assert.Equal("none", WinHelpers.LogicInputBox("Name?", "", "none"))
        AddHandler WinHelpers.DisplayErrorFormEventHandler, onError
        AddHandler WinHelpers.InputBox, input
        Try
            f.CheckPoint = "saving"
            ' f still has its ExceptionEvent handler, yet the shared DisplayErrorFormEventHandler
            ' receives exactly one message, prefixed with the CheckPoint text.
            f.DisplayError(failure)
            Assert.StartsWith("Error Position : saving", shownErrors.Single())
            ' The handler gets the default through d and returns its own text through ByRef r, so
            ' "name" becomes "name typed".
            Assert.Equal("name typed", WinHelpers.LogicInputBox("Name?", "", "name"))
        Finally
            RemoveHandler WinHelpers.DisplayErrorFormEventHandler, onError
            RemoveHandler WinHelpers.InputBox, input
        End Try
    End Sub

    <Fact>
    Public Sub TabbedFormsShareTheParentsListInWebMode()
        ' Tabbed forms are exercised in web mode; Finally restores Windows mode.
        WinHelpers.ApplicationMode = AppMode.Web
        Try
            Dim main As New TestForm With {.Text = "Main", .TabWebURL = "main.aspx"}
            Dim first As New TestForm With {.Text = "First", .TabWebURL = "first.aspx"}
            Dim second As New TestForm With {.Text = "Second", .TabWebURL = "second.aspx"}
            ' main holds slot 0 of its own tab list, so first gets index 1 and second, shown next,
            ' index 2.
            first.ShowInTab(main)
            Assert.Equal(1, first.SelectedTabIndex)
            second.ShowInTab(main)
            Assert.Equal(2, main.SelectedTabIndex)
            ' first sees the same list as main, Main, First and Second, so the list is shared
            ' through the parent.
            Assert.Equal({"Main", "First", "Second"}, first.TabbedFormList.Select(Function(t) t.Text))
            ' Each entry keeps its form's TabWebURL as URL.
            Assert.Equal("second.aspx", main.TabbedFormList(2).URL)
            ' Closing a tabbed form removes only its entry. Closing the parent then leaves the
            ' remaining form with an empty list.
            first.Close(LogicCloseReason.WebApplication)
            Assert.Equal({"Main", "Second"}, main.TabbedFormList.Select(Function(t) t.Text))
            main.Close(LogicCloseReason.WebApplication)
            Assert.Empty(second.TabbedFormList)
        Finally
            WinHelpers.ApplicationMode = AppMode.Windows
        End Try
    End Sub

    <Fact>
    Public Sub ListBoxBindsAndSelectsByValueTextAndItem()
        ' Id is typed Integer, so SelectedValue = 2 matches the row value 2.
        Dim dt As New DataTable
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Name")
        dt.Rows.Add(1, "One")
        dt.Rows.Add(2, "Two")
        Dim lb As New ClassLogicListBoxWrapper With {.DisplayMember = "Name", .ValueMember = "Id"}
        lb.DataSource = dt
        ' Selecting by value also sets Text to that row's display member, here Two.
        lb.SelectedValue = 2
        Assert.Equal("Two", lb.Text)
        ' "one" selects the row whose Name is "One", so this match ignores case.
        lb.SelectedText = "one"
        Assert.Equal(1, lb.SelectedValue)
        ' A new DataSource, even a view of the same table, clears the selection to -1.
        lb.DataSource = dt.DefaultView
        Assert.Equal(-1, lb.ListIndex)
        ' Setting Text selects the row whose display member matches, giving value 2.
        lb.Text = "Two"
        Assert.Equal(2, lb.SelectedValue)
        ' A string list needs no members; its items become ItemList as they are.
        lb.DataSource = New List(Of String) From {"x", "y"}
        Assert.Equal({"x", "y"}, lb.ItemList)
        lb.DataSource = New List(Of Integer) From {3, 4}
        ' With ValueMember empty, each integer item is its own value, so 4 is found at index 1.
        lb.ValueMember = ""
        lb.SelectedValue = 4
        Assert.Equal(1, lb.ListIndex)
        ' Column 0 (Id) gives the item data and column 1 (Name) the text, as the navigation test
        ' confirms. The filter Id > 1 keeps only Two, and it replaces the earlier items.
        lb.AddItemsFromDataView(New DataView(dt, "Id > 1", "", DataViewRowState.CurrentRows), 0, 1)
        Assert.Equal({"Two"}, lb.ItemList)

        Dim codes As New ClassLogicListBoxWrapper
        ' AddItem pairs each text with item data, which SelectedValue then matches: 20 selects
        ' Card.
        codes.AddItem("Cash", 10)
        codes.AddItem("Card", 20)
        codes.SelectedValue = 20
        Assert.Equal("Card", codes.Text)
        codes.SelectedItem = "Cash"
        ' Indexing the wrapper returns the item data at that position.
        Assert.Equal(10, codes(codes.ListIndex))
        ' No item has the text Wallet, so True adds it with item data 30 and selects it at index
        ' 2.
        codes.SetListIndexOnBasisOfItemText("Wallet", True, 30)
        Assert.Equal({2, 30}, {codes.ListIndex, codes(2)})
        codes.SetListIndexOnBasisOfItemData(20)
        Assert.Equal(1, codes.ListIndex)
        ' The selected item is index 1 (Card); removing index 0 keeps Card selected, now at index
        ' 0.
        codes.RemoveItem(0)
        Assert.Equal("Card", codes.Text)
        ' Removing the selected last-but-one item leaves nothing selected, -1, and only Wallet in
        ' the list.
        codes.RemoveItem(0)
        Assert.Equal(-1, codes.ListIndex)
        Assert.Equal({"Wallet"}, codes.ItemList)
    End Sub

    <Fact>
    Public Sub CheckedListBoxKeepsChecksOnTheirItems()
        Dim lb As New ClassLogicCheckedListBoxWrapper
        lb.List = {"a", "b", "c", "d"}
        ' The empty string becomes item data 0, and "4" is read back as the number 4.
        lb.ListItemData = {"1", "2", "", "4"}
        Assert.Equal({1, 2, 0, 4}, Enumerable.Range(0, 4).Select(Function(i) CInt(lb.ItemData(i))))
        Assert.Equal(4, lb.GetItemData(3))
        ' Assigning 1 through the indexer checks item 0.
        lb(0) = 1
        lb.SetItemChecked(2, True)
        lb.SetSelected(3, True)
        lb.SetItemChecked(3, False)
        ' SelCount counts checked items, here 0 and 2. ListIndex ends at 0 after item 3 is
        ' selected and then unchecked.
        Assert.Equal({2, 0}, {lb.SelCount, lb.ListIndex})
        Assert.Equal({0, 2}, lb.SelectedIndexes)
        ' Removing b moves c's check from index 2 to 1, so checks stay with their items.
        lb.RemoveItem(1)
        Assert.Equal({0, 1}, lb.SelectedIndexes)
        Assert.Equal({"a", "c"}, lb.CheckedItems.Select(Function(i) i.ToString))
        ' List reads one slot past the items, which comes back as Nothing.
        Assert.Equal({"a", "c", "d", Nothing}, lb.List)
        ' Assigning a new list clears every check.
        lb.List = {"x", "y", "z"}
        Assert.Equal(0, lb.SelCount)
        Dim early As New ClassLogicCheckedListBoxWrapper
        ' Item data given before the list is kept and applied once the list arrives. The extra
        ' item q gets 0.
        early.ListItemData = {"5"}
        early.List = {"p", "q"}
        Assert.Equal({5, 0}, {CInt(early.ItemData(0)), CInt(early.ItemData(1))})
    End Sub

    <Fact>
    Public Sub NavigationListBoxSwitchesStyle()
        Dim nav As New ClassLogicNavigationListBoxWrapper
        nav.List = {"a", "b", "c"}
        nav.ListItemData = {"7", "8", "9"}
        ' Switching to CheckBox style keeps all three items.
        nav.Style = ClassLogicNavigationListBoxWrapper.EnumListStyle.CheckBox
        Assert.Equal(3, nav.GetCheckedLisItems.Count)
        nav(1) = 1
        ' In CheckBox style, nav(1) = 1 checks item 1 and leaves its item data at 8.
        Assert.Equal({1, 1, 8}, {nav.SelCount, nav(1), CInt(nav.ItemData(1))})
        nav.Style = ClassLogicNavigationListBoxWrapper.EnumListStyle.Standard
        ' Going back to Standard style clears the checks but keeps the items.
        Assert.Equal({0, 0}, {nav.SelCount, nav(1)})
        Assert.Equal({"a", "b", "c", Nothing}, nav.List)

        Dim dt As New DataTable
        dt.Columns.Add("Id", GetType(Integer))
        dt.Columns.Add("Name")
        dt.Rows.Add(5, "Five")
        dt.Rows.Add(6, "Six")
        ' Sorted Id DESC, so Six comes first, with item data 6 from column 0.
        nav.AddItemsFromDataView(New DataView(dt, "", "Id DESC", DataViewRowState.CurrentRows), 0, 1)
        Assert.Equal({"Six", "Five", Nothing}, nav.List)
        Assert.Equal(6, nav.ItemData(0))

        ' Built with a form, the wrapper has a Navigator. Moving item 0 down raises
        ' ItemPositionChanged for 1 and then for 0.
        Dim hosted As New ClassLogicNavigationListBoxWrapper(New TestForm)
        Dim moved As New List(Of Integer)
        AddHandler hosted.ItemPositionChanged, Sub(i) moved.Add(i)
        ' Item data set before the list is applied here too, giving 7 for item 0.
        hosted.ListItemData = {"7"}
        hosted.List = {"a", "b"}
        Assert.Equal(7, hosted.ItemData(0))
        hosted.Navigator.Position = 0
        hosted.Navigator.MoveDown()
        Assert.Equal({1, 0}, moved)
    End Sub

    <Fact>
    Public Sub NavigatorReordersATableByItsOrderColumnAndAList()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Ord", GetType(Integer))
        For Each n In {"a", "b", "c", "d"}
            dt.Rows.Add(n, 0)
        Next
        dt.DefaultView.Sort = "Ord"
        ' Every Ord is 0 and the view sorts on Ord, so the moves must write distinct order values
        ' to change the view.
        Dim nav As New ClassLogicNavigatorWrapper With {.DataSource = dt, .DataMember = "Name", .Position = 2}
        Dim names = Function() String.Join("", dt.DefaultView.Cast(Of DataRowView).Select(Function(r) r("Name")))
        ' Moving c up from position 2 gives acbd, and Position follows c to 1.
        nav.MoveUp()
        Assert.Equal({"acbd", "1"}, {names(), nav.Position.ToString})
        nav.MoveDown()
        Assert.Equal("abcd", names())
        nav.Position = 1
        ' MoveLast moves the row b, not only the cursor, to the end: acdb, at Position 3.
        nav.MoveLast()
        Assert.Equal({"acdb", "3"}, {names(), nav.Position.ToString})
        ' From position 3, b goes to the front: bacd, at Position 0.
        nav.MoveFirst()
        Assert.Equal({"bacd", "0"}, {names(), nav.Position.ToString})
        ' Orders now run 1 to 4 in view order, b1 a2 c3 d4, so each move writes its numbers into
        ' Ord.
        Assert.Equal({"a:2", "b:1", "c:3", "d:4"}, nav.OrderedList.Select(Function(o) o.Data & ":" & o.Order))
        ' The rows were added and never accepted, so all four still count as Added after the
        ' edits.
        Assert.Equal(4, dt.GetChanges(DataRowState.Added).Rows.Count)
        Dim reversed = nav.OrderedList
        reversed.ForEach(Sub(o) o.Order = 5 - o.Order)
        ' Setting OrderedList writes each Order back to its row. a2 b1 c3 d4 become a3 b4 c2 d1,
        ' which sorts as dcab.
        nav.OrderedList = reversed
        Assert.Equal("dcab", names())
        Dim unsorted = dt.Clone
        unsorted.Rows.Add("x", 7)
        ' Clone copies the schema but not the view's sort. Without a sort, the order reads 0
        ' rather than the row's 7.
        Assert.Equal({0}, New ClassLogicNavigatorWrapper With {.DataSource = unsorted}.OrderedList.Select(Function(o) o.Order))
        ' Order values that once tied: seed 100 after a move up and down, and a view that differs from row order.
        dt = New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Ord", GetType(Integer))
        For Each n In "pqrst"
            dt.Rows.Add(n, 0)
        Next
        dt.DefaultView.Sort = "Ord"
        nav = New ClassLogicNavigatorWrapper With {.DataSource = dt, .SeedValue = 100, .Position = 3}
        ' s up gives pqsrt, p down gives qpsrt, and r from position 3 to the front gives rqpst.
        ' SeedValue 100 changes only the numbers written.
        nav.MoveUp()
        nav.Position = 0
        nav.MoveDown()
        nav.Position = 3
        nav.MoveFirst()
        Assert.Equal("rqpst", names())
        dt = dt.Clone
        ' Ord values 1, 2, 3, 5, 4 put the view in order p q r t s, unlike row order. Moving q, at
        ' view position 1, last gives prtsq.
        For Each o In {1, 2, 3, 5, 4}
            dt.Rows.Add("pqrst"(dt.Rows.Count), o)
        Next
        dt.DefaultView.Sort = "Ord"
        nav = New ClassLogicNavigatorWrapper With {.DataSource = dt, .Position = 1}
        nav.MoveLast()
        Assert.Equal("prtsq", names())

        Dim items As New List(Of String) From {"a", "b", "c"}
        Dim swaps As New List(Of String)
        ' A plain list is reordered by swapping elements. Each swap raises IndexesSwapped with
        ' both indexes, first the moved item's index and then its new one.
        Dim lst As New ClassLogicNavigatorWrapper With {.DataSource = items}
        AddHandler lst.IndexesSwapped, Sub(i1, i2) swaps.Add(i1 & "" & i2)
        ' From position 0, MoveDown swaps indexes 1 and 0 (abc to bac), and MoveLast then swaps 2
        ' and 1 (bca).
        lst.MoveDown()
        lst.MoveLast()
        lst.Position = 0
        lst.MoveDown()
        lst.MoveLast()
        Assert.Equal({"bca", "2"}, {String.Concat(items), lst.Position.ToString})
        ' From bca at position 2, MoveFirst walks c to the front by adjacent swaps, 12 then 01.
        ' MoveUp at 0 then swaps nothing.
        lst.MoveFirst()
        lst.MoveUp()
        Assert.Equal({"abc", "0"}, {String.Concat(items), lst.Position.ToString})
        Assert.Equal({"10", "21", "12", "01"}, swaps)
    End Sub

    <Fact>
    Public Sub CheckingARadioButtonUnchecksTheOthersInItsGroup()
        Dim group As New ClassLogicRadioButtonGroup
        ' The initializer adds each button to the group. Assigning button 0 again adds no
        ' duplicate, so the count stays 3.
        Dim buttons = Enumerable.Range(0, 3).Select(Function(i) New ClassLogicRadioButtonWrapper With {.RadioButtonGroup = group}).ToArray
        buttons(0).RadioButtonGroup = group
        Assert.Equal(3, group.Count)
        buttons(0).Checked = True
        ' Value 1 on button 2 checks it and unchecks button 0 in the same group.
        buttons(2).Value = 1
        Assert.Equal({False, False, True}, buttons.Select(Function(b) b.Checked))
        ' Unchecking the only checked button checks none of the others.
        buttons(2).Checked = False
        Assert.Equal({False, False, False}, buttons.Select(Function(b) b.Checked))
    End Sub

    <Fact>
    Public Sub CheckBoxLabelAndButtonRaiseTheirEvents()
        Dim heard As New List(Of String)
        Dim cb As New ClassLogicCheckBoxWrapper
        AddHandler cb.CheckedChanged, Sub(s, e) heard.Add("box " & cb.Checked)
        ' Across these two sets exactly one "box True" is heard, and Value then reads 1, not the 5
        ' given.
        cb.Value = 5
        cb.Checked = True
        Assert.Equal(1, cb.Value)
        ' With DoNotInvokeCheckedChanged set, Value 0 unchecks the box and no "box False" is
        ' heard.
        cb.DoNotInvokeCheckedChanged = True
        cb.Value = 0
        Assert.False(cb.Checked)

        Dim lbl As New ClassLogicLabelWrapper
        AddHandler lbl.CheckedChanged, Sub(s, e) heard.Add("label")
        AddHandler lbl.PropertyChanged, Sub(s, name) heard.Add("property " & name)
        ' A label's Checked raises CheckedChanged and then PropertyChanged named Checked.
        lbl.Checked = True
        ' Linking a label to a date control links back as well: the label's LinkedWrapperControl
        ' is that date control.
        Dim dateBox As New ClassLogicDateControlWrapper With {.LinkedLabelControl = lbl}
        Assert.Same(dateBox, lbl.LinkedWrapperControl)

        Dim form As New TestForm
        ' A wrapper built with a form joins that form's Controls.
        Dim btn As New ClassLogicButtonWrapper(form)
        AddHandler btn.AfterUpdateProperties, Sub(c) heard.Add("update")
        AddHandler btn.SaveSettings, Sub(c) heard.Add("save")
        ' UpdateProperties and SaveConfiguration each raise their own event once.
        btn.UpdateProperties()
        btn.SaveConfiguration()
        Assert.Contains(btn, form.Controls)
        Assert.Equal({"box True", "label", "property Checked", "update", "save"}, heard)
    End Sub

    <Fact>
    Public Sub MonthYearDateGivesMonthStartAndEnd()
        Dim saved = Thread.CurrentThread.CurrentCulture
        ' en-GB fixes the dd/MM/yyyy pattern, so the expected strings hold on any machine.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Try
            Dim changes As Integer
            Dim d As New ClassLogicDateControlWrapper With {.DateFormat = ClassLogicDateControlWrapper.DateFormatEnum.mmyyyy}
            AddHandler d.TextChanged, Sub(s, e) changes += 1
            ' In mmyyyy format, 02/2024 is February 2024. Text gives its last day, 29/02/2024 in
            ' this leap year, and the month start is 01/02/2024.
            d.Text = "02/2024"
            Assert.Equal({"29/02/2024", "01/02/2024"}, {d.Text, d.PropGetMonthStartDate})
            ' A full date is accepted too. FormattedText keeps only month and year, and the month
            ' end is 28/02/2023.
            d.Text = "15/02/2023"
            Assert.Equal({"02/2023", "28/02/2023"}, {d.FormattedText, d.PropGetMonthEndDate})
            ' Returning the start date instead changes what Text gives for the same month, with no
            ' new set.
            d.ReturnMMYYDateAs = ClassLogicDateControlWrapper.ReturnMMYYDateAsEnum.StartDateOfMonth
            Assert.Equal("01/02/2023", d.Text)
            d.Text = "28/02/2023"
            ' 28/02/2023 names the month already held and raises no TextChanged, so the count
            ' covers only the first two sets.
            Assert.Equal(2, changes)
            ' Empty text clears the date, and the month end then reads empty as well.
            d.Text = ""
            Assert.Equal({"", ""}, {d.Text, d.PropGetMonthEndDate})
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ContainerPlacesChildControlsIntoItsOwn()
        Dim form As New TestForm
        Dim box As New ClassLogicContainerWrapper(form)
        ' This child's UI control exists before the container has a panel.
        Dim early As New ClassLogicLabelWrapper With {.LinkedUIControl = New System.Windows.Forms.Label}
        box.Controls.Add(early)
        Dim panel As New System.Windows.Forms.Panel
        ' Linking the panel moves the already added child's control into it.
        box.LinkedUIControl = panel
        Dim late As New ClassLogicLabelWrapper
        ' A child with no UI control yet puts nothing in the panel, hence a count of 1.
        box.Controls.Add(late)
        Assert.Equal(1, panel.Controls.Count)
        ' Linking the control afterwards places it in the panel, after the early one.
        late.LinkedUIControl = New System.Windows.Forms.TextBox
        Assert.Equal({early.LinkedUIControl, late.LinkedUIControl}, panel.Controls.Cast(Of Object))
        ' The container itself joins the form given to its constructor.
        Assert.Contains(box, form.Controls)
    End Sub

    <Fact>
    Public Sub ControlUIPropertiesRecordsAndTellsItsOwner()
        Dim owner As New TestForm
        Dim told As New List(Of String)
        AddHandler owner.FormPropertyChanged, Sub(s, name) told.Add(name)
        Dim props As New ControlUIProperties(owner)
        ' Each set marks the property as having a value and raises FormPropertyChanged on the
        ' owner with its name. TopLevel, never set, has no value.
        props.Dock = LogicDockStyle.Fill
        props.WindowState = LogicFormWindowState.Maximized
        Assert.Equal({True, False}, {props.HasValue("Dock"), props.HasValue("TopLevel")})
        Assert.Equal({"Dock", "WindowState"}, told)
        ' Clear forgets which properties were set but keeps their values: Dock still reads Fill.
        props.Clear()
        Assert.False(props.HasValue("Dock"))
        Assert.Equal(LogicDockStyle.Fill, props.Dock)
    End Sub

    <Fact>
    Public Sub GenericListWrapperRaisesItsEventsAndHonoursCancel()
        Dim list As New GenericListWrapper(Of Integer)
        Dim heard As New List(Of String)
        ' Setting handled cancels the add: -1 never enters the list and raises no ItemAdded.
        AddHandler list.BeforeAddItem, Sub(s, item, e) e.handled = (item < 0)
        AddHandler list.ItemAdded, Sub(s, item) heard.Add("added " & item)
        AddHandler list.ItemInserted, Sub(s, item, i) heard.Add("inserted " & item & " at " & i)
        AddHandler list.IndexRemoved, Sub(s, i) heard.Add("removed at " & i)
        AddHandler list.ItemsCleared, Sub(s, e) heard.Add("cleared")
        list.Add(1)
        list.Add(-1)
        ' Insert raises ItemInserted, with the index, instead of ItemAdded.
        list.Insert(0, 5)
        ' RemoveAt reports the index it removed, leaving only 5.
        list.RemoveAt(1)
        Assert.Equal({5}, list)
        ' AddRange raises ItemAdded once for each item.
        list.AddRange({7, 8})
        list.Clear()
        ' An exception thrown by a BeforeAddItem handler comes out of Add.
        AddHandler list.BeforeAddItem, Sub(s, item, e) If item = 99 Then Throw New InvalidOperationException
        Assert.Throws(Of InvalidOperationException)(Sub() list.Add(99))
        ' Out-of-range RemoveAt and Insert throw and add nothing to the events heard.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() list.RemoveAt(5))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() list.Insert(9, 1))
        Assert.Equal({"added 1", "inserted 5 at 0", "removed at 1", "added 7", "added 8", "cleared"}, heard)
    End Sub

    <Fact>
    Public Sub NumbersAreFormattedForPrinting()
        ' Standard groups the last three digits, then pairs: 1234567 becomes 12,34,567.
        Assert.Equal("12,34,567", WinHelpers.FormatNum(WinHelpers.NumberFormatEnum.NumFMT_Standard, "1234567"))
        ' True adds two decimals, so -12345.5 becomes -12,345.50, grouped the same way.
        Assert.Equal("-12,345.50", WinHelpers.FormatNum(WinHelpers.NumberFormatEnum.NumFMT_Standard, "-12345.5", True))
        ' Thousands groups by threes and accepts input that already has commas. Zero stays 0.
        Assert.Equal("1,234,567.25", WinHelpers.FormatNum(WinHelpers.NumberFormatEnum.NumFMT_Thousands, "1,234,567.25"))
        Assert.Equal("0", WinHelpers.FormatNum(WinHelpers.NumberFormatEnum.NumFMT_Thousands, "0"))
        ' With True, a whole number prints without decimals (5), while 12.5 gets the three asked
        ' for (12.500).
        Assert.Equal("5", WinHelpers.MoveNumericValuesToPrn_Arr(5.0, True, 2))
        Assert.Equal("12.500", WinHelpers.MoveNumericValuesToPrn_Arr(12.5, True, 3))
        ' False gives two decimals. DBNull prints as ten spaces.
        Assert.Equal("12.50", WinHelpers.MoveNumericValuesToPrn_Arr("12.5", False))
        Assert.Equal(Space(10), WinHelpers.MoveNumericValuesToPrn_Arr(DBNull.Value, False))
    End Sub

    <Fact>
    Public Sub TwipsAndPixelsFollowTheHostsDpi()
        ' With no GetDPI handler, 96 dpi is assumed: 1440 twips, one inch, is 96 pixels.
        Assert.Equal({96, 1440}, {WinHelpers.ConvertTwipsToPixel(1440), WinHelpers.ConvertPixelToTwips(96)})
        Dim dpi As Single = 120
        Dim handler As WinHelpers.GetDPIEventHandler = Sub(ByRef x As Single, ByRef y As Single)
                                                           x = dpi
                                                           y = dpi
                                                       End Sub
        AddHandler WinHelpers.GetDPI, handler
        Try
            ' At 120 dpi, 1440 twips is 120 pixels, and one pixel is 1440 / 120 = 12 twips.
            Assert.Equal({120, 12}, {WinHelpers.ConvertTwipsToPixel(1440), WinHelpers.ConvertPixelToTwips(1)})
            ' A handler reporting 0 dpi falls back to 96.
            dpi = 0
            Assert.Equal(96, WinHelpers.ConvertTwipsToPixel(1440))
        Finally
            RemoveHandler WinHelpers.GetDPI, handler
        End Try
    End Sub

    <Fact>
    Public Sub ComboTableLooksUpDisplayByValue()
        Dim dt = WinHelpers.CreateBlankDataTableForCombo()
        WinHelpers.AddRowInDataTableForCombo(dt, "One", 1)
        WinHelpers.AddRowInDataTableForCombo(dt, "Two", "2")
        ' The value "2" matches whether the row was added with a String or an Integer. Naming
        ' DisplayField and ValueField gives the same lookup, and an unknown value gives "".
        Assert.Equal({"Two", "One", ""}, {WinHelpers.GetDTDisplayFieldFromValueField(dt, "2"), WinHelpers.GetDTDisplayFieldFromValueField(dt, "1", "DisplayField", "ValueField"), WinHelpers.GetDTDisplayFieldFromValueField(dt, "3")})
    End Sub

    <Fact>
    Public Sub LicenceChecksAreRefusedUnlessAHandlerAnswers()
        Dim checks As Func(Of Boolean()) = Function() New Boolean() {WinHelpers.CheckHWLock(1), WinHelpers.IsModuleActive("POS"), WinHelpers.IsModuleAllowed("POS", True), WinHelpers.CheckBranchLicense(3), WinHelpers.CheckVLMHWLock("LS"), WinHelpers.IsVLMModuleActive("LS", "POS")}
        ' With no handlers, every check refuses.
        Assert.All(checks(), Sub(ok) Assert.False(ok))
        ' The lock handler accepts only lock number 1. The module handler passes the trial flag
        ' straight through.
        Dim lock As WinHelpers.CheckHWLockEventHandlerEventHandler = Sub(n As Integer, ByRef ok As Boolean) ok = (n = 1)
        Dim allowed As WinHelpers.IsModuleAllowedEventHandlerEventHandler = Sub(m As String, trial As Boolean, ByRef ok As Boolean) ok = trial
        AddHandler WinHelpers.CheckHWLockEventHandler, lock
        AddHandler WinHelpers.IsModuleAllowedEventHandler, allowed
        Try
            ' Only the two checks with handlers change, CheckHWLock(1) and IsModuleAllowed with
            ' trial True. The active, branch and VLM checks still refuse.
            Assert.Equal({True, False, True, False, False, False}, checks())
            Assert.False(WinHelpers.CheckHWLock(2))
        Finally
            RemoveHandler WinHelpers.CheckHWLockEventHandler, lock
            RemoveHandler WinHelpers.IsModuleAllowedEventHandler, allowed
        End Try
    End Sub

    <Fact>
    Public Sub DateTimeExtendedUsesTheApplicationTimeZone()
        ' A fixed +05:30 zone with no daylight rules, so the offsets hold on any date.
        Globalization.ApplicationTimeZone = TimeZoneInfo.CreateCustomTimeZone("IST", New TimeSpan(5, 30, 0), "IST", "IST")
        Try
            ' Dates parsed from dd/MM/yyyy take the application zone's offset, +05:30.
            Dim d = DateTimeExtended.FromddMMyyyy("29/02/2024")
            Assert.Equal(New TimeSpan(5, 30, 0), d.Offset)
            Assert.Equal("29/02/2024", d.ToddMMyyyy)
            ' Midnight 29/02 at +05:30 plus 30 hours is 06:00 on 01/03 at +05:30, which is 00:30
            ' UTC. That is why the UTC view shows 01/03/2024 and hour 0.
            Dim later = d.AddHours(30)
            Assert.True(later > d AndAlso d = DateTimeExtended.FromRoundTripString(d.ToRoundTripString))
            Assert.Equal(TimeSpan.FromHours(30), later - d)
            Assert.True(later - TimeSpan.FromHours(30) = d)
            ' SwitchOffset changes only the offset shown, not the instant, so utc still equals
            ' later.
            Dim utc = later.SwitchOffset(TimeSpan.Zero)
            Assert.Equal({"01/03/2024", "0"}, {utc.ToddMMyyyy, utc.Hour.ToString})
            Assert.True(utc = later)
            ' Only dd/MM/yyyy is accepted; an ISO date throws FormatException.
            Assert.Throws(Of FormatException)(Sub() DateTimeExtended.FromddMMyyyy("2024-02-29"))
            ' Values at an offset other than the application's and the machine's.
            Dim two = New DateTimeExtended(2024, 1, 1, 10, 0, 0, TimeSpan.FromHours(2))
            ' Equality compares instants: 10:00 at +02:00 equals 08:00Z, which TryParse reads
            ' below.
            Assert.True(DateTimeExtended.Parse("2024-01-01T10:00:00+02:00") = two)
            Assert.True(DateTimeExtended.FromRoundTripString(two.ToRoundTripString) = two)
            Assert.True(DateTimeExtended.FromFileTime(two.ToFileTime) = two)
            Dim parsed As DateTimeExtended
            Assert.True(DateTimeExtended.TryParse("2024-01-01T08:00:00Z", parsed) AndAlso parsed = two)
            ' 10:00+02:00 is 08:00 UTC, earlier than 09:00 UTC, hence -1.
            Assert.Equal(-1, DateTimeExtended.Compare(two, New DateTimeExtended(2024, 1, 1, 9, 0, 0, TimeSpan.Zero)))
            ' Equal instants hash alike, so the UTC copy adds no second entry.
            Assert.Single(New HashSet(Of DateTimeExtended) From {two, two.ToUniversalTime})
            Dim sorted As New ArrayList From {later, d}
            ' ArrayList.Sort relies on the type's IComparable and puts the earlier d first.
            sorted.Sort()
            Assert.True(CType(sorted(0), DateTimeExtended) = d)
            Dim machineZone = Environment.GetEnvironmentVariable("TZ")
            ' Europe/London in July is +01:00, so local 10:00 is 09:00 UTC. The runtime reads TZ
            ' on Unix-like systems, and the cache is cleared so the change takes effect.
            Environment.SetEnvironmentVariable("TZ", "Europe/London")
            TimeZoneInfo.ClearCachedData()
            Try
                Assert.True(DateTimeExtended.FromLocalDateTime(New DateTime(2024, 7, 1, 10, 0, 0)) = New DateTimeExtended(2024, 7, 1, 9, 0, 0, TimeSpan.Zero))
            Finally
                Environment.SetEnvironmentVariable("TZ", machineZone)
                TimeZoneInfo.ClearCachedData()
            End Try
        Finally
            ' ApplicationTimeZone is shared; Nothing restores it for the other tests.
            Globalization.ApplicationTimeZone = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub OfflinePackageInfoRoundTripsAndRefusesOtherTypes()
        Dim info As New LogicOfflinePackageInfo With {.CompanyName = "Acme", .BranchCode = 4, .ActivatedOn = #1/2/2024#}
        ' Status stays empty until a download date is set.
        Assert.Equal("", info.Status)
        info.DataDownloadedOn = #1/3/2024#
        Assert.StartsWith("Data downloaded at : ", info.Status)
        Dim copy As New LogicOfflinePackageInfo
        ' FromString reads back what ToString wrote and returns True. ActivatedOn comes back
        ' unset.
        Assert.True(copy.FromString(info.ToString))
        Assert.Equal({"Acme", "4", "False"}, {copy.CompanyName, copy.BranchCode.ToString, copy.ActivatedOn.HasValue.ToString})

        Dim stream As New MemoryStream
        Dim formatter As New BinaryFormatter
        formatter.Serialize(stream, New LogicOfflinePackageUserInfo With {.UserName = "x"})
        ' Text holding a serialized object of another type is refused with SerializationException.
        Assert.Throws(Of SerializationException)(Function() copy.FromString(Convert.ToBase64String(stream.ToArray)))
    End Sub

    <Fact>
    Public Sub GridRowsAndColumnsKeepStylesAndTellTheGrid()
        Dim grid As New LogicVirtualGrid
        Dim heard As New List(Of String)
        AddHandler grid.RowRemoved, Sub(i) heard.Add("removed " & i)
        AddHandler grid.RowHeightUpdated, Sub(r) heard.Add("height " & r.Index)
        AddHandler grid.RowUserDataUpdated, Sub(r) heard.Add("row data " & r)
        AddHandler grid.ColWidthUpdated, Sub(c) heard.Add("width " & c.Index)
        AddHandler grid.ColVisibleUpdated, Sub(c) heard.Add("visible " & c.Index)
        AddHandler grid.ColUserDataUpdated, Sub(c) heard.Add("col data " & c)
        ' Count can be set directly; this creates five rows.
        grid.Rows.Count = 5
        For Each r In {1, 2, 4}
            grid.Styles.Add(New GridCellStyle With {.Row = r, .StyleType = CellStyleType.BackColor, .Value = r})
        Next
        ' Cutting Count to 3 drops the style on row 4 but raises no RowRemoved: the heard events
        ' start with "removed 1".
        grid.Rows.Count = 3
        Assert.Equal({1, 2}, grid.Styles.Select(Function(s) s.Row))
        ' Removing row 1 drops its style and moves row 2's to row 1, its value still 2.
        grid.Rows.RemoveItem(1)
        Assert.Equal({"1:2"}, grid.Styles.Select(Function(s) s.Row & ":" & s.Value))
        ' Reports "row data 1", the row's stored index.
        grid.Rows(1).UserData = "z"
        ' Inserting at 0 brings the count back to 3 and raises nothing heard. Indexes follow the
        ' new positions, as "row data 2" below shows.
        grid.Rows.Insert(0)
        Assert.Equal(3, grid.Rows.Count)
        grid.Rows(1).Height = 20
        grid.Rows(2).UserData = "x"
        ' Columns report width and visibility with the definition, and user data with the index.
        grid.Cols.Count = 2
        grid.Cols(1).Width = 50
        grid.Cols(0).Visible = False
        grid.Cols(1).UserData = "y"
        Assert.Equal({"removed 1", "row data 1", "height 1", "row data 2", "width 1", "visible 0", "col data 1"}, heard)
    End Sub
End Class
