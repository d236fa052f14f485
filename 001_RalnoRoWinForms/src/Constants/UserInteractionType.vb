Namespace Constants
''' <summary>
''' What prompted a Main_RefreshControlPermissions call. Callers name the interactions in many
''' ways; each name is an alias of one of the groups below.
''' </summary>
Public Enum UserInteractionType
#Region "None: no particular interaction"
    ''' <summary>
    ''' None = 0 is also the value of any UserInteractionType variable or field that was never
    ''' assigned, so a call that never sets the interaction arrives here; every alias in this group
    ''' equals 0.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Each alias is declared by naming its group's base member rather than repeating the number,
    ''' so changing a base value moves its whole group. At run time an alias cannot be told from its
    ''' base member: = and Select Case treat them as one case.
    ''' </summary>
    Naught = None
    Undefined = None
    Unknown = None
    NotSet = None
    NotSpecified = None
    Unspecified = None
    NoInteraction = None
    NoSpecifiedGrid = None
    Other = None
    Others = None
    General = None
    ''' <summary>
    ''' Default, like Select, ReadOnly and True below, is a Visual Basic keyword, so it needs
    ''' brackets here; after a qualifier such as UserInteractionType.Default the brackets are not
    ''' needed.
    ''' </summary>
    [Default] = None
    Any = None
    AnyInteraction = None
    AllControls = None
    Everyone = None
    Heuristic = None
    MiscellaneousEvent = None
#End Region
#Region "Refresh: the screen is (re)loaded or refreshed"
    ''' <summary>
    ''' Refresh = 1, and its aliases compare equal to it: UserInteractionType.Load =
    ''' UserInteractionType.Refresh is True, and CInt(UserInteractionType.Load) gives 1.
    ''' </summary>
    Refresh = 1
    Refreshing = Refresh
    Refreshing_Screen = Refresh
    RefreshScreen = Refresh
    Screen_Refresh = Refresh
    ScreenRefresh = Refresh
    FullScreenRefresh = Refresh
    FormRefresh = Refresh
    ControlRefresh = Refresh
    UserRefresh = Refresh
    DataRefresh = Refresh
    ProcessRefresh = Refresh
    AsyncRefresh = Refresh
    BeforeRefresh = Refresh
    Main_Refresh = Refresh
    forceRefresh = Refresh
    RefreshControlPermissions = Refresh
    RefreshStates = Refresh
    ApplySecurity = Refresh
    Screen = Refresh
    ScreenShow = Refresh
    Show = Refresh
    Display = Refresh
    DisplayOnly = Refresh
    View = Refresh
    Form = Refresh
    Load = Refresh
    Loading = Refresh
    AfterDataLoad = Refresh
    ScreenLoad = Refresh
    ''' <summary>
    ''' Because several names share one value, turning a value back into text with ToString or a log
    ''' line gives one of the group's names, not necessarily the one the caller wrote. Code that
    ''' matches interactions should compare values, not names.
    ''' </summary>
    Retrieval = Refresh
    Query = Refresh
    ReBinding = Refresh
    DataBinding = Refresh
    Initial = Refresh
    Initialise = Refresh
    Initialised = Refresh
    Initialising = Refresh
    Initialize = Refresh
    Initializing = Refresh
    Init = Refresh
    Main_Initialise = Refresh
    Startup = Refresh
    Opening = Refresh
    State = Refresh
    State_Change = Refresh
    StateChanged = Refresh
    System = Refresh
    Server = Refresh
    Client = Refresh
#End Region
#Region "ControlChanged: the user changed a control's value"
    ''' <summary>
    ''' ControlChanged = 2 is the largest group. Names such as Enabled, ReadOnly and True also stand
    ''' only for 2 here, with no other meaning.
    ''' </summary>
    ControlChanged = 2
    ControlChange = ControlChanged
    ControlChange_User = ControlChanged
    ControlValueChanged = ControlChanged
    ControlValueChange = ControlChanged
    ControlText = ControlChanged
    ControlUpdate = ControlChanged
    ChangedValueOfAComponent = ControlChanged
    FieldChanged = ControlChanged
    DefaultTrigger = ControlChanged
    FieldValueChanged = ControlChanged
    ValueChanged = ControlChanged
    ValueChange = ControlChanged
    ValueChangedByDataBindingInitiated = ControlChanged
    TextChanged = ControlChanged
    TextChange = ControlChanged
    Change = ControlChanged
    Changed = ControlChanged
    Changing = ControlChanged
    Data = ControlChanged
    DataChanged = ControlChanged
    DataChange = ControlChanged
    DataEntry = ControlChanged
    DataItemChanged = ControlChanged
    CValue = ControlChanged
    CalculatedValue = ControlChanged
    Editing = ControlChanged
    Edit = ControlChanged
    Editor = ControlChanged
    EditScreen = ControlChanged
    Dirty = ControlChanged
    UserIsEditing = ControlChanged
    SystemIsEditing = ControlChanged
    UserModification = ControlChanged
    Typing = ControlChanged
    Key = ControlChanged
    KeyPress = ControlChanged
    Keyboard = ControlChanged
    Enter = ControlChanged
    Leave = ControlChanged
    Leaving = ControlChanged
    GotFocus = ControlChanged
    MouseHover = ControlChanged
    ComboBoxSelection = ControlChanged
    ComboSelection = ControlChanged
    SelectedValueChanged = ControlChanged
    DropDown = ControlChanged
    [Select] = ControlChanged
    IsNotSelected = ControlChanged
    SelectTab = ControlChanged
    TabNavigation = ControlChanged
    Navigation = ControlChanged
    User = ControlChanged
    UserInput = ControlChanged
    UserInterface = ControlChanged
    UserAction = ControlChanged
    UserIsInteracting = ControlChanged
    userEvent = ControlChanged
    Control = ControlChanged
    Programmatic = ControlChanged
    ProgrammaticUpdate = ControlChanged
    TriggeredByInternalControlChange = ControlChanged
    DependencyAction = ControlChanged
    DependencyRelated = ControlChanged
    ExternalEvent = ControlChanged
    FormsLogic = ControlChanged
    BinderOperation = ControlChanged
    DataBinderScreen = ControlChanged
    DataAction = ControlChanged
    SubScreenUpdate = ControlChanged
    Manual = ControlChanged
    Normal = ControlChanged
    Full = ControlChanged
    Enabled = ControlChanged
    [ReadOnly] = ControlChanged
    [True] = ControlChanged
    Block = ControlChanged
    ActionInProgress = ControlChanged
#End Region
#Region "Click: a button was clicked (Save, Cancel and the reload after them: TaxReturnFile's Mixed lifts or applies every lock)"
    ''' <summary>
    ''' Click = 3. Save, Cancel and Mixed are the same value, so a handler cannot tell a save from a
    ''' cancel by this argument alone.
    ''' </summary>
    Click = 3
    Mixed = Click
    ButtonClick = Click
    Clicking = Click
    UserClick = Click
    PerformAction = Click
    CancelButton_Click = Click
    CancelButtonPress = Click
    Cancel = Click
    ControlCancelled = Click
    Save = Click
    DataSaved = Click
    Button_Main_Select = Click
    ModalClick = Click
#End Region
#Region "Grid: a grid changed"
    ''' <summary>
    ''' Grid = 4; its aliases are interchangeable with it in comparisons.
    ''' </summary>
    Grid = 4
    GridChanged = Grid
    GridChange = Grid
    GridEdit = Grid
    GridInput = Grid
    GridKeyDown = Grid
    IsGrid = Grid
    OnRowChanged = Grid
    NewOrEditedInputFromAGrid = Grid
    SingleRecord = Grid
#End Region
#Region "Modal: the screen entered or left modal (dirty) mode"
    ''' <summary>
    ''' Modal = 5; ModalClick, above, belongs to Click (3), not to this group, so comparing it with
    ''' Modal gives False.
    ''' </summary>
    Modal = 5
    ModalControl = Modal
    ParentModalDependencies = Modal
#End Region
#Region "ComboBox: a combo box's choice changed (Dependents, Non-US Unemployment Benefit and Household, as DataLoad, keep their combos open for it, unlike a typed change)"
    ''' <summary>
    ''' ComboBox = 6 is the highest value. A new group needs an unused number, 7 or more; reusing 0
    ''' to 6 would merge it into an existing group.
    ''' </summary>
    ComboBox = 6
    DataLoad = ComboBox
#End Region
End Enum
End Namespace
