' Enumerations of the framework, and the nested enumerations of its Partial classes. Where callers
' use several names for one state, the extra names are aliases that share the value.

''' <summary>
''' Comparison of QueryBuilder, ConditionalRelation and RecordValidationRule. Contains is written as
''' CONTAINS(field, value); the others go through QueryBuilder.GetOperatorSymbol.
''' </summary>
Friend Enum CompareOperator
    [Equals] = 0
    NotEqualTo = 1
    GreaterThan = 2
    GreaterThanOrEqualTo = 3
    LessThan = 4
    LessThanOrEqualTo = 5
    LikeString = 6
    Contains = 7
    Equal = [Equals]
    None = [Equals]
    NotEqual = NotEqualTo
    GreaterThanOrEqual = GreaterThanOrEqualTo
    LessThanOrEqual = LessThanOrEqualTo
    [Like] = LikeString
End Enum

''' <summary>
''' State of a DataNode. DataPersister writes insert, update or delete by it. Records built without a
''' reader start as insert and records read from the database as update; BeginEdit marks a record
''' for deletion (Editing) and EndEdit restores the state it had.
''' </summary>
Friend Enum RecordState
    Ready = 0
    insert = 1
    update = 2
    delete = 3
    [ReadOnly] = 4
    ''' <summary>A screen-only record: DataPersister validates it and writes nothing.</summary>
    Unchanged = 5
    NewRecord = insert
    Created = insert
    Added = insert
    AddRecord = insert
    Inserted = insert
    [New] = insert
    Bof = insert
    EMPTY_TABLE = insert
    There_Is_No_Default_View = insert
    Collection = insert
    dsUnknown = insert
    Edit = insert
    criteria = insert
    Blank = insert
    Page = insert
    Loaded = update
    Existing = update
    Modified = update
    NoChanges = update
    Reader = update
    ReadRecord = update
    Read = update
    FromDataReader = update
    DataBase = update
    DATA_UPDATE = update
    DataRow = update
    One_Common_View = update
    dsUnchanged = update
    view = update
    EffectiveDated = update
    Deleted = delete
    Removed = delete
    Editing = delete
    ReadonlyDefinition = [ReadOnly]
    Detached = Ready
    Close = Ready
End Enum

''' <summary>
''' Sort order of the EntityList constructors and QueryBuilder.AddOrderBy. Every list sorts ascending
''' unless it asks for Descending.
''' </summary>
Friend Enum LoadMode
    Ascending = 0
    Descending = 1
    Standard = Ascending
    Immediate = Ascending
    [Default] = Ascending
    None = Ascending
    Normal = Ascending
    Deferred = Ascending
    Views = Ascending
    All = Ascending
    Filtered = Ascending
    Yes = Ascending
    getBookmark = Ascending
End Enum

''' <summary>
''' Column kind of PicklistControl.AddColumn: tctAction is the record's caption, tctCommand the action
''' links, tctString a field's display text, tctIdString its stored text, tctLink a field link.
''' </summary>
Friend Enum FieldKind2
    tctAction = 0
    tctCommand = 1
    tctString = 2
    tctIdString = 3
    tctLink = 4
    Custom = tctAction
    Title = tctAction
    Description = tctAction
    SelectLink = tctAction
    Link = tctAction
    Label = tctAction
    Hidden = tctAction
    UserEdit = tctCommand
    Action = tctCommand
    Button = tctCommand
    Edit = tctCommand
    SelectColumn = tctCommand
    Image = tctCommand
    Text = tctString
    [Boolean] = tctString
    Standard = tctString
    Virtual = tctString
    TextBox = tctString
    Plain = tctString
    Lookup = tctString
    DbCombo = tctString
    Id = tctString
    Data = tctString
    FormatLink = tctLink
End Enum

''' <summary>
''' Operator of ColumnFilter.
''' </summary>
Friend Enum FieldKind
    EqualTo = 0
    Present = 1
    Missing = 2
    NotEqualTo = 3
    [Equals] = EqualTo
    Equal = EqualTo
    Column = EqualTo
    Foreign_Key = Missing
End Enum

Friend Enum ScreenMode
    CreateNew = 0
    Edit = 1
    DisplayOnly = 2
End Enum

''' <summary>
''' Context of a QueryParameters message, as EditScreen shows it. The value 0 (List) is DataPersister's
''' database error, which UserLicenceScreen shows as details not saved; 1 (Message) is the validation
''' message built with CType(1, MessageKind).
''' </summary>
Friend Enum MessageKind
    List = 0
    Message = 1
    NewLine = 2
    RecordSaved = 3
    [Error] = Message
    DatabaseError = List
    Validation = List
    ValidationError = Message
    Fail = Message
    Create = NewLine
    Edit = NewLine
    Success = RecordSaved
    NotFound = RecordSaved
End Enum

''' <summary>
''' Filter of a QueryParameters message: None belongs to the field named by its Label, Active to the
''' whole screen (ItemCollection.FilterActive).
''' </summary>
Friend Enum ColumnType
    None = 0
    Active = 1
    Inactive = None
    Validation = None
    Standard = Active
    Text = Active
End Enum

''' <summary>
''' Data type of a ColumnDefinition. The type names are the SQL types DMDDAdapter writes.
''' </summary>
Friend Enum ColumnType2
    typeInt = 0
    typeAutoincrement = 1
    typeChar = 2
    typeVarchar = 3
    typeVarbinary = 4
    typeDateTime = 5
    typeTimestamp = 6
    typeText = 7
    typeImage = 8
    typeDoublePrecision = 9
    [Integer] = typeInt
    Identity = typeAutoincrement
    [Char] = typeChar
    VarChar = typeVarchar
    str = typeVarchar
    VarBinary = typeVarbinary
    binary = typeVarbinary
    DateTime = typeDateTime
    [Date] = typeDateTime
    Text = typeText
    File = typeImage
    [Decimal] = typeDoublePrecision
End Enum

''' <summary>
''' Source of a QueryParameters message.
''' </summary>
Friend Enum ColumnInfo
    None = 0
    ConnectionFailed = 1
    TransactionFailed = 2
    Save = 3
    CommitFailed = 4
    RollbackFailed = 5
    StatementFailed = 6
End Enum

''' <summary>
''' Update state of a ColumnDefinition.
''' </summary>
Friend Enum ColumnKind
    Unchanged = 0
    Added = 1
    Dropped = 2
    Modified = 3
    Renamed = 4
    ModifyDefault = 5
    Add = Added
    Drop = Dropped
    Modify = Modified
End Enum

''' <summary>
''' Recipient of a reminder mail and trigger of WorkflowScheduleEvent.SendReminder. Contact and User
''' are the secondary role's kinds, so their mails go to the secondary role without acknowledgement.
''' </summary>
Friend Enum FormItem
    None = 0
    Remind = 1
    Escalation = 2
    OtherParty = 3
    Contact = 4
    User = 5
    Failed = 6
    Text = 7
    Reminder = Remind
    ExpirationNotice = OtherParty
    Expiration = Contact
    EscalateDone = Contact
    ReminderDue = User
    RemindDone = User
End Enum

''' <summary>
''' First constructor argument of PicklistControl. Every list built on it is an edit list.
''' </summary>
Friend Enum ContainerKind
    emEdit = 0
    All = emEdit
    css = emEdit
    Table = emEdit
    Print = emEdit
    Search = emEdit
    None = emEdit
    List = emEdit
    TextType = emEdit
    Read = emEdit
End Enum

''' <summary>
''' Command type of a DatabaseUpdate. Data commands insert rows on CREATE and delete them on DROP.
''' </summary>
Friend Enum UpdateAction
    CREATE = 0
    DROP = 1
    MODIFY = 2
    RENAME = 3
    Add = CREATE
    insertrows = CREATE
    deleterows = DROP
End Enum

''' <summary>
''' Object type of a DatabaseUpdate.
''' </summary>
Friend Enum NodeKind
    TABLE = 0
    COLUMN = 1
    PRIMARYKEY = 2
    INDEX = 3
    DATA = 4
    SQL = 5
End Enum

''' <summary>
''' Menu item kind. The value is app_menu_item.action_type_id; 1 is the standard navigation item.
''' </summary>
Friend Enum MenuItemKind
    invalid = 0
    basicEdit = 1
    subMenu = 2
    returnToPrevious = 3
End Enum

Friend Enum DateTimePart
    Year = 0
    Month = 1
    Day = 2
    Hour = 3
    Minute = 4
    Second = 5
End Enum

''' <summary>
''' Lock type filter of LockCollection: FieldLock loads lock_type "F" (function locks), DateLock
''' lock_type "D" (record locks).
''' </summary>
Friend Enum LockMode
    FieldLock = 0
    DateLock = 1
    ListReportFilter = FieldLock
    Record = DateLock
End Enum

Partial Class AuditLogger
    ''' <summary>
    ''' Stored as audit_type_id.
    ''' </summary>
    Public Enum AuditAction
        Uea = 1
        Uec = 2
        Ued = 3
        Open_EditScreen = 4
        Login = 5
    End Enum
End Class

Partial Class ConfigurableSetting
    ''' <summary>
    ''' SettingsEditor edits a BOOLEAN setting in a text box, which is the Numeric kind.
    ''' </summary>
    Public Enum SettingKind
        Simple = 0
        List = 1
        Numeric = 2
        [BOOLEAN] = Numeric
    End Enum
End Class

Partial Class ContractDetailReport
    Public Enum ReportKind
        CustomField = 0
        NextEvent = 1
    End Enum
End Class

Partial Class EventListingScreen
    Public Enum DisplayMode
        Normal = 0
    End Enum
End Class

Partial Class MenuButton
    Public Enum standardButtonType
        button = 0
        topLevelMenu = 1
        submenu = 2
    End Enum
End Class

Partial Class UserLicenceScreen
    Public Enum LicenceScreenMode
        Edit = 0
        View = 1
    End Enum
End Class

Partial Class ReturnToPreviousItem
    Public Enum ReturnButtonKind
        [Continue] = 0
        Button = 1
    End Enum
End Class

Partial Class WorkflowSchedule
    ''' <summary>
    ''' Schedules lists are keyed by sched_type_id, Events lists by sched_id.
    ''' </summary>
    Public Enum ScheduleMode
        Schedules = 0
        Events = 1
        Standard = Schedules
        sm_WorkTypes = Schedules
    End Enum

    Public Enum ScheduleOption
        [Default] = 0
        Open_OR_Snoozed = 1
    End Enum
End Class

Partial Class ScheduleEventQuery
    ''' <summary>
    ''' The field a ScheduleEventQuery filters on.
    ''' </summary>
    Public Enum FilterField
        EventId = 0
        ProcessId = 1
        ScheduleId = 2
    End Enum
End Class
