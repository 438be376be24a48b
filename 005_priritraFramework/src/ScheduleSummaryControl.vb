''' <summary>
''' Renders a hidden input holding the keys of the entity's ContractSchedules list as a
''' comma-separated string; for example, keys 4, 7 and 9 give the value "4,7,9" in an input whose id
''' and name are sched_type_id_list. ApplyStyle and RenderEditor both add this literal, built afresh
''' on each call, and LoadPostedValue does nothing, so posted values are never read back by this
''' control. An empty list yields an empty value.
''' </summary>
Friend Class ScheduleSummaryControl
    Inherits EditField

    Public HasSummary As Boolean = True

    Public Sub New(ByVal p_entity As DataNode, ByVal p_session As SessionContext, ByVal p_browserpage As ScreenBase)
        MyBase.New("", EntityList.QualifyListName("ContractSchedules") & "Summary", p_entity, True, p_session, p_browserpage)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)

    End Sub

    Public Overrides Sub ApplyStyle(ByVal a_table As System.Web.UI.WebControls.WebControl)
        a_table.Controls.Add(GetCohortDataXml())
    End Sub

    Protected Overrides Sub RenderEditor(ByVal a_table As System.Web.UI.WebControls.WebControl)
        a_table.Controls.Add(GetCohortDataXml())
    End Sub

    Private Function GetCohortDataXml() As System.Web.UI.WebControls.Literal

        Dim p_oLiteral As New System.Web.UI.WebControls.Literal
        p_oLiteral.Text = GetScheduleIdList("type_id_list", GetScheduleList())
        Return p_oLiteral

    End Function

    Private Function GetScheduleList() As String

        Dim p_oSchedules As EntityList
        Dim p_sReturn As String
        Dim p_oSchedule As DataFieldBase
        Dim p_sDelimiter As String

        p_oSchedules = Entity.GetItemValue(EntityList.QualifyListName("ContractSchedules"))

        p_sReturn = ""
        p_sDelimiter = ""

        For Each p_oSchedule In p_oSchedules
            p_sReturn = p_sReturn & p_sDelimiter & p_oSchedule.GetKeyValue()
            p_sDelimiter = ","
        Next

        Return p_sReturn

    End Function

    Private Function GetScheduleIdList(ByVal p_Id As String, ByVal p_sValue As String) As String
        Dim s As String
        s = "<INPUT type=hidden id=sched_" & p_Id & " value=""" + p_sValue + """ name=sched_" & p_Id & ">"
        Return s
    End Function

End Class
