''' <summary>
''' Class representing the Event Type table
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class EventTypeRecord2
    Inherits DataNode

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EventTypeRecord2" /> class.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a As DbConnectionSettings)
        ' A record built without a reader starts in the Created state; the reader overload below
        ' marks it Loaded instead.
        MyBase.New(a)
        Me.State = RecordState.Created
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EventTypeRecord2" /> class.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a As DbConnectionSettings, ByVal b As IDataReader)
        MyBase.New(a)
        ' The state is set before the reader's values are loaded.
        Me.State = RecordState.Loaded
        Me.LoadFromReader(b)
    End Sub

    ''' <summary>
    ''' Tables the name syn.
    ''' </summary>
    Public Overrides Function GetKind() As String
        Return "Event Type"
    End Function

    ''' <summary>
    ''' The name of the db table to which this object relates.
    ''' </summary>
    Protected Overrides Function GetItemName() As String
        'its always the same for this derived class
        Return "wf_event_type"
    End Function

    ''' <summary>
    ''' Returns specific text synonym to represent the object in a textbox.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetSourceTag() As String
        Return Me.GetRawValue("event_type_title").ToString
    End Function

    ''' <summary>
    ''' Lists the names of all columns that are in the business key.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPathParts() As String()
        ' The business key is the single event_type_id column, in the same hash-qualified form
        ' that OnInitialized registers.
        Dim ls(0) As String
        ls(0) = DataNode.QualifyWithHash("wf_event_type", "event_type_id")
        Return ls
    End Function

    ''' <summary>
    ''' Lists the names of all database columns that are in the class public properties.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPathSegments() As String()
        ' No columns are listed for this type.
        Return New String() {}
    End Function

    ''' <summary>
    ''' Processing a flag has no effect for event types.
    ''' </summary>
    Public Overrides Sub OnFlagProcessed(ByVal id As String)


    End Sub

    Public Overrides Sub OnInitialized()
        ' Keys are allocated on the same qualified column that GetPathParts returns, so the two
        ' must stay in step.
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("wf_event_type", "event_type_id")))
    End Sub

    ''' <summary>
    ''' Returns object type synonym for message display
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetSourceName() As String
        Return Me.GetRawValue("event_type_descr").ToString
    End Function

    ''' <summary>
    ''' Returns a Boolean value if the given eventTypeId is one of the events that has import operation.
    ''' </summary>
    ''' <param name="eventTypeId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsKnownEventCode(ByVal eventTypeId As Integer) As Boolean
        ' The set is fixed in code: only ids 5, 6 and 8 return True, and any other value,
        ' including zero or negative, returns False.
        Return eventTypeId = 5 Or eventTypeId = 6 Or eventTypeId = 8

    End Function


End Class
