''' <summary>
''' Declares a script-generator contract, plus enums for the SQL Server or Access output format and
''' for table, index and data update modes. Implementers report their name, columns and description,
''' and look up fields, tables, indexes and default values by name or position. They build create
''' and drop scripts in either format, and are handed objects through AddLog, AddErrorHandler and
''' AddProgressHandler.
''' </summary>
Friend Interface IScriptGenerator

    Function GetName() As String
    Function GetColumnNames() As String()
    Function GetDescription() As String
    Function BuildCreateScript(ByVal tableDmlUpdateMode As Boolean, ByVal ScriptOutputFormat As FormItem) As String
    Function BuildDropScript(ByVal tableDmlUpdateMode As Boolean, ByVal ScriptOutputFormat As FormItem) As String
    Function GetSqlScript() As String

    Function GetAccessScript() As String
    Function QuoteIdentifier(ByVal args As String) As String
    Function GetTableName(ByVal args As String) As String
    Function GetIndexName(ByVal args As String) As String
    Function GetFieldName(ByVal args As String) As String
    Function GetDefaultValue(ByVal args As String) As String
    Function GetFieldNameAt(ByVal args As Integer) As String
    Function Exists(ByVal args As String) As Boolean

    Function GetCount() As Integer

    Sub AddLog(ByVal loggingToSendTo As ScheduleEntity)
    Sub AddErrorHandler(ByVal errorHandlerToSendTo As WorkflowScheduleEvent)
    Sub AddProgressHandler(ByVal progressHandlerToSend As AccessRules)
    Function IsValid() As Boolean
    Function FindItem(ByVal DbPersist As String) As FormItem
End Interface

Namespace DataManager

''' <summary>
''' The values are explicit, so stored integers map to a fixed member: 0 is SqlServer and 1 is
''' Access.
''' </summary>
Public Enum scriptOutputFormatEnum
    SqlServer = 0
    Access = 1
End Enum

Public Enum tableUpdateModeEnum
    NoAction = 0
    Create = 1
    Alter = 2
    Drop = 3
End Enum

Public Enum indexUpdateModeEnum
    NoAction = 0
    Create = 1
    Modify = 2
    Drop = 3
    rename = 4
End Enum

''' <summary>
''' The numbers differ from the table and index enums (2 is Delete here but Alter or Modify there),
''' so casting values between these enums changes meaning.
''' </summary>
Public Enum dataUpdateModeEnum
    NoAction = 0
    Create = 1
    Delete = 2
    Modify = 3
End Enum

End Namespace
