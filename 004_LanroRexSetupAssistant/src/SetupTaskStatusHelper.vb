''' <summary>
''' Status predicates used when combining task results. Each tests for exactly one value, so Invalid
''' matches none of the three.
''' </summary>
Module SetupTaskStatusHelper

    Public Function IsValid(ByVal status As SetupTaskStatus) As Boolean
        Return (status = SetupTaskStatus.Valid)
    End Function

    Public Function IsUnknown(ByVal status As SetupTaskStatus) As Boolean
        Return (status = SetupTaskStatus.Unknown)
    End Function

    Public Function IsTerminal(ByVal status As SetupTaskStatus) As Boolean
        Return (status = SetupTaskStatus.InvalidTerminal)
    End Function

End Module
