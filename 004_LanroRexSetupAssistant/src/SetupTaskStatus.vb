''' <summary>
''' Setup task states, where Unknown is zero and therefore the default value.
''' </summary>
Friend Enum SetupTaskStatus
    Unknown = 0
    Valid = 1
    Invalid = 2
    InvalidTerminal = 3
End Enum
