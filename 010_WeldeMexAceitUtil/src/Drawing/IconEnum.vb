' Names the built-in icons requested through GetIcon. Members have no explicit values, so each
' takes its position counting from zero: ABC is 0, AceitFile is 1, and so on.
Namespace Drawing
  ''' <summary>
  ''' Internal icon references used with GetIcon()
  ''' </summary>
  Public Enum IconEnum
    ''' <summary>
    ''' Adding, removing or reordering members shifts every later value and changes any stored icon
    ''' number.
    ''' </summary>
    ABC
    AceitFile
    Alphabetize
    Automatic
    Categorize
    Bold
    BlackCheck
    BlueCheck
    CheckAll
    CheckBox
    CheckNone
    Clock
    Close
    Colors
    Copy
    Cut
    Delete
    Document
    Dollar
    Down
    DropArrow
    Edit
    EditOverlay
    ''' <summary>
    ''' Brackets escape member names that are Visual Basic keywords, here Error, Function, Loop and
    ''' Select.
    ''' </summary>
    [Error]
    Exclamation
    Favorite
    FavoriteOverlay
    Find
    Folder
    FontGrow
    FontShrink
    [Function]
    GrayLed
    GreenCheck
    GroupChecked
    Hand
    Help
    Information
    Italic
    Key
    LightningOverlay
    Left
    Lock
    LockOverlay
    [Loop]
    Magnifier
    Mail
    ManageOverlay
    No
    Open
    OpenFolder
    Options
    Paragraph
    ParentFolder
    Paste
    Percent
    Pin
    PlainText
    Plug
    Print
    Properties
    Question
    RedCheck
    Redo
    Rename
    Reset
    ReverseAlphabetize
    RichText
    Right
    Save
    SaveAs
    SaveOverlay
    [Select]
    SelectOverlay
    SettingsOverlay
    SparkleOverlay
    SpellCheck
    Sum
    Table
    TriangleExclamation
    Unlock
    Underline
    Undo
    Up
    Update
    UpdateOverlay
    User
    Users
    Warning
    Zip
    ZoomIn
    ZoomOut
  End Enum
End Namespace
