''' <summary>
''' Gives shared code one way to reach the user interface, licensing checks and file operations:
''' each wrapper raises a Shared event and reads back what a subscribed host wrote into its ByRef
''' arguments or event-args object. Wrappers preset their outputs (False, None, 96 DPI, the default
''' response), so with no subscriber they return that preset, and the error paths rethrow the
''' exception unless a handler sets handled to True. ApplicationMode must be set before ShowMessage
''' is used, because web mode turns plain messages into exceptions. The other members are
''' self-contained helpers: a two-column DataTable for combo lists with add and lookup functions,
''' number-to-text formatting, and twip/pixel conversion driven by the DpiX and DpiY queries.
''' </summary>
Public NotInheritable Class WinHelpers
	' for keeping running mode
	Public Shared Property ApplicationMode As AppMode

	' form show
	Public Shared Event ShowForm(ByVal f As LogicFormWrapper)
	Public Shared Event ShowFormDialog(ByVal f As LogicFormWrapper)
	Public Shared Event SendKeysEventHandler(ByVal keys As String)
	Public Shared Event EnterPressEventHandler(ByVal e As LogicKeyEventArgs)
	''' <summary>
	''' Handlers signal that they showed the error by setting handled to True; onDisplayError
	''' rethrows the exception otherwise.
	''' </summary>
	Public Shared Event DisplayErrorFormEventHandler(ByVal f As LogicFormWrapper, ByVal ex As Exception, ByRef handled As Boolean)
	''' <summary>
	''' Raised by DisplayError, RaiseError and the two-argument onDisplayError, and each of them
	''' rethrows when no handler sets handled.
	''' </summary>
	Public Shared Event DisplayErrorEventHandler(ByVal ex As Exception, ByRef handled As Boolean)

	Public Shared Event DoEventsHandler()

	' GUI messages
	Public Shared Event MessageBoxEventHandler(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef Result As LogicMsgBoxResult, ByRef handled As Boolean)
	''' <summary>
	''' The callback variants return nothing to the caller; the subscribed handler receives the
	''' callback and decides when to call it with the chosen result, so code after onMessageBox must
	''' not expect the answer yet.
	''' </summary>
	Public Shared Event MessageBoxCallBackEventHandler(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean, ByVal callback As Action(Of LogicMsgBoxResult))
	''' <summary>
	''' The extra arguments travel beside the callback, whose signature takes them after the result,
	''' so the handler can pass them back to it.
	''' </summary>
	Public Shared Event MessageBoxCallBackEventHandlerArgs_1(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object), ByVal arg As Object)
	Public Shared Event MessageBoxCallBackEventHandlerArgs_2(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object, Object), ByVal arg1 As Object, ByVal arg2 As Object)
	Public Shared Event MessageBoxCallBackEventHandlerArgs_3(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object, Object, Object), ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object)
	Public Shared Event MessageBoxCallBackEventHandlerParamArray(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object()), ByVal args As Object())
	' GUI input based
	Public Shared Event InputBox(ByVal Prompt As String, ByVal Title As String, ByVal DefaultResponse As String, ByVal XPos As Integer, ByVal YPos As Integer, ByRef Result As String)

	' other GUI staff
	Public Shared Event ActivateControlEventHandler(ByVal control As LogicClassControlBase)
	Public Shared Event ZoomToVoucher(ByVal Sender As Object)
	''' <summary>
	''' ByRef so the handler writes the currently held keys into the caller's variable; see
	''' GetModifierKeys.
	''' </summary>
	Public Shared Event ModifierKeysEventHandler(ByRef Keys As WinKeys)

	' licensing helpers
	Public Shared Event CheckHWLockEventHandler(ByVal ParaApplicationNo As Integer, ByRef ParaSuccess As Boolean)
	''' <summary>
	''' Licensing events answer through ByRef ParaSuccess, and their wrapper functions preset it to
	''' False, so an absent subscriber means not licensed.
	''' </summary>
	Public Shared Event IsModuleActiveEventHandler(ByVal ModuleName As String, ByRef ParaSuccess As Boolean)

	Public Shared Event CheckVLMHWLockEventHandler(ByVal ParaProductShortName As String, ByRef ParaSuccess As Boolean)
	Public Shared Event IsVLMModuleActiveEventHandler(ByVal ParaProductShortName As String, ByVal ParaModuleName As String, ByRef ParaSuccess As Boolean)

	Public Shared Property IsLogicCloudApp As Boolean = False

	' strf
	Public Shared Event ExportVirtualStrfEventHandler(ByRef e As LogicStrfManagerEventArgs)
	Public Shared Event ImportVirtualStrfEventHandler(ByRef e As LogicStrfManagerEventArgs)
	''' <summary>
	''' These pass the args object ByRef, and the wrapper functions return its PropSuccess after the
	''' handlers run.
	''' </summary>
	Public Shared Event GenerateSmartCodeEventHandler(ByRef e As LogicStrfManagerEventArgs)

	''' <summary>
	''' In web mode, a style whose bits cover none of YesNo, YesNoCancel or OkCancel is thrown as a
	''' LogicMessageException carrying the prompt, title and control to focus. Any other call goes
	''' to MessageBoxEventHandler.
	''' </summary>
	Public Shared Function ShowMessage(ByVal Prompt As String, Optional ByVal Buttons As LogicMsgBoxStyle = LogicMsgBoxStyle.ApplicationModal, Optional ByVal Title As Object = Nothing, Optional ByVal ControlToFocus As String = "") As LogicMsgBoxResult
		If ApplicationMode = AppMode.Web Then
			If ((Buttons And LogicMsgBoxStyle.YesNo) <> LogicMsgBoxStyle.YesNo) AndAlso ((Buttons And LogicMsgBoxStyle.YesNoCancel) <> LogicMsgBoxStyle.YesNoCancel) AndAlso ((Buttons And LogicMsgBoxStyle.OkCancel) <> LogicMsgBoxStyle.OkCancel) Then
				Throw New LogicMessageException(Prompt, CType(Title, String), ControlToFocus)
			End If
		End If
		Dim _handled As Boolean
		' With no subscriber _result keeps the enum's default value and _handled is ignored, so
		' callers cannot tell a shown box from an unshown one.
		Dim _result As LogicMsgBoxResult
		WinHelpers.onMessageBox(Prompt, Buttons, CType(Title, String), _result, _handled)
		Return _result
	End Function

	''' <summary>
	''' onDisplayError rethrows when no handler sets handled, so the exception propagates out of
	''' this call when nobody handles it.
	''' </summary>
	Public Shared Sub DisplayError(ByVal ex As Exception)
		Dim _handled As Boolean
		WinHelpers.onDisplayError(ex, _handled)
		If Not _handled Then
			Throw ex
		End If
	End Sub

	''' <summary>
	''' Synchronous form: the handler writes the chosen button into Result before RaiseEvent
	''' returns.
	''' </summary>
	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef Result As LogicMsgBoxResult, ByRef handled As Boolean)
		RaiseEvent MessageBoxEventHandler(Prompt, Buttons, Title, Result, handled)
	End Sub

	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object), ByVal arg As Object)
		RaiseEvent MessageBoxCallBackEventHandlerArgs_1(Prompt, Buttons, Title, handled, callback, arg)
	End Sub

	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object, Object), ByVal arg1 As Object, ByVal arg2 As Object)
		RaiseEvent MessageBoxCallBackEventHandlerArgs_2(Prompt, Buttons, Title, handled, callback, arg1, arg2)
	End Sub

	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object, Object, Object), ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object)
		RaiseEvent MessageBoxCallBackEventHandlerArgs_3(Prompt, Buttons, Title, handled, callback, arg1, arg2, arg3)
	End Sub

	''' <summary>
	''' ParamArray lets callers list any number of context values; they reach the handler as one
	''' array, empty when none are given.
	''' </summary>
	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean,
	ByVal callback As Action(Of LogicMsgBoxResult, Object()), ByVal ParamArray args As Object())
		RaiseEvent MessageBoxCallBackEventHandlerParamArray(Prompt, Buttons, Title, handled, callback, args)
	End Sub

	Public Shared Sub onMessageBox(ByVal Prompt As String, ByVal Buttons As LogicMsgBoxStyle, ByVal Title As String, ByRef handled As Boolean, ByVal callback As Action(Of LogicMsgBoxResult))
		RaiseEvent MessageBoxCallBackEventHandler(Prompt, Buttons, Title, handled, callback)
	End Sub


	''' <summary>
	''' Lets code written as SendKeys.Send(...) run as is, routing the key string to whatever
	''' subscribes to SendKeysEventHandler.
	''' </summary>
	Public Class [SendKeys]
		Public Shared Sub Send(ByVal keys As String)
			WinHelpers.onSendKeys(keys)
		End Sub
	End Class

	Public Shared Sub onSendKeys(ByVal keys As String)
		RaiseEvent SendKeysEventHandler(keys)
	End Sub

	''' <summary>
	''' Each on* forwarder only raises its event; with no subscriber the call does nothing.
	''' </summary>
	Public Shared Sub onShowForm(ByVal f As LogicFormWrapper)
		RaiseEvent ShowForm(f)
	End Sub

	Public Shared Sub onShowDialogForm(ByVal f As LogicFormWrapper)
		RaiseEvent ShowFormDialog(f)
	End Sub

	Public Shared Sub onDoevents()
		RaiseEvent DoEventsHandler()
	End Sub


	''' <summary>
	''' handled goes in as well as out: a caller that passes True suppresses the rethrow even when
	''' no handler runs.
	''' </summary>
	Public Shared Sub onDisplayError(ByVal f As LogicFormWrapper, ByVal ex As Exception, ByRef handled As Boolean)
		RaiseEvent DisplayErrorFormEventHandler(f, ex, handled)
		If Not handled Then
			Throw ex
		End If
	End Sub

	''' <summary>
	''' Same as DisplayError, but it raises DisplayErrorEventHandler directly with handled starting
	''' False.
	''' </summary>
	Public Shared Sub RaiseError(ByVal ex As Exception)
		Dim _handled As Boolean = False
		RaiseEvent DisplayErrorEventHandler(ex, _handled)
		If Not _handled Then
			Throw ex
		End If
	End Sub
	Public Shared Sub onDisplayError(ByVal ex As Exception, ByRef handled As Boolean)
		RaiseEvent DisplayErrorEventHandler(ex, handled)
		If Not handled Then
			Throw ex
		End If
	End Sub

	Public Shared Sub onEnterPress(ByVal e As LogicKeyEventArgs)
		RaiseEvent EnterPressEventHandler(e)
	End Sub

	''' <summary>
	''' AddRowInDataTableForCombo and the two-argument GetDTDisplayFieldFromValueField address these
	''' columns by the names DisplayField and ValueField, so renaming a column breaks them.
	''' </summary>
	Public Shared Function CreateBlankDataTableForCombo() As DataTable
		Dim _dt As New DataTable()
		With _dt.Columns
			.Add(New DataColumn() With {
				.DataType = GetType(String),
				.Caption = "Display Field",
				.ColumnName = "DisplayField",
				.DefaultValue = ""
			})
			' ValueField is a String column even for numeric keys; the Integer overload of
			' AddRowInDataTableForCombo stores its value as text to match.
			.Add(New DataColumn() With {
				.DataType = GetType(String),
				.Caption = "Value Field",
				.ColumnName = "ValueField",
				.DefaultValue = 0
			})
		End With
		Return _dt
	End Function

	''' <summary>
	''' Rows.Add() appends a row filled with the column defaults before both fields are set.
	''' </summary>
	Public Shared Sub AddRowInDataTableForCombo(ByRef ParaDT As System.Data.DataTable, ByVal ParaDisplayField As String, ByVal ParaValueField As String)
		Dim _newRow As DataRow = ParaDT.Rows.Add()
		_newRow("DisplayField") = ParaDisplayField
		_newRow("ValueField") = ParaValueField
	End Sub

	''' <summary>
	''' Stores the number as text, e.g. 7 becomes "7", so a later lookup must search for "7".
	''' </summary>
	Public Shared Sub AddRowInDataTableForCombo(ByRef ParaDT As System.Data.DataTable, ByVal ParaDisplayField As String, ByVal ParaValueField As Integer)
		Dim _newRow As DataRow = ParaDT.Rows.Add()
		_newRow("DisplayField") = ParaDisplayField
		_newRow("ValueField") = CStr(ParaValueField)
	End Sub

	''' <summary>
	''' Turns a value into print text, returning ten spaces for zero, missing, non-numeric or DBNull
	''' input and for any exception. ParaDecPlaces -1 means no explicit decimals, 0 selects pattern
	''' "#", and a positive count n builds "#0." plus n zeros, e.g. 3 gives "#0.000".
	''' </summary>
	Public Shared Function MoveNumericValuesToPrn_Arr(ByVal NumericValue As Object, ByVal CheckIntger As Boolean, Optional ByVal ParaDecPlaces As Short = -1) As String
		Try
			Dim _ShowDec As Boolean
			Dim _DecPattern As String = ""
			If ParaDecPlaces = -1 Then
				_ShowDec = False
			Else
				_ShowDec = True
				If ParaDecPlaces > 0 Then
					_DecPattern = "#0." & StrDup(ParaDecPlaces, "0")
				Else
					_DecPattern = "#"
				End If
			End If
			MoveNumericValuesToPrn_Arr = Space(10)
			If NumericValue Is Nothing Then
				NumericValue = 0
			End If
			' Nothing, DBNull and non-numeric text all collapse to 0 here, which the zero test
			' below turns into blanks.
			If Not (IsNumeric(NumericValue)) Or (IsDBNull(NumericValue)) Then
				NumericValue = 0
			End If

			If NumericValue <> 0 Then
				If CheckIntger = True Then
					' With CheckIntger, a value with no fraction (e.g. 12) is formatted with "#";
					' a fractional one without ParaDecPlaces goes through Val, so 12.5 yields the
					' text of 12.5 with no fixed decimal count.
					If Int(NumericValue) - NumericValue = 0 Then
						MoveNumericValuesToPrn_Arr = ModWinBase.FormatNumber(NumericValue, "#")
					Else
						If Not _ShowDec Then
							MoveNumericValuesToPrn_Arr = Val(NumericValue)
						Else
							MoveNumericValuesToPrn_Arr = ModWinBase.FormatNumber(NumericValue, _DecPattern)
						End If
					End If
				Else
					' Without CheckIntger the default is two decimals, e.g. 12 is formatted with
					' "#0.00".
					If Not _ShowDec Then
						MoveNumericValuesToPrn_Arr = ModWinBase.FormatNumber(NumericValue, "#0.00")
					Else
						MoveNumericValuesToPrn_Arr = ModWinBase.FormatNumber(NumericValue, _DecPattern)
					End If
				End If
			Else
				MoveNumericValuesToPrn_Arr = Space(10)
			End If
		Catch ex As Exception
			MoveNumericValuesToPrn_Arr = Space(10)
		End Try
	End Function

	''' <summary>
	''' The result starts as DefaultResponse, so it comes back unchanged if no handler writes
	''' Result; XPos and YPos of -1 are passed on as given.
	''' </summary>
	Public Shared Function LogicInputBox(ByVal Prompt As String, Optional ByVal Title As String = "", Optional ByVal DefaultResponse As String = "", Optional ByVal XPos As Integer = -1, Optional ByVal YPos As Integer = -1) As String
		Dim _rValue As String = DefaultResponse
		RaiseEvent InputBox(Prompt, Title, DefaultResponse, XPos, YPos, _rValue)
		Return _rValue
	End Function

	Public Shared Sub ActivateControl(ByVal control As LogicClassControlBase)
		RaiseEvent ActivateControlEventHandler(control)
	End Sub

	Public Shared Sub ZoomDown(ByVal ZoomDef As Object)
		RaiseEvent ZoomToVoucher(ZoomDef)
	End Sub

	''' <summary>
	''' Returns WinKeys.None when no handler reports any key.
	''' </summary>
	Public Shared Function GetModifierKeys() As WinKeys
		Dim _Keys As WinKeys = WinKeys.None
		RaiseEvent ModifierKeysEventHandler(_Keys)
		Return _Keys
	End Function
	''' <summary>
	''' The Where compares each Object cell with the search string by late binding; the first
	''' matching row's DisplayField is returned, or "" when none match. Example: after
	''' AddRowInDataTableForCombo(dt, "Cash", 1), searching "1" gives "Cash" and "2" gives "". Count
	''' runs the whole query and First runs it again.
	''' </summary>
	Public Shared Function GetDTDisplayFieldFromValueField(ByVal ParaDataTable As DataTable, ByVal ParaValueToSearch As String) As String
		Dim _Result As String = ""
		Dim found = From dt As DataRow In ParaDataTable.Rows
			Where dt("ValueField") = ParaValueToSearch
			Select dt
		If found.Count > 0 Then
			_Result = found.First().Item("DisplayField")
		End If
		Return _Result
	End Function
	''' <summary>
	''' Same lookup against caller-named columns, for tables not built by
	''' CreateBlankDataTableForCombo.
	''' </summary>
	Public Shared Function GetDTDisplayFieldFromValueField(ByVal ParaDataTable As DataTable, ByVal ParaValueToSearch As String, ByVal ParaDisplayFieldName As String, ByVal ParaValueFieldName As String) As String
		Dim _Result As String = ""
		Dim found = From dt As DataRow In ParaDataTable.Rows
			Where dt(ParaValueFieldName) = ParaValueToSearch
			Select dt
		If found.Count > 0 Then
			_Result = found.First().Item(ParaDisplayFieldName)
		End If
		Return _Result
	End Function

	''' <summary>
	''' The function's own return variable goes ByRef to the handler, preset to False so that a
	''' missing subscriber means the lock check fails.
	''' </summary>
	Public Shared Function CheckHWLock(ByVal ParaApplicationNo As Integer) As Boolean
		CheckHWLock = False
		RaiseEvent CheckHWLockEventHandler(ParaApplicationNo, CheckHWLock)
	End Function

	''' <summary>
	''' Used by FormatNum: Standard groups an integer part longer than five digits as 3 then 2,
	''' Thousands groups in threes, None leaves it ungrouped.
	''' </summary>
	Public Enum NumberFormatEnum
		NumFMT_None
		NumFMT_Standard
		NumFMT_Thousands
	End Enum

	''' <summary>
	''' Twip-to-pixel uses the horizontal DpiX; the reverse conversion below uses DpiY.
	''' </summary>
	Public Shared Function ConvertTwipsToPixel(ByVal ParaTwipValue As Integer) As Integer
		Return ConvertTwipsToPixel(ParaTwipValue, CShort(DpiX()))
	End Function

	Public Shared Function ConvertPixelToTwips(ByVal ParaPixelValue As Integer) As Integer
		Return ConvertPixelToTwips(ParaPixelValue, CShort(DpiY()))
	End Function

	''' <summary>
	''' 1440 twips make one inch, so pixels = twips / 1440 * DPI, rounded by CInt: at 96 DPI, 1440
	''' twips give 96 pixels, 720 give 48 and 7 give 0 (0.47 rounds down).
	''' </summary>
	Public Shared Function ConvertTwipsToPixel(ByVal ParaTwipValue As Integer, ByVal DPI As Short) As Integer
		Dim _rValue As Integer = 0
		If ParaTwipValue = 0 Then
			_rValue = 0
		Else
			_rValue = CInt(ParaTwipValue / 1440 * DPI)
		End If
		Return _rValue
	End Function

	''' <summary>
	''' Inverse of the above: 96 pixels at 96 DPI give 1440 twips. The zero test keeps 0 pixels at 0
	''' twips without dividing; a nonzero value with DPI 0 divides to infinity and CInt throws
	''' OverflowException.
	''' </summary>
	Public Shared Function ConvertPixelToTwips(ByVal ParaPixelValue As Integer, ByVal DPI As Short) As Integer
		Dim _rValue As Integer = 0
		If ParaPixelValue = 0 Then
			_rValue = 0
		Else
			_rValue = CInt(ParaPixelValue * 1440 / DPI)
		End If
		Return _rValue
	End Function

	''' <summary>
	''' Strips commas and a leading minus, optionally rounds to ParaDecPlaces decimals, groups the
	''' integer part by ParaFormat, then restores the fraction and the sign. ParaNumber is read but
	''' never written back.
	''' </summary>
	Public Shared Function FormatNum(ByVal ParaFormat As NumberFormatEnum, ByRef ParaNumber As String, Optional ByVal ParaShowDec As Boolean = False, Optional ByVal ParaDecPlaces As Short = 2, Optional ByVal ParaMaxLength As Short = 0) As String
		Dim Parts() As String, Neg As Boolean
		FormatNum = Trim(Replace(ParaNumber, ",", ""))
		If Mid(FormatNum, 1, 1) = "-" Then
			Neg = True
			FormatNum = Mid(FormatNum, 2)
		End If
		' Blank or zero-valued input is returned as cleaned text with its sign, e.g. "-0.00" stays
		' "-0.00" and "abc" stays "abc".
		If Trim(FormatNum) = "" Or Val(FormatNum) = 0 Then
			If Neg Then FormatNum = "-" + FormatNum
			Exit Function
		End If
		If ParaShowDec And ParaDecPlaces > 0 Then
			FormatNum = ModWinBase.FormatNumber(Val(FormatNum), "#0." & StrDup(ParaDecPlaces, "0"))
		End If
		' Only one dot is expected; with more, UBound exceeds 1 and the fraction is dropped below.
		Parts = Split(FormatNum, ".")
		Select Case ParaFormat
			Case NumberFormatEnum.NumFMT_Standard
				Dim _ParaLength As Integer = Len(Parts(0))
				If _ParaLength <= 5 Then
					FormatNum = ModWinBase.FormatNumber(Val(Parts(0)), "###,###")
				Else
					' Trace for "1234567": the last three digits give ",567", leaving "1234"; the
					' loop adds ",34", leaving "12", which is prepended to give "12,34,567".
					FormatNum = "," & Right(Parts(0), 3)
					Parts(0) = Left(Parts(0), Len(Parts(0)) - 3)
					Do While Len(Parts(0)) > 2
						FormatNum = "," & Right(Parts(0), 2) & FormatNum
						Parts(0) = Left(Parts(0), Len(Parts(0)) - 2)
					Loop
					If Len(Parts(0)) > 0 Then FormatNum = Parts(0) & FormatNum
				End If
			Case NumberFormatEnum.NumFMT_Thousands
				FormatNum = ModWinBase.FormatNumber(Val(Parts(0)), "###,###")
			Case NumberFormatEnum.NumFMT_None
				FormatNum = Parts(0)
		End Select
		' Re-attaches the fractional digits, e.g. "1234567.891" becomes "12,34,567.891".
		If UBound(Parts) = 1 Then
			FormatNum = FormatNum & "." & Parts(1)
		End If
		If Neg Then FormatNum = "-" + FormatNum
	End Function


	Public Shared Property WebsitePhysicalPath As String = ""
	Public Shared Property WebsiteDomainName As String = ""
	Public Shared Property ApplicationArchitecture As enumApplicationArchitecture = enumApplicationArchitecture.x86


	''' <summary>
	''' Handlers overwrite the 96 presets in DpiX and DpiY with the display's DPI.
	''' </summary>
	Public Shared Event GetDPI(ByRef DpiX As Single, ByRef DpiY As Single)

	''' <summary>
	''' Each call raises GetDPI afresh; a handler that leaves 0 gets 96, and with no subscriber the
	''' preset 96 is returned.
	''' </summary>
	Public Shared Function DpiX() As Single
		Dim x As Single = 96, y As Single = 96
		RaiseEvent GetDPI(x, y)
		If x = 0 Then x = 96
		Return x
	End Function

	''' <summary>
	''' Same as DpiX but keeps only the vertical value.
	''' </summary>
	Public Shared Function DpiY() As Single
		Dim x As Single = 96, y As Single = 96
		RaiseEvent GetDPI(x, y)
		If y = 0 Then y = 96
		Return y
	End Function

	''' <summary>
	''' Same preset-False pattern as CheckHWLock.
	''' </summary>
	Public Shared Function IsModuleActive(ByVal ModuleName As String) As Boolean
		IsModuleActive = False
		RaiseEvent IsModuleActiveEventHandler(ModuleName, IsModuleActive)
	End Function

	Public Shared Property BaseApplication As BaseApplicationType = BaseApplicationType.Default

	Public Shared Event CheckBranchLicenseEventsHandler(ByVal BranchCode As Integer, ByRef ParaSuccess As Boolean)

	''' <summary>
	''' Branch licensing follows the same pattern: False unless a handler sets ParaSuccess.
	''' </summary>
	Public Shared Function CheckBranchLicense(ByVal BranchCode As Integer) As Boolean
		CheckBranchLicense = False
		RaiseEvent CheckBranchLicenseEventsHandler(BranchCode, CheckBranchLicense)
	End Function

	Public Shared Function CheckVLMHWLock(ByVal ParaProductShortName As String) As Boolean
		CheckVLMHWLock = False
		RaiseEvent CheckVLMHWLockEventHandler(ParaProductShortName, CheckVLMHWLock)
	End Function

	Public Shared Function IsVLMModuleActive(ByVal ParaProductShortName As String, ByVal ParaModuleName As String) As Boolean
		IsVLMModuleActive = False
		RaiseEvent IsVLMModuleActiveEventHandler(ParaProductShortName, ParaModuleName, IsVLMModuleActive)
	End Function

	Public Shared Event IsModuleAllowedEventHandler(ByVal ModuleName As String, ByVal AllowTrial As Boolean, ByRef ParaSuccess As Boolean)

	''' <summary>
	''' AllowTrial goes to the handler unchanged; this function applies no trial logic itself.
	''' </summary>
	Public Shared Function IsModuleAllowed(ByVal ModuleName As String, ByVal AllowTrial As Boolean) As Boolean
		IsModuleAllowed = False
		RaiseEvent IsModuleAllowedEventHandler(ModuleName, AllowTrial, IsModuleAllowed)
	End Function


	''' <summary>
	''' e is ByRef, so a handler may replace the args object, and the result is read from whatever e
	''' holds afterwards; with no subscriber it returns the PropSuccess the caller set.
	''' </summary>
	Public Shared Function ExportVirtualStrf(ByRef e As LogicStrfManagerEventArgs) As Boolean
		RaiseEvent ExportVirtualStrfEventHandler(e)
		Return e.PropSuccess
	End Function

	''' <summary>
	''' Import and GenerateSmartCode below follow the same pattern as ExportVirtualStrf.
	''' </summary>
	Public Shared Function ImportVirtualStrf(ByRef e As LogicStrfManagerEventArgs) As Boolean
		RaiseEvent ImportVirtualStrfEventHandler(e)
		Return e.PropSuccess
	End Function

	Public Shared Function GenerateSmartCode(ByRef e As LogicStrfManagerEventArgs) As Boolean
		RaiseEvent GenerateSmartCodeEventHandler(e)
		Return e.PropSuccess
	End Function

End Class
