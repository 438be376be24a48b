''' <summary>
''' Holds one or two WorkflowScheduleEvent references supplied at construction. With the
''' one-argument constructor, the secondary reference stays Nothing.
''' </summary>
Friend NotInheritable Class RoleLinkField
    Inherits RoleLinkFieldBase

    Protected _primaryEntity As WorkflowScheduleEvent
    Protected _secondaryEntity As WorkflowScheduleEvent

    Public Sub New(ByVal primaryEntity As WorkflowScheduleEvent)
        _primaryEntity = primaryEntity
    End Sub

    Public Sub New(ByVal primaryEntity As WorkflowScheduleEvent, ByVal secondaryEntity As WorkflowScheduleEvent)
        _primaryEntity = primaryEntity
        _secondaryEntity = secondaryEntity
    End Sub

    Public Sub Reset()
    End Sub

End Class

''' <summary>
''' Base of RoleLinkField, which is used nowhere; it adds nothing.
''' </summary>
Friend Class RoleLinkFieldBase
End Class
