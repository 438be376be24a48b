' A delete check for a user group record that fails when some of the editing user's business units
' have no group privileges assigned. CanDelete walks the units and collects the source tags of the
' unassigned ones into _missingUnits. GetDeleteMessage then reads that field, so the message only
' reflects the most recent CanDelete call on the same instance.
Imports System.Data.OleDb

Friend NotInheritable Class BusinessUnitGroupRule
    Inherits SqlEntityBase

    Private _missingUnits As String

    Public Sub New(ByVal record As DataNode)
        MyBase.New(record)
        Values = New ArrayList()
        Values.Add("GroupPrivileges")
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return "Group privileges must be assigned for the following business units: " & _missingUnits
    End Function

    Public Overrides Function CanDelete(ByVal record As DataNode, ByVal messages As ItemCollection, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean
        Dim result As Boolean = True
        ' Cleared on every call so that tags from an earlier check do not leak into this message.
        _missingUnits = ""
        ' A group that disallows business units passes at once, without any unit being inspected.
        If record.GetStringOrEmpty(DataNode.QualifyVirtual("sec_user_group", "allow_business_units")) = "N" Then
            result = True
        ElseIf record.HasValue(EntityList.QualifyListName("EditingUserBusinessUnits")) Then
            For Each unit As DataFieldBase In CType(record.GetItemValue(EntityList.QualifyListName("EditingUserBusinessUnits")), EntityList)
                ' The per-unit list name is the qualified list name with the unit's numeric id
                ' appended, for example the qualified name followed by "7" for unit 7.
                Dim key As String = EntityList.QualifyListName("UserBusinessUnitGroups") & unit.GetRecord().GetBusUnitId().ToString()
                Dim assigned As Boolean
                If record.HasValue(key) Then
                    Dim groups As EntityList = CType(record.GetItemValue(key), EntityList)
                    assigned = groups.Count > 0
                Else
                    assigned = False
                End If
                If Not assigned Then
                    result = False
                End If
                ' Unassigned tags are joined by a comma without spaces, giving "A,B" for two
                ' missing units.
                If Not assigned And _missingUnits.Length = 0 Then
                    _missingUnits = unit.GetRecord().GetSourceTag()
                ElseIf Not assigned Then
                    _missingUnits = _missingUnits & "," & unit.GetRecord().GetSourceTag()
                End If
            Next
        End If
        ' A message entry is added only when at least one unit lacks groups.
        If Not result Then
            AddEntry(messages)
        End If
        Return result
    End Function

End Class
