''' <summary>
''' Read-only record type for rows of the vw_APP_audit view, keyed on audit_id. Both constructors
''' mark the record read-only, and the reader overload then fills it from the reader's current row.
''' </summary>
Friend NotInheritable Class AuditTrail
    Inherits DataNode

#Region " Class Properties - Synthesised "

    Public Overrides Function GetKind() As String
        Return "Audit Trail"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "vw_APP_audit"
    End Function

    Public Overrides Function GetSourceTag() As String
        ' Joins the audit time, type and user name with single spaces. CDate throws if audit_time
        ' is null.
        Return CDate(GetRawValue("audit_time")).ToString & " " & GetText("audit_type") & " " & GetText("user_name")
    End Function

    Public Overrides Function GetPathParts() As String()
        Dim mystring As String() = {"audit_id"}
        Return mystring
    End Function

#End Region

#Region " Methods "

    Public Sub New(ByVal DMD As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(DMD)
        State = RecordState.[ReadOnly]
        ' The state is set before loading.
        LoadFromReader(dr)
    End Sub

    Public Sub New(ByVal DMD As DbConnectionSettings)
        MyBase.New(DMD)
        State = RecordState.[ReadOnly]
    End Sub

    Public Overrides Sub OnFlagProcessed(ByVal flag As String)

    End Sub

    Public Overrides Function GetPathSegments() As String()
        Dim mystring As String() = {"audit_id"}
        Return mystring
    End Function

#End Region

End Class
