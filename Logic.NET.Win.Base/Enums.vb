Imports System
Public Enum enumGridBaseType
    Report
    DataEntry
End Enum

Public Enum enumPropertyToValidate
    Text
    Value
    SelectedIndex
End Enum

Public Enum enumApplicationArchitecture
    x86
    x64
End Enum

Public Enum FormBaseType
    BaseFormWrapper
    GlobalFormWrapper
End Enum

Public Enum EnumCalType
    ControlWise
    FormWise
End Enum


Public Enum AppMode
    Windows
    Web
End Enum


''' <summary>
''' Numbers equal those of the Windows Forms CheckState, so an integer cast maps one to the other.
''' Keep them unchanged.
''' </summary>
Public Enum LogicCheckState

    Checked = 1
    Indeterminate = 2
    Unchecked = 0
End Enum

''' <summary>
''' Values 0 to 6 equal the Windows Forms CloseReason values. WebApplication has no counterpart
''' there.
''' </summary>
Public Enum LogicCloseReason
    ApplicationExitCall = 6
    FormOwnerClosing = 5
    MdiFormClosing = 2
    None = 0
    TaskManagerClosing = 4
    UserClosing = 3
    WindowsShutDown = 1
    WebApplication = 256
End Enum


Public Enum LogicColumnHeaderStyle
    ''' <summary>
    ''' Column headers function like buttons; they can be clicked and raise the ColClick event to let you write code that does something useful, such as sort the items by column.
    ''' </summary>
    Clickable = 2
    ''' <summary>
    ''' Column headers function as labels for the columns. They do not look different from the column data values when pointed to and do not raise the ColClick Event when clicked.
    ''' </summary>
    Nonclickable = 1
    None = 0
End Enum

''' <summary>
''' Declaration order gives 0, 1 and 2, the same numbers as ComboBoxStyle. Inserting a member shifts
''' them.
''' </summary>
Public Enum LogicComboBoxStyle
    ''' <summary>
    ''' The text portion is editable. The list portion is always visible.
    ''' </summary>
    Simple
    ''' <summary>
    ''' The text portion is editable. The user must click the arrow button to display the list portion.
    ''' </summary>
    DropDown
    ''' <summary>
    ''' The text portion is not editable. The user must click the arrow button to display the list portion.
    ''' </summary>
    DropDownList
End Enum

''' <summary>
''' Single-bit values equal to System.Drawing.ContentAlignment.
''' </summary>
Public Enum LogicContentAlignment
    TopLeft = 1
    TopCenter = 2
    TopRight = 4
    MiddleRight = 64
    MiddleLeft = 16
    MiddleCenter = 32
    BottomRight = 1024
    BottomLeft = 256
    BottomCenter = 512
End Enum

''' <summary>
''' Right is 1 and Center is 2, as in the Windows Forms HorizontalAlignment.
''' </summary>
Public Enum LogicHorizontalAlignment
    ''' <summary>Lines of text are aligned on the left of the combo box </summary>
    Left = 0
    ''' <summary>Lines of text are aligned in the center of the combo box</summary>
    Center = 2
    ''' <summary>Lines of text are aligned on the right of the combo box</summary>
    Right = 1
End Enum

Public Enum LogicControlBorderStyle
    None
    FixedSingle
    Fixed3D
End Enum

''' <summary>
''' Values follow the Windows Forms FormBorderStyle, not the order listed here.
''' </summary>
Public Enum LogicFormBorderStyle
    Fixed3D = 2
    FixedDialog = 3
    FixedSingle = 1
    FixedToolWindow = 5
    None = 0
    Sizable = 4
    SizableToolWindow = 6
End Enum

Public Enum LogicFormGroup
    None
    SearchForm
    SearchList
    SetupForm
    AuthenticationModule
    Login
End Enum

Public Enum LogicFormWindowState
    Maximized = 2
    Minimized = 1
    Normal = 0
End Enum

Public Enum LogicListViewViewMode
    Details = 1
    LargeIcon = 0
    List = 3
    SmallIcon = 2
    Tile = 4
End Enum

''' <summary>
''' Values equal the Windows Forms MouseButtons bits, not 0, 1, 2.
''' </summary>
Public Enum LogicMouseButtons
    Left = 1048576
    Middle = 4194304
    None = 0
    Right = 2097152
    XButton1 = 8388608
    XButton2 = 16777216
End Enum

Public Enum LogicMouseDownButtonType
    Left
    Right
End Enum

Public Enum LogicPictureBoxSizeMode
    Normal
    StretchImage
    AutoSize
    CenterImage
    Zoom
End Enum

Public Enum LogicProgressBarStyle
    Blocks
    Continuous
    Marquee
End Enum

Public Enum LogicRightToLeft
    No
    Yes
    Inherit
End Enum

Public Enum LogicSortOrder
    Ascending = 1
    Descending = 2
    None = 0
End Enum

''' <summary>
''' Numbers are not contiguous. Keep each value as given, since stepping through members by adding
''' one lands on undefined values.
''' </summary>
Public Enum CellStyleType
    Text = 0
    Alignment = 2

    BackColor = 6
    ForeColor = 7
    FontName = 11
    FontSize = 12
    FontBold = 13
    FontItalic = 14
    FontUnderline = 15
    FontStrikethru = 16
    FontWidth = 17
    WordWrap = 25
    TextDirection = 26
End Enum

Public Enum GridAllowMergingEnum
    None
    Free
    RestrictRows
    RestrictCols
    RestrictAll
    FixedOnly
    Spill
    Nodes
    Custom
End Enum

Public Enum ColPivotArea
    FilterArea
    ColumnArea
    RowArea
    ValueArea
End Enum

Public Enum ColPivotAggregate
    Sum
    Count
End Enum

''' <summary>
''' An unset field of this type holds 0, which is NotSet, not None.
''' </summary>
Public Enum GridBorderStyle
    DashDot = 4
    DashDotDot = 5
    Dashed = 2
    Dotted = 3
    None = 1
    NotSet = 0
    Solid = 6
    Standard = 7
End Enum


Public Enum GridBorderWeight
    ExtraExtraThick = 6
    ExtraThick = 5
    ExtraThin = 1
    Medium = 3
    Thick = 4
    Thin = 2
End Enum

''' <summary>
''' Default is 0, so an unset field reads as Default. Append new members to keep the numbers of
''' existing ones.
''' </summary>
Public Enum GridCellEditMode
    [Default]
    [String]
    [Numeric]
    [Date]
    [Boolean]
    DropDown
    Custom
    None
    DropDownEditable
End Enum

Public Enum GridCellEditDateFormat
    ddmmyyyy
    mmddyyyy
    yyyymmdd
    mmyyyy
End Enum

Public Enum GridCellTextDirectionEnum
    Normal
    Up
    Down
End Enum

Public Enum GridColumnType
    [String]
    [Numeric]
    [Date]
    [Boolean]
End Enum

''' <summary>
''' Values are not in declaration order, and a field left unset is vbNone.
''' </summary>
Public Enum enumBoundControlValueType
    vbBoolean = 9
    vbDate = 7
    vbDecimal = 6
    vbDouble = 5
    vbInteger = 3
    vbNone = 0
    vbNull = 1
    vbShort = 2
    vbSingle = 4
    vbString = 8
End Enum

Public Enum enumFormShowMode
    DoNotShow
    AutoShow
    AutoShowDialog
End Enum


Public Enum ImageLayout
    Center = 2
    None = 0
    Stretch = 3
    Tile = 1
    Zoom = 4
End Enum


Public Enum UnitConversionType
    PixelsToTwips = 0
    TwipsToPixels = 1
End Enum

Public Enum LogicCharacterCasing
    Lower = 2
    Normal = 0
    Upper = 1
End Enum

Public Enum LogicControlTextDisplayStyle
    Normal
    HTML
End Enum

Public Enum LogicDockStyle
    None = 0
    Top = 1
    Bottom = 2
    Left = 3
    Right = 4
    Fill = 5
End Enum


Public Enum BaseApplicationType
    [Default]
    LeSalesOffline
    MobileApp
End Enum

''' <summary>
''' Names and numbers of the Visual Basic MsgBoxStyle.
''' </summary>
<Flags()>
Public Enum LogicMsgBoxStyle
    ApplicationModal = 0
    DefaultButton1 = 0
    OkOnly = 0
    OkCancel = 1
    AbortRetryIgnore = 2
    YesNoCancel = 3
    YesNo = 4
    RetryCancel = 5
    Critical = 16
    Question = 32
    Exclamation = 48
    Information = 64
    DefaultButton2 = 256
    DefaultButton3 = 512
    SystemModal = 4096
    MsgBoxHelp = 16384
    MsgBoxSetForeground = 65536
    MsgBoxRight = 524288
    MsgBoxRtlReading = 1048576
End Enum

''' <summary>
''' Names and numbers of the Visual Basic MsgBoxResult.
''' </summary>
Public Enum LogicMsgBoxResult
    Ok = 1
    Cancel = 2
    Abort = 3
    Retry = 4
    Ignore = 5
    Yes = 6
    No = 7
End Enum

''' <summary>
''' Names and numbers of the Windows Forms DialogResult.
''' </summary>
Public Enum LogicDialogResult
    None = 0
    OK = 1
    Cancel = 2
    Abort = 3
    Retry = 4
    Ignore = 5
    Yes = 6
    No = 7
End Enum

Public Enum LogicCursors
    [Default]
End Enum

''' <summary>
''' Numbers of the Windows Forms Keys modifiers.
''' </summary>
<Flags()>
Public Enum WinKeys
    None = 0
    Shift = 65536
    Control = 131072
    Alt = 262144
End Enum
