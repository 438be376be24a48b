' Represents one wf_process row as a data node. A new process starts with status N, and both its
' processing date and its start time are set to the current time; a loaded process takes its
' values from the reader. Both constructors flag the ProcessEvents list. OnFlagProcessed answers
' that flag by loading the process's scheduled events and storing them, and GetProcessEvent reads
' them back.
#Region "Process Class"

Friend NotInheritable Class ProcessEntity

    Inherits DataNode

    Public Sub New(ByVal a As DbConnectionSettings)

        MyBase.New(a)
        MyBase.State = RecordState.NewRecord
        ' Status N falls through to the empty description in GetSourceTag; only P and C produce
        ' text.
        MyBase.SetValue("process_status", "N")
        MyBase.AddChild(New DateTimeValue(DataNode.QualifyWithHash("wf_process", "processing_date"), Now))
        MyBase.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_process", "process_start_time"), Now))
        MyBase.FlagName(EntityList.QualifyListName("ProcessEvents"))
    End Sub

    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As System.Data.IDataReader)

        MyBase.New(a)
        MyBase.State = RecordState.Existing
        MyBase.LoadFromReader(b)
        MyBase.FlagName(EntityList.QualifyListName("ProcessEvents"))
    End Sub

    Public Overrides Function GetKind() As String
        Return "Process"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "wf_process"
    End Function

    Public Overrides Function GetSourceTag() As String
        ' Example: status C with a start of 09:00 and an end of 09:05 gives "Process started 09:00
        ' and completed 09:05", with each time formatted by GetDecodedString.
        Select Case MyBase.GetText("process_status")
            Case "P"
                Return "Process running since " & MyBase.GetDecodedString("process_start_time")
            Case "C"
                Return "Process started " & MyBase.GetDecodedString("process_start_time") & " and completed " & _
                       MyBase.GetDecodedString("process_end_time")
            Case Else
                Return ""
        End Select
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim a(0) As String
        a(0) = "process_id"
        Return a
    End Function

    Public Overrides Function GetPathSegments() As String()
        Dim a() As String = {}
        Return a
    End Function

    Public Overrides Sub OnFlagProcessed(ByVal a As String)

        If a = EntityList.QualifyListName("ProcessEvents") Then
            Dim b As ScheduleEventQuery
            ' The query is filtered on this record's own process_id, so the stored list holds only
            ' this process's events.
            b = New ScheduleEventQuery(MyBase.Owner, EntityList.QualifyListName("ProcessEvents"), CInt(MyBase.GetRawValue("process_id")), ScheduleEventQuery.FilterField.ProcessId)
            b.Load()
            MyBase.SetItemValue(EntityList.QualifyListName("ProcessEvents"), b)
        End If
    End Sub

    Public Overrides Sub OnInitialized()
        MyBase.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("wf_process", "process_id")))
    End Sub

    Public Overrides Function MapFieldType(ByVal a As String) As String
        ' Only the start time gets the timestamp type; every other name returns an empty string.
        If a = DataNode.QualifyWithHash("wf_process", "process_start_time") Then
            Return "DMPropertyTimestamp"
        Else
            Return ""
        End If
    End Function

    Public Overrides Sub OnItemAdded()
        MyBase.RegisterDefinition(New ProcessStatusColumn())
        MyBase.RegisterDefinition(New ValueDisplayField(DataNode.QualifyWithHash("wf_process", "process_start_time")))
        MyBase.RegisterDefinition(New ValueDisplayField(DataNode.QualifyWithHash("wf_process", "process_end_time")))
    End Sub

    Public Function GetProcessEvent() As ScheduleEventQuery
        ' Returns the ScheduleEventQuery that OnFlagProcessed stored under the same qualified
        ' name; the cast relies on that value having been stored there.
        Return CType(Me.GetItemValue(EntityList.QualifyListName("ProcessEvents")), ScheduleEventQuery)
    End Function

End Class

#End Region
