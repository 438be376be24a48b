' Holds two web-form pieces: a removal rule that rejects deleting a record whose sched_type_id is
' 1, and an edit field that shows one row of radio buttons per entry in Items, with one button per
' entry in Values. RenderEditor builds the editable table and a hidden safety field. ApplyStyle
' builds a read-only list of the current selections. LoadPostedValue later reads the posted radio
' groups and adds, updates or removes entries in Selections. Grouping is off until ConfigureGroups
' sets HasGroups and Groups; each group's collapsed flag is kept on its own record under
' CollapsedKey.
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

#Region "class StartDateDeleteRule"
Friend NotInheritable Class StartDateDeleteRule
    Inherits ValidationRuleBase

    Public Sub New(ByVal pNode As DataNode)
        MyBase.New(pNode)
    End Sub

    ''' <summary>
    ''' Reads sched_type_id from the node's raw value and blocks removal only when it equals 1. On a
    ''' block it records this rule as a violation in r before returning False, so the caller gets
    ''' both the result and the reason.
    ''' </summary>
    Public Overrides Function ValidateRemoval(ByVal pTc As DataNode, ByVal r As ItemCollection, ByVal cn As OleDbConnection, ByVal trans As OleDbTransaction) As Boolean
        ' users cannot delete a sched_type Start Date
        Dim result As Boolean
        Dim schedTypeId As Integer = CInt(pTc.GetRawValue("sched_type_id"))
        result = Not (schedTypeId = 1)

        If Not result Then
            AddViolation(r)
        End If

        Return result
    End Function

    Public Overrides Function GetRuleName() As String
        Return "You may not delete the start date"
    End Function
End Class
#End Region

#Region "class MultiValueRadioList"
Friend NotInheritable Class MultiValueRadioList
    Inherits EditField

    ''' <summary>
    ''' In Multi mode every row gets the picklistrow1 class. In SingleSelection mode the table gets
    ''' ValueKey when editable, or NotAllowedValueKey when read-only.
    ''' </summary>
    Public Enum DisplayMode
        SingleSelection = 0
        Multi = 1
    End Enum

    Public Mode As DisplayMode = DisplayMode.SingleSelection
    ''' <summary>
    ''' An item counts as chosen only while its key is present in Selections; that entry's record
    ''' holds the chosen value under ValueKey2.
    ''' </summary>
    Public Selections As EntityList
    Public Items As EntityList

    ''' <summary>
    ''' The "no choice" value: posting it removes the item's entry from Selections instead of
    ''' storing it.
    ''' </summary>
    Protected DefaultValue As String
    Protected ValueKey2 As String
    ''' <summary>
    ''' Values and Labels are parallel arrays, so Labels(i) is the caption for Values(i); ApplyStyle
    ''' depends on matching indexes.
    ''' </summary>
    Protected Values As String()
    Protected Labels As String()

    Protected HasGroups As Boolean = False

    Protected Groups As EntityList
    Protected GroupKeyName As String
    Protected GroupFlag As Boolean
    Protected Extras As New Collection

    Private m_hasAttribute As Boolean = False
    Private m_Attributes As New List(Of Column)

    ''' <summary>
    ''' Used as the item name that stores each group's collapsed flag, and also as part of the
    ''' toggle link IDs.
    ''' </summary>
    Public Shared CollapsedKey As String = "http://www.priritra.com/ns/data/MultiValueRadioList#isCollapsed"

    Public Sub New(ByVal pformRef As String, _
     ByVal pcolName As String, _
     ByVal pTc As DataNode, _
     ByVal pMandatory As Boolean, _
     ByVal pSelections As EntityList, _
     ByVal pItems As EntityList, _
     ByVal pDefaultValue As String, _
     ByVal pValueKey As String, _
     ByVal pValues As String(), _
     ByVal pLabels As String(), _
     ByVal pSession As SessionContext, _
     ByVal pScreen As ScreenBase)
        MyBase.New(pformRef, pcolName, pTc, pMandatory, pSession, pScreen)
        Selections = pSelections
        Items = pItems
        DefaultValue = pDefaultValue
        ValueKey2 = pValueKey
        Values = pValues
        Labels = pLabels
    End Sub


#Region "  LoadPostedValue() override "
    ''' <summary>
    ''' Write User Entry back to BE
    '''  </summary>
    Public Overrides Sub LoadPostedValue(ByVal r As System.Web.HttpRequest)
        ' Check that current control is in live state rather than Read-only
        Dim prefix As String = "radiogroup_"
        With r.Form
            ' Only RenderEditor emits the safety field. A read-only render posts nothing, so
            ' Selections is left untouched.
            If .Item(prefix & Me.ColumnName & "_safety") = "Y" Then
                ' the control was rendered so set the relations
                For Each colDef As DataFieldBase In Items
                    Dim selectedValue As String = r.Form("radiogroup_" & ColumnName & "_" & colDef.GetKeyValue())
                    ' A missing field means no button in that row was checked. It is treated as
                    ' DefaultValue, so the item's selection is dropped.
                    If selectedValue Is Nothing Then
                        selectedValue = DefaultValue
                    Else
                        ' The part after the last underscore is taken as the option value. A radio
                        ' value such as list_Role_12_2 yields "2", while a hidden input's plain
                        ' value such as "2" comes through whole.
                        Dim List() As String = selectedValue.Split("_".ToCharArray)
                        selectedValue = List.GetValue(List.GetUpperBound(0)).ToString
                    End If

                    If selectedValue = DefaultValue Then
                        If Selections.ContainsKey(colDef.GetKeyValue()) Then
                            Selections.RemoveByKey(colDef.GetKeyValue())
                        End If
                    Else
                        ' The key is restored only when it is absent, so an existing relation
                        ' keeps its record and only its value changes.
                        If Not Selections.ContainsKey(colDef.GetKeyValue()) Then
                            Selections.RestoreKey(colDef.GetKeyValue())
                        End If

                        Dim rel As DataFieldBase = Selections.GetByKey(colDef.GetKeyValue())
                        rel.GetRecord().SetItemValue(ValueKey2, selectedValue)

                    End If
                Next
            End If

        End With

    End Sub
#End Region

#Region "ApplyStyle"

    ''' <summary>
    ''' For the read-only display, each selected item's stored value is looked up in Values, and the
    ''' label at the same index is shown with the item's source tag.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal wc As System.Web.UI.WebControls.WebControl)
        Dim td As TableCell
        Dim tr As TableRow
        Dim tblList As New Table
        Dim class_name As String = ""
        If Me.Mode = DisplayMode.Multi Then
            class_name = "picklistrow1"
        Else
            tblList.CssClass = NotAllowedValueKey
        End If

        For Each item As DataFieldBase In Items
            If Selections.ContainsKey(item.GetKeyValue()) Then
                tr = New TableRow
                tr.CssClass = class_name
                tblList.Rows.Add(tr)
                td = New TableCell
                tr.Cells.Add(td)
                Dim index As Integer
                Dim selectedValue As String = Selections.GetByKey(item.GetKeyValue()).GetRecord().GetItemValue(ValueKey2).ToString
                index = Array.IndexOf(Values, selectedValue)
                Dim label As String = Labels.GetValue(index).ToString
                td.Text = "<nobr>" & label & " - " & item.GetRecord().GetSourceTag() & "</nobr>"
            End If
        Next

        ' When no item is selected the table has no rows, so the text "None" is shown instead.
        If tblList.Rows.Count = 0 Then
            wc.Controls.Add(CreateNotAllowedLiteral("None"))
        Else
            wc.Controls.Add(tblList)
        End If

    End Sub


#End Region

#Region "RenderEditor"
    Protected Overrides Sub RenderEditor(ByVal wc As System.Web.UI.WebControls.WebControl)
        Dim td As TableCell
        Dim tr As TableRow
        Dim tblList As New Table

        tblList.Width = Me.GetWidth()

        Dim class_name As String = ""
        If Me.Mode = DisplayMode.Multi Then
            class_name = "picklistrow1"
        Else
            tblList.CssClass = ValueKey
        End If

        ' The grouped layout is a heading row with collapse-all and expand-all links, then a spare
        ' row whose cell collects hidden inputs for collapsed groups. After that, each group gets
        ' its toggle row followed by either those hidden inputs or its header and item rows.
        If HasGroups Then
            tr = New TableRow()
            td = New TableCell()
            tblList.Rows.Add(tr)
            tr.Cells.Add(td)
            tr.CssClass = "listsubheading"
            ' Spans one cell per option value plus one for the trailing label cell.
            td.ColumnSpan = Values.Length + 1

            ' AnyCollapsed is True when some group is still open, so the collapse-all link appears
            ' only when there is something to collapse.
            If AnyCollapsed() Then
                Dim lbtn_collapseAll As New LinkButton
                lbtn_collapseAll.ID = "toggle_" & CollapsedKey & "_collapseall"
                lbtn_collapseAll.Text = "<nobr>  &lt;&lt;&lt;&lt;  </nobr>"
                td.Controls.Add(lbtn_collapseAll)
            End If


            Dim lit As New Literal
            lit.Text = " All Groups "
            td.Controls.Add(lit)

            ' AnyExpanded is True when some group is collapsed, so the expand-all link appears
            ' only when there is something to open.
            If AnyExpanded() Then
                Dim lbtn_expandAll As New LinkButton
                lbtn_expandAll.ID = "toggle_" & CollapsedKey & "_expandall"
                lbtn_expandAll.Text = "<nobr>  &gt;&gt;&gt;&gt;  </nobr>"
                td.Controls.Add(lbtn_expandAll)
            End If

            ' This row's single cell receives the hidden inputs from RenderCollapsedValue, so
            ' collapsed groups still post their values.
            tr = New TableRow()
            td = New TableCell()
            tblList.Rows.Add(tr)
            tr.Cells.Add(td)

            For Each col As DataFieldBase In Groups
                AddGroupToggleRow(tblList, col)
                If CBool(col.GetRecord().GetItemValue(CollapsedKey)) Then
                    RenderCollapsedValue(td, col.GetKeyValue())
                Else
                    AddHeaderRow(tblList)
                    AddItemRows(tblList, col.GetKeyValue())
                End If
            Next
        Else
            AddHeaderRow(tblList)
            AddItemRows(tblList, "")
        End If


        If tblList.Rows.Count = 0 Then
            wc.Controls.Add(CreateNotAllowedLiteral("None"))
        Else
            wc.Controls.Add(tblList)
        End If
        ' hidden safety element for indecating writeback
        Dim safety As New HiddenField
        safety.ID = "radiogroup_" & ColumnName & "_safety"
        safety.Value = "Y"
        wc.Controls.Add(safety)

    End Sub

    ''' <summary>
    ''' Adds a full-width row with a link for one group. It shows "&amp;gt;&amp;gt;&amp;gt;" when
    ''' the group is collapsed and "&amp;lt;&amp;lt;&amp;lt;" when it is open, followed by the
    ''' group's source tag. The link ID ends with the group key.
    ''' </summary>
    Protected Sub AddGroupToggleRow(ByVal tblEntity As Table, ByVal colDef As DataFieldBase)
        Dim group_is_collapsed As Boolean
        Dim td As TableCell
        Dim tr As New TableRow
        tblEntity.Rows.Add(tr)

        group_is_collapsed = CBool(colDef.GetRecord().GetItemValue(CollapsedKey))
        Dim lbtn_elem As New LinkButton
        lbtn_elem.ID = "toggle_" & CollapsedKey & "_" & colDef.GetKeyValue()
        If group_is_collapsed Then
            lbtn_elem.Text = "<nobr>&gt;&gt;&gt; " & colDef.GetRecord().GetSourceTag() & "</nobr>"
        Else
            lbtn_elem.Text = "<nobr>&lt;&lt;&lt; " & colDef.GetRecord().GetSourceTag() & "</nobr>"
        End If

        td = New TableCell
        td.ColumnSpan = 1 + Values.Length
        td.CssClass = "listsubheading"
        td.Controls.Add(lbtn_elem)
        tr.Cells.Add(td)
    End Sub

    ''' <summary>
    ''' Adds one centred cell per label, then either the extra column headers or a single blank cell
    ''' above the source-tag column.
    ''' </summary>
    Protected Sub AddHeaderRow(ByVal tblEntity As Table)
        Dim td As TableCell
        Dim tr As New TableRow
        tr.CssClass = "picklistheader"
        tblEntity.Rows.Add(tr)
        For Each col As String In Labels
            td = New TableCell
            td.Text = col
            td.HorizontalAlign = HorizontalAlign.Center
            tr.Cells.Add(td)
        Next
        If HasColumns() Then
            For Each att As Column In m_Attributes
                td = New TableCell
                td.Text = att.HeaderText
                tr.Cells.Add(td)
            Next
        Else
            td = New TableCell
            td.Text = ""
            tr.Cells.Add(td)
        End If


    End Sub

    ''' <summary>
    ''' For every item whose GroupKeyName value equals this group's key, adds a hidden input. The
    ''' input has the same name as that item's radio group and carries its current value, or
    ''' DefaultValue if unselected. Because of this, LoadPostedValue does not mistake a hidden group
    ''' for cleared choices.
    ''' </summary>
    Protected Sub RenderCollapsedValue(ByVal th_cell As TableCell, ByVal colRef As String)

        Dim has_checked_element As Boolean = False

        Dim groupSelectedValue As String = ""
        For Each colDef As DataFieldBase In Items
            groupSelectedValue = colDef.GetRecord().GetItemValue(GroupKeyName).ToString
            If colRef = groupSelectedValue Then
                ' set configg value
                Dim configSelectedValue As String
                If Selections.ContainsKey(colDef.GetKeyValue()) Then
                    Dim rel As DataFieldBase = Selections.GetByKey(colDef.GetKeyValue())
                    configSelectedValue = rel.GetRecord().GetItemValue(ValueKey2).ToString
                Else
                    configSelectedValue = DefaultValue
                End If

                Dim label As New Literal
                label.Text = "<INPUT type=hidden name=""" & HttpUtility.HtmlAttributeEncode("radiogroup_" & ColumnName & "_" & colDef.GetKeyValue()) & """ value=""" & HttpUtility.HtmlAttributeEncode(configSelectedValue) & """>"
                th_cell.Controls.Add(label)
            End If
        Next

    End Sub


    ''' <summary>
    ''' An empty colRef renders every item; otherwise only items whose GroupKeyName value matches
    ''' colRef are rendered.
    ''' </summary>
    Protected Sub AddItemRows(ByVal tblEntity As Table, ByVal colRef As String)
        Dim has_checked_element As Boolean = False
        Dim td As TableCell
        Dim tr As TableRow
        Dim rb As RadioButton

        Dim groupSelectedValue As String = ""

        For Each colDef As DataFieldBase In Items
            If HasGroups Then
                groupSelectedValue = colDef.GetRecord().GetItemValue(GroupKeyName).ToString
            End If

            ' Without groups, groupSelectedValue stays empty, so only an empty colRef lets rows
            ' through.
            If colRef = "" Or colRef = groupSelectedValue Then
                ' indivdual row 
                tr = New TableRow
                tblEntity.Rows.Add(tr)

                ' set configg value
                Dim configSelectedValue As String
                If Selections.ContainsKey(colDef.GetKeyValue()) Then
                    Dim rel As DataFieldBase = Selections.GetByKey(colDef.GetKeyValue())
                    configSelectedValue = rel.GetRecord().GetStringOrEmpty(ValueKey2)
                Else
                    configSelectedValue = DefaultValue
                End If

                ' All buttons in a row share one GroupName, so the browser allows one choice per
                ' item. For example, with Values {"0","1","2"} and DefaultValue "0", an item with
                ' no entry in Selections shows its first button checked.
                For I As Integer = Values.GetLowerBound(0) To Values.GetUpperBound(0)

                    td = New TableCell
                    tr.Cells.Add(td)

                    rb = New RadioButton
                    rb.ID = "list_" & ColumnName & "_" & colDef.GetKeyValue() & "_" & Values(I)
                    rb.GroupName = "radiogroup_" & ColumnName & "_" & colDef.GetKeyValue()
                    rb.Checked = configSelectedValue = Values(I)

                    td.HorizontalAlign = HorizontalAlign.Center
                    td.Controls.Add(rb)

                Next

                ' An extra column with no PropertyName shows the source tag; otherwise the
                ' property is evaluated against the item's record.
                If HasColumns() Then
                    For Each att As Column In m_Attributes
                        td = New TableCell

                        If String.IsNullOrEmpty(att.PropertyName) Then
                            td.Text = colDef.GetRecord().GetSourceTag()
                        Else
                            td.Text = colDef.GetRecord().GetEvaluatedString(att.PropertyName)
                        End If
                        td.HorizontalAlign = HorizontalAlign.Left
                        tr.Cells.Add(td)
                    Next
                Else
                    td = New TableCell
                    td.Text = colDef.GetRecord().GetSourceTag()
                    td.HorizontalAlign = HorizontalAlign.Left
                    tr.Cells.Add(td)
                End If

            End If


        Next

    End Sub

#End Region

    ''' <summary>
    ''' Turns grouping on and sets every group's collapsed flag to pCollapse. Call it before
    ''' rendering if groups are wanted.
    ''' </summary>
    Public Sub ConfigureGroups(ByVal pConfigGroupsData As EntityList, _
    ByVal pGroupKeyName As String, _
    ByVal pCollapse As Boolean)

        Me.HasGroups = True
        Me.Groups = pConfigGroupsData
        GroupKeyName = pGroupKeyName
        GroupFlag = pCollapse

        SetCollapsedState(pCollapse)

    End Sub

    Public Sub SetCollapsedState(ByVal pCollapse As Boolean)
        For Each row As DataFieldBase In Me.Groups
            row.GetRecord().SetItemValue(CollapsedKey, pCollapse)
        Next
    End Sub

    ''' <summary>
    ''' Flips the collapsed flag of the group with the given key.
    ''' </summary>
    Public Sub ToggleCollapsed(ByVal pColValue As String)
        Me.Groups.GetByKey(pColValue).GetRecord().SetItemValue(CollapsedKey, Not CBool(Me.Groups.GetByKey(pColValue).GetRecord().GetItemValue(CollapsedKey)))
    End Sub

    ''' <summary>
    ''' Returns True as soon as any group is collapsed, meaning there is at least one group to
    ''' expand.
    ''' </summary>
    Protected Function AnyExpanded() As Boolean
        Dim canExpandAll As Boolean = False
        For Each colDef As DataFieldBase In Me.Groups

            If CBool(colDef.GetRecord().GetItemValue(CollapsedKey)) Then
                canExpandAll = True
            End If
        Next

        Return canExpandAll
    End Function

    ''' <summary>
    ''' Returns True when any group is not collapsed, meaning there is at least one group to
    ''' collapse.
    ''' </summary>
    Protected Function AnyCollapsed() As Boolean
        Dim CanCollapseAll As Boolean = False
        For Each colDef As DataFieldBase In Me.Groups

            If Not CBool(colDef.GetRecord().GetItemValue(CollapsedKey)) Then
                CanCollapseAll = True
            End If
        Next

        Return CanCollapseAll
    End Function


    Private NotInheritable Class Column
        Public HeaderText As String
        Public PropertyName As String
    End Class

    ''' <summary>
    ''' Extra columns are used only after SetColumnsEnabled(True); adding columns alone does not
    ''' show them.
    ''' </summary>
    Public Function HasColumns() As Boolean
        Return m_hasAttribute
    End Function

    Public Sub SetColumnsEnabled(ByVal pEnabled As Boolean)
        m_hasAttribute = pEnabled
    End Sub

    ''' <summary>
    ''' SearchCondition becomes the property name evaluated for each row's cell in this column.
    ''' </summary>
    Public Sub AddColumn(ByVal DisplayName As String, ByVal SearchCondition As String)
        Dim att As New Column()
        att.HeaderText = DisplayName
        att.PropertyName = SearchCondition

        m_Attributes.Add(att)
    End Sub

    ''' <summary>
    ''' Adds a column with no property name, so its cells show each item's source tag.
    ''' </summary>
    Public Sub AddColumnHeader(ByVal DisplayName As String)

        Dim att As New Column()
        att.HeaderText = DisplayName
        att.PropertyName = Nothing

        m_Attributes.Add(att)
    End Sub

End Class
#End Region
