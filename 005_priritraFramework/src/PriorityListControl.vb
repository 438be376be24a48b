''' <summary>
''' Builds and processes a web editor for an ordered list of records, where each row's position is
''' stored in the PriorityKey field. The rows can also carry one code per row chosen by radio
''' buttons, an editable description and lines added in bulk. RenderEditor and ApplyStyle build a
''' nested table through subTableBehaviors, AddHeaderRow and AddItemRow. RegisterClientScripts emits
''' the movePriorityRow script, which reorders rows in the browser by moving cell HTML and the
''' hidden key inputs. On postback, LoadPostedValue reads those hidden inputs in row order and
''' writes each position back into PriorityKey, and HandlePostBack calls it before adding or sorting
''' items. Element names are built from ControlId, item numbers, keys and pSubtableCount, so the
''' names rendered and the names read back must be formed the same way.
''' </summary>
Friend NotInheritable Class PriorityListControl
    Inherits EditField

    Protected Items As EntityList
    Protected PriorityKey As String
    ''' <summary>
    ''' Field holding the chosen code for each row in code-choice mode, and the code given to
    ''' bulk-added items.
    ''' </summary>
    Protected ValueKey3 As String
    Protected UseCodeChoices As Boolean
    ''' <summary>
    ''' CodeChoices and CodeLabels are read as parallel arrays: the label for CodeChoices(i) is
    ''' CodeLabels(i).
    ''' </summary>
    Protected CodeChoices() As String
    ''' <summary>
    ''' In the read-only view, rows whose code equals this value are left out when code choices are
    ''' on.
    ''' </summary>
    Protected ExcludedCode As String
    Protected CodeLabels() As String
    Protected ColumnLabel As String
    ''' <summary>
    ''' Prefix or part of every client element name and script variable this control emits, so it
    ''' should differ between controls on one page.
    ''' </summary>
    Public ControlId As String = ""
    ''' <summary>
    ''' When set and present in Items, RenderEditor pins this item to the first row and shows it
    ''' without move controls.
    ''' </summary>
    Protected TopItemCode As String = ""
    Protected BottomItemCode As String = ""
    ''' <summary>
    ''' Per-item key under which ApplyChoiceValue stores a code array, and AddItemRow hides a radio
    ''' button for each code in that array.
    ''' </summary>
    Protected ValidCodesKey As String = DataNode.QualifyWithHash("DUMMY", "validitemcodes")
    Private pEditDescriptions As Boolean = False
    Private pDescriptionField As String = ""
    Private pAllowBulkAdd As Boolean = False
    ''' <summary>
    ''' Decremented by NextItemNumber to produce keys for bulk-added items.
    ''' </summary>
    Private pNewItemCounter As Integer = 0
    Private pNewItemCode As String = ""

    ' Maximum length of items added in bulk
    Private pMaxDescriptionLength As System.Nullable(Of Integer) = Nothing
    ''' <summary>
    ''' The posted value of the add and sort buttons is compared with these texts, so changing a
    ''' text after rendering stops HandlePostBack from recognising the press.
    ''' </summary>
    Public AddButtonText As String = "Add Items"
    Public SortUpText As String = "Sort Up"
    Public SortDownText As String = "Sort Down"
    Public _enableSorting As Boolean = False
    ''' <summary>
    ''' Holds the posted bulk-add text between LoadPostedValue and AddBulkAddRow, so typed lines
    ''' survive a postback that did not add them.
    ''' </summary>
    Private pAdditionalValues As String = ""

    ' Keeps track of which subtable created on form
    Private pSubtableCount As Integer = 0

    ''' <summary>
    ''' Constructor for a plain ordered list without code choices; the code arrays are empty and the
    ''' code field names are blank.
    ''' </summary>
    Public Sub New(ByVal prp_DatabaseTableID As String, ByVal prp_DatabaseColumnID As String, ByVal prp_DataEntryValidationProperties As DataNode, ByVal prm_ListPopulationSet As EntityList, ByVal prmListCodeField As String, ByVal prm_IsRequired As Boolean, ByVal prm_FormReference As SessionContext, ByVal prm_ControlParent As ScreenBase)
        MyBase.New(prp_DatabaseTableID, prp_DatabaseColumnID, prp_DataEntryValidationProperties, prm_IsRequired, prm_FormReference, prm_ControlParent)
        ' Items must be assigned before setUserControlActions runs, because that method removes
        ' entries from this list.
        Items = prm_ListPopulationSet
        PriorityKey = prmListCodeField
        Call SetActive(False)
        Me.UseCodeChoices = False
        CodeChoices = New String() {}
        CodeLabels = New String() {}
        ValueKey3 = ""
        ExcludedCode = ""
        ColumnLabel = ""
        Call setUserControlActions()
    End Sub

    ''' <summary>
    ''' Constructor for a list with one code choice per row; prmOverridableDescriptions supplies the
    ''' codes and prmDescriptions the matching column labels.
    ''' </summary>
    Public Sub New(ByVal prp_DatabaseTableID As String, ByVal prp_DatabaseColumnID As String,
                   ByVal prp_DataEntryValidationProperties As DataNode, ByVal prm_ListPopulationSet As EntityList,
                   ByVal prmListCodeField As String, ByVal prmDescriptionsField As String,
                   ByVal prmParentIDComponent As String, ByVal prmOverridesDescriptionsComponent As String,
                   ByVal prmOverridableDescriptions() As String, ByVal prmDescriptions() As String,
                   ByVal prmIsRepeated As Boolean,
                   ByVal prm_FormReference As SessionContext, ByVal prm_ControlParent As ScreenBase)
        MyBase.New(prp_DatabaseTableID, prp_DatabaseColumnID, prp_DataEntryValidationProperties, prmIsRepeated, prm_FormReference, prm_ControlParent)
        Items = prm_ListPopulationSet
        PriorityKey = prmListCodeField
        ValueKey3 = prmParentIDComponent
        UseCodeChoices = True
        CodeChoices = prmOverridableDescriptions
        CodeLabels = prmDescriptions
        ExcludedCode = prmOverridesDescriptionsComponent
        ColumnLabel = prmDescriptionsField
        Call SetActive(False)
        Call setUserControlActions()
    End Sub

    ''' <summary>
    ''' Calling this always gives pMaxDescriptionLength a value, because prmMaxLength is not
    ''' nullable, so the 50-character fallback in AddItemRow applies only if this is never called.
    ''' </summary>
    Public Sub ConfigureNewItems(
       ByVal prmDescriptionField As String, ByVal prmEditDescriptions As Boolean, ByVal prmAllowBulkAdd As Boolean,
       ByVal prmNewItemCode As String, ByVal prmMaxLength As Integer)
        pDescriptionField = prmDescriptionField
        Me.pEditDescriptions = prmEditDescriptions
        Me.pAllowBulkAdd = prmAllowBulkAdd
        Me.pNewItemCode = prmNewItemCode
        Me.pMaxDescriptionLength = prmMaxLength
    End Sub

    Public Function GetTopItemCode() As String
        Return TopItemCode
    End Function
    Public Sub SetTopItemCode(ByVal prm_ItemCode As String)
        TopItemCode = prm_ItemCode
    End Sub

    Public Function GetBottomItemCode() As String
        Return BottomItemCode
    End Function
    Public Sub SetBottomItemCode(ByVal prm_ItemCode As String)
        BottomItemCode = prm_ItemCode
    End Sub

    ''' <summary>
    ''' Stores listValues on the item as the codes to hide. If the item's current code is one of
    ''' them, or the item has no code, the code is reset to nullValue. Keys not in Items are
    ''' ignored.
    ''' </summary>
    Public Sub ApplyChoiceValue(ByVal prmItemKey As String, ByVal listValues() As String, ByVal nullValue As String)
        Dim lrowTargetComponent As DataNode
        Dim currentValue As String
        If Me.Items.ContainsKey(prmItemKey) Then
            lrowTargetComponent = Me.Items.GetByKey(prmItemKey).GetRecord
            lrowTargetComponent.SetItemValue(ValidCodesKey, listValues)
            If lrowTargetComponent.HasValue(ValueKey3) Then
                ' If there is a current value, that is no longer valid, set it to the null value.
                currentValue = lrowTargetComponent.GetItemValue(ValueKey3).ToString
                ' IndexOf returns -1 when the current code is not in listValues, so only a code
                ' that appears in the hidden list is replaced.
                If Array.IndexOf(listValues, currentValue) > -1 Then
                    lrowTargetComponent.SetItemValue(ValueKey3, nullValue)
                End If
            Else    ' Set value to null (no value)
                lrowTargetComponent.SetItemValue(ValueKey3, nullValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The counter starts at 0, so successive calls return -1, -2, -3 and so on within this
    ''' instance; HandlePostBack turns these into keys for new items.
    ''' </summary>
    Public Function NextItemNumber() As Integer
        pNewItemCounter -= 1
        Return pNewItemCounter
    End Function

    ''' <summary>
    ''' Acts on at most one button per postback, in the order add, sort up, sort down, by comparing
    ''' the posted value with the button texts. Each branch first calls LoadPostedValue so the
    ''' user's reordering and choices on the page are applied before items are added or renumbered.
    ''' If no button matches, nothing is loaded here.
    ''' </summary>
    Public Sub HandlePostBack(ByVal requestObject As System.Web.HttpRequest)
        Dim requestFormReturnValue As String

        ' Find out if the add button was pressed
        requestFormReturnValue = requestObject("priorityAddNew_" & Me.ControlId & "_" & Me.pSubtableCount.ToString)
        If requestFormReturnValue = Me.AddButtonText Then
            ' Loaded first so the existing rows get their posted positions before new items are
            ' numbered after them.
            LoadPostedValue(requestObject)

            ' Add an item for each line entered
            Dim requestAddValuesText As String = requestObject("priorityAddValues_" & ControlId & "_" & Me.pSubtableCount)
            ' A missing form field yields Nothing, which fails this type test, so the split is
            ' skipped.
            If TypeOf requestAddValuesText Is String Then
                ' Splitting on both CR and LF separately turns each CRLF into an empty entry
                ' between the lines; the trimmed-length test below skips those.
                Dim addValues() As String = requestAddValuesText.Split(ControlChars.CrLf.ToCharArray)
                For Each ip_SpecificValue As String In addValues
                    If ip_SpecificValue.Trim.Length > 0 Then
                        ' The length test uses the trimmed text but the cut is taken from the
                        ' untrimmed line, so leading spaces count toward the limit: with a limit
                        ' of 5, "  abcdefg" is cut to "  abc" and stored as "abc".
                        If pMaxDescriptionLength.HasValue _
                                AndAlso ip_SpecificValue.Trim.Length > pMaxDescriptionLength.Value Then
                            ip_SpecificValue = ip_SpecificValue.Substring(0, pMaxDescriptionLength.Value)
                        End If
                        Dim insertKey As String = NextItemNumber().ToString
                        ' The new key is restored in the list and then looked up again to get the
                        ' row whose record is filled in.
                        Me.Items.RestoreKey(insertKey)
                        Dim loopRow As DataFieldBase = Me.Items.GetByKey(insertKey)
                        loopRow.GetRecord.SetItemValue(ValueKey3, pNewItemCode)
                        ' The priority is the list's count at this moment, which places the item
                        ' after the items already numbered.
                        loopRow.GetRecord.SetItemValue(PriorityKey, Items.Count)
                        loopRow.GetRecord.SetItemValue(pDescriptionField, ip_SpecificValue.Trim)
                    End If
                Next
            End If
            ' Cleared after a successful add so the bulk-add text box renders empty; the sort
            ' branches keep whatever LoadPostedValue stored.
            pAdditionalValues = ""
        ElseIf requestObject("prioritySortUp_" & ControlId & "_" & Me.pSubtableCount.ToString) = SortUpText Then
            ' Renumber the items in ascending order of description
            LoadPostedValue(requestObject)
            Dim loopCount As Integer = 0
            ' Priorities are rewritten 1..n in comparer order. For example, descriptions "pear",
            ' "Apple", "fig" sorted up become Apple=1, fig=2, pear=3, compared upper-cased.
            For Each loopRow As DataFieldBase In Me.Items.GetSortedWith(New DescriptionComparer(True))
                loopCount += 1
                ' Written through GetByKey so the value lands on the record held in Items rather
                ' than on the sorted sequence's element.
                Me.Items.GetByKey(loopRow.GetKeyValue).GetRecord.SetItemValue(PriorityKey, loopCount)
            Next
        ElseIf requestObject("prioritySortDown_" & ControlId & "_" & Me.pSubtableCount.ToString) = SortDownText Then
            ' Renumber the items in descending order of description
            LoadPostedValue(requestObject)
            Dim loopCount As Integer = 0
            For Each loopRow As DataFieldBase In Me.Items.GetSortedWith(New DescriptionComparer(False))
                loopCount += 1
                Me.Items.GetByKey(loopRow.GetKeyValue).GetRecord.SetItemValue(PriorityKey, loopCount)
            Next
        End If

    End Sub

#Region " Form Value Behaviors "

    ''' <summary>
    ''' Reads the hidden inputs priorityItemNo{ControlId}{n} for n from 1 to the item count. Each
    ''' input holds an item key, and that item receives priority n. After the browser has moved
    ''' rows, the keys sit in their new positions, so this loop stores the new order. It then reads
    ''' the radio choices, any edited descriptions and the bulk-add text.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal requestObject As System.Web.HttpRequest)
        Dim loopRow As DataFieldBase
        Dim lreqNumberConceptCode As String
        Dim loopNumber As Integer
        Dim itemsAdded As Integer = Me.Items.Count

        ' Load the order the items are displayed in
        For loopNumber = 1 To itemsAdded
            lreqNumberConceptCode = requestObject.Form("priorityItemNo" + ControlId + loopNumber.ToString)
            ' A row whose hidden input was not posted is skipped, and that item keeps its old
            ' priority.
            If lreqNumberConceptCode IsNot Nothing Then
                '   Renumbers item
                Dim loopComponent As DataNode = Items.GetByKey(lreqNumberConceptCode).GetRecord
                loopComponent.SetItemValue(PriorityKey, loopNumber)
            End If
        Next

        If UseCodeChoices OrElse pEditDescriptions Then
            For Each loopRow In Items
                ' The form name matches the GroupName given to each row's radio buttons in
                ' AddItemRow.
                Dim lobjQueryResult As String = requestObject.Form("radiogroup_" + ColumnName + "_" + loopRow.GetKeyValue)
                If UseCodeChoices AndAlso lobjQueryResult IsNot Nothing Then
                    ' The posted value is taken to be the radio ID "list_<column>_<key>_<code>",
                    ' and the part after the last underscore is used as the code. Codes must
                    ' contain no underscore for this to recover them whole.
                    Dim parts As String() = lobjQueryResult.Split("_".ToCharArray)
                    lobjQueryResult = parts.GetValue(parts.GetUpperBound(0)).ToString
                    loopRow.GetRecord.SetItemValue(ValueKey3, lobjQueryResult)
                End If
                If pEditDescriptions Then
                    ' The field name matches the description text box rendered by AddItemRow when
                    ' descriptions are editable.
                    Dim newValue As String = requestObject.Form("priorityDescription" & ControlId & loopRow.GetKeyValue)
                    loopRow.GetRecord.SetItemValue(pDescriptionField, newValue)
                End If
            Next
        End If

        ' Load keystrokes from fields used to add value sets
        pAdditionalValues = requestObject("priorityAddValues_" & ControlId & "_" & Me.pSubtableCount)
    End Sub

    ' Generates any javascript code to be inserted into the header of the screen
    Public Overrides Sub RegisterClientScripts(ByVal prmCodeStore As ScreenBase)
        ' The first script holds functions shared by every priority control and is registered
        ' under a fixed key. The second defines a per-control array of codes, registered under a
        ' key that includes ControlId.
        Dim codeBuilder As New System.Text.StringBuilder(500)

        codeBuilder.Append(ControlChars.CrLf)

        ' Generate subroutine to respond to priority change
        codeBuilder.Append("function movePriorityRow(sourceRow, moveBy, listTag, codeArray) {" & ControlChars.CrLf)
        codeBuilder.Append("  var targetRow = sourceRow + moveBy;" & ControlChars.CrLf)
        codeBuilder.Append("  var loopIncrement = 1;" & ControlChars.CrLf)
        codeBuilder.Append("  if (moveBy < 1) {" & ControlChars.CrLf)
        codeBuilder.Append("    loopIncrement = -1;" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("  var endRow = sourceRow + moveBy;" & ControlChars.CrLf)
        codeBuilder.Append("  var sourceHTML;" & ControlChars.CrLf)
        codeBuilder.Append("  var sourceHTMLButtons = new Array();" & ControlChars.CrLf)
        codeBuilder.Append("  var sourceItemNo;" & ControlChars.CrLf)
        codeBuilder.Append("  var interHTML;" & ControlChars.CrLf)
        codeBuilder.Append("  var interItemNo;" & ControlChars.CrLf)
        ' areAllRowsDone acts as the loop's continue test, staying true until iRow passes
        ' targetRow in the direction of travel.
        codeBuilder.Append("  for (var iRow=sourceRow; areAllRowsDone(iRow,sourceRow,targetRow); iRow = iRow + loopIncrement) {" & ControlChars.CrLf)
        ' Each visited dropdown is reset to its own row number, because the dropdown stays in its
        ' row while the content moves.
        codeBuilder.Append("    SelectByNumber(document.getElementById('selMove' + listTag + iRow), iRow);" & ControlChars.CrLf)
        codeBuilder.Append("    if (iRow == sourceRow) {" & ControlChars.CrLf)
        codeBuilder.Append("      sourceHTML = document.getElementById(""tdPriority"" + listTag + sourceRow).innerHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      sourceItemNo = document.getElementById(""priorityItemNo"" + listTag + sourceRow).value;" & ControlChars.CrLf)
        codeBuilder.Append("    }" & ControlChars.CrLf)
        codeBuilder.Append("    else {" & ControlChars.CrLf)
        codeBuilder.Append("      interHTML = document.getElementById(""tdPriority"" + listTag + iRow).innerHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      interItemNo = document.getElementById(""priorityItemNo"" + listTag + iRow).value;" & ControlChars.CrLf)
        codeBuilder.Append("      document.getElementById(""tdPriority"" + listTag + (iRow - loopIncrement)).innerHTML = interHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      document.getElementById(""priorityItemNo"" + listTag + (iRow - loopIncrement)).value = interItemNo;" & ControlChars.CrLf)
        codeBuilder.Append("    }" & ControlChars.CrLf)
        codeBuilder.Append("    if (iRow == targetRow) {" & ControlChars.CrLf)
        codeBuilder.Append("      document.getElementById(""tdPriority"" + listTag + targetRow).innerHTML = sourceHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      document.getElementById(""priorityItemNo"" + listTag + targetRow).value = sourceItemNo;" & ControlChars.CrLf)
        codeBuilder.Append("    }" & ControlChars.CrLf)
        codeBuilder.Append("    for (var i=0; i < codeArray.length; i++) {" & ControlChars.CrLf)
        codeBuilder.Append("       var containerRow = document.getElementById(""tdPriorityCode"" + codeArray[i] + listTag + iRow);" & ControlChars.CrLf)
        codeBuilder.Append("       for (var iChild = 0 ; iChild < containerRow.childNodes.length ; iChild++)" & ControlChars.CrLf)
        codeBuilder.Append("       {" & ControlChars.CrLf)
        codeBuilder.Append("          var childNode = containerRow.childNodes[iChild];" & ControlChars.CrLf)
        codeBuilder.Append("          if (childNode && childNode.type && childNode.type == 'radio')" & ControlChars.CrLf)
        codeBuilder.Append("          {" & ControlChars.CrLf)
        ' Copying defaultChecked from checked writes the live radio state into the checked
        ' attribute, which is what innerHTML serialises; without this, moved radio buttons would
        ' show their state as first rendered.
        codeBuilder.Append("              childNode.defaultChecked = childNode.checked;" & ControlChars.CrLf)
        codeBuilder.Append("          }" & ControlChars.CrLf)
        codeBuilder.Append("       }" & ControlChars.CrLf)
        codeBuilder.Append("      if (iRow == sourceRow) {" & ControlChars.CrLf)
        codeBuilder.Append("          sourceHTMLButtons[i] = document.getElementById(""tdPriorityCode"" + codeArray[i] + listTag + sourceRow).innerHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      }" & ControlChars.CrLf)
        codeBuilder.Append("      else {" & ControlChars.CrLf)
        codeBuilder.Append("        interHTML = document.getElementById(""tdPriorityCode"" + codeArray[i] + listTag + iRow).innerHTML;" & ControlChars.CrLf)
        codeBuilder.Append("        document.getElementById(""tdPriorityCode"" + codeArray[i] + listTag + (iRow - loopIncrement)).innerHTML = interHTML;" & ControlChars.CrLf)
        codeBuilder.Append("      }" & ControlChars.CrLf)
        codeBuilder.Append("      if (iRow == targetRow) {" & ControlChars.CrLf)
        codeBuilder.Append("        document.getElementById(""tdPriorityCode"" + codeArray[i] + listTag + targetRow).innerHTML = sourceHTMLButtons[i];" & ControlChars.CrLf)
        codeBuilder.Append("      }" & ControlChars.CrLf)
        codeBuilder.Append("    }" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("}" & ControlChars.CrLf)

        codeBuilder.Append("function areAllRowsDone(iRow,sourceRow,targetRow) {" & ControlChars.CrLf)
        codeBuilder.Append("  if (sourceRow <= targetRow && iRow > targetRow)" & ControlChars.CrLf)
        codeBuilder.Append("  {" & ControlChars.CrLf)
        codeBuilder.Append("    return (false);" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("  else if (sourceRow > targetRow && iRow < targetRow)" & ControlChars.CrLf)
        codeBuilder.Append("  {" & ControlChars.CrLf)
        codeBuilder.Append("    return (false);" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("  else" & ControlChars.CrLf)
        codeBuilder.Append("  {" & ControlChars.CrLf)
        codeBuilder.Append("      return (true);" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("}" & ControlChars.CrLf)

        ' Selects the option whose value equals num; setting i to the length ends the loop after
        ' the first match.
        codeBuilder.Append("function SelectByNumber(ddl,num) {" & ControlChars.CrLf)
        codeBuilder.Append("  for (var i = 0 ; i < ddl.options.length ; i = i + 1)" & ControlChars.CrLf)
        codeBuilder.Append("  {" & ControlChars.CrLf)
        codeBuilder.Append("      if (ddl.options[i].value == num)" & ControlChars.CrLf)
        codeBuilder.Append("      {" & ControlChars.CrLf)
        codeBuilder.Append("          ddl.selectedIndex = i;" & ControlChars.CrLf)
        codeBuilder.Append("          i = ddl.options.length;" & ControlChars.CrLf)
        codeBuilder.Append("      }" & ControlChars.CrLf)
        codeBuilder.Append("  }" & ControlChars.CrLf)
        codeBuilder.Append("  return (false);" & ControlChars.CrLf)
        codeBuilder.Append("}" & ControlChars.CrLf)

        prmCodeStore.AddInlineScript("editFieldPriority", codeBuilder.ToString)

        Dim lstrCodeSnippet As New System.Text.StringBuilder(200)
        Dim lstrDelimiter As String = ""
        lstrCodeSnippet.Append(ControlChars.CrLf)
        ' Emits, for example, var plCodeArray = new Array("A","B"); for ControlId "pl". The
        ' onclick and onchange handlers pass this array so movePriorityRow can find each code
        ' column's cells.
        lstrCodeSnippet.Append("var " + Me.ControlId + "CodeArray = new Array(")
        For Each element As String In Me.CodeChoices
            lstrCodeSnippet.Append(lstrDelimiter + """" + element + """")
            lstrDelimiter = ","
        Next
        lstrCodeSnippet.Append(");" + ControlChars.CrLf)
        prmCodeStore.AddInlineScript("editFieldPriorityCodes" + Me.ControlId, lstrCodeSnippet.ToString)
    End Sub

#End Region

#Region " Add Another support "

    ''' <summary>
    ''' Runs from both constructors and removes every item whose source tag, which AddItemRow shows
    ''' as the description, is Nothing or empty.
    ''' </summary>
    Private Sub setUserControlActions()
        ' Remove items that have no description
        Dim userControlsToBeDeleted As New Collection
        For Each ixrow As DataFieldBase In Me.Items
            Dim priorityCheck As String = ixrow.GetRecord.GetSourceTag()
            If priorityCheck Is Nothing Then
                userControlsToBeDeleted.Add(ixrow.GetKeyValue)
            ElseIf priorityCheck.Length = 0 Then
                userControlsToBeDeleted.Add(ixrow.GetKeyValue)
            End If
        Next
        Dim itemToRemove As String
        For Each itemToRemove In userControlsToBeDeleted
            Me.Items.RemoveByKey(itemToRemove)
        Next
    End Sub

#End Region

#Region " Sub - Table Behaviors "

    ''' <summary>
    ''' Adds a "detailbox" table with one row and one cell spanning two columns to prmWebControl and
    ''' returns that cell, into which callers place their item table.
    ''' </summary>
    Private Function subTableBehaviors(ByVal prmWebControl As System.Web.UI.WebControls.WebControl) As System.Web.UI.WebControls.WebControl
        ' Adds a container cell to the Web Control
        Dim subTableContainer As New System.Web.UI.WebControls.Table
        Dim subTableRow As System.Web.UI.WebControls.TableRow
        Dim subTableCell As System.Web.UI.WebControls.TableCell

        prmWebControl.Controls.Add(subTableContainer)
        subTableContainer.CssClass = "detailbox"
        subTableRow = New System.Web.UI.WebControls.TableRow
        subTableCell = New System.Web.UI.WebControls.TableCell
        subTableCell.ColumnSpan = 2
        subTableContainer.Rows.Add(subTableRow)
        subTableRow.Cells.Add(subTableCell)
        subTableBehaviors = subTableCell
    End Function

    ''' <summary>
    ''' Renders the list read-only, in ascending priority, with only the order, description and, in
    ''' code mode, one label column.
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal prmWebControl As System.Web.UI.WebControls.WebControl)
        ' Shows the list read-only
        Dim loopItemCount As Integer
        Dim loopRow As DataFieldBase
        Dim localSubtableContainer As System.Web.UI.WebControls.WebControl = subTableBehaviors(prmWebControl)
        Dim subtable As New System.Web.UI.WebControls.Table
        localSubtableContainer.Controls.Add(subtable)
        AddHeaderRow(subtable, False)
        loopItemCount = 0
        For Each loopRow In Me.Items.GetSortedBy(Me.PriorityKey, True)
            ' The counter advances for skipped rows as well, so the shown numbers keep each row's
            ' position in the full list and may have gaps.
            loopItemCount += 1
            If Not Me.UseCodeChoices Or Not (loopRow.GetRecord.GetStringOrEmpty(Me.ValueKey3) = Me.ExcludedCode) Then
                AddItemRow(subtable, loopRow, loopItemCount, False, False, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Renders the editable list. The header and rows take the incremented pSubtableCount into
    ''' their element names, and HandlePostBack and LoadPostedValue later read fields named with
    ''' that count. Pinned top and bottom items are forced to the ends before sorting. The bulk-add
    ''' row is added last when bulk add is enabled.
    ''' </summary>
    Protected Overrides Sub RenderEditor(ByVal prmWebControl As System.Web.UI.WebControls.WebControl)
        ' Adds subtables to Web Control built from basic DataEntryControls
        Dim lblnAllowUp As Boolean
        Dim lblnAllowDown As Boolean
        Dim loopItemCount As Integer
        Dim loopRow As DataFieldBase
        Dim localSubtableContainer As System.Web.UI.WebControls.WebControl = subTableBehaviors(prmWebControl)
        Dim subtable As New System.Web.UI.WebControls.Table
        lblnAllowUp = False
        lblnAllowDown = False
        localSubtableContainer.Controls.Add(subtable)

        ' Incremented before any element names are built, so the first rendering uses 1.
        Me.pSubtableCount += 1
        AddHeaderRow(subtable, True)

        ' Pin the top and bottom items in place
        If Me.TopItemCode <> "" AndAlso Items.ContainsKey(TopItemCode) Then
            Dim loopDetails As DataNode = Items.GetByKey(TopItemCode).GetRecord
            ' A priority of -10000 makes the ascending sort place this item first, provided every
            ' other priority is above -10000; 10000 does the same for the bottom item.
            loopDetails.AddChild(New XmlFieldValue(PriorityKey, -10000))
            ' The allow flags are set only when the pinned item is actually in the list, so
            ' AddItemRow locks the first or last row only in that case.
            lblnAllowUp = True
        End If
        If Me.BottomItemCode <> "" AndAlso Items.ContainsKey(BottomItemCode) Then
            Dim loopDetails As DataNode = Items.GetByKey(BottomItemCode).GetRecord
            loopDetails.AddChild(New XmlFieldValue(PriorityKey, 10000))
            lblnAllowDown = True
        End If

        '   Add HTML for each row
        loopItemCount = 0
        For Each loopRow In Me.Items.GetSortedBy(Me.PriorityKey, True)
            loopItemCount += 1
            AddItemRow(subtable, loopRow, loopItemCount, True, lblnAllowUp, lblnAllowDown)
        Next
        '   Add the bulk load frame
        If Me.pAllowBulkAdd Then
            AddBulkAddRow(subtable)
        End If

    End Sub

    ''' <summary>
    ''' Builds the header row. Editable mode adds an empty cell over the Move Up column, optional
    ''' sort buttons and one column per code label. Read-only mode adds a single column titled
    ''' ColumnLabel in code mode. The columns must line up with the cells AddItemRow emits in the
    ''' same mode.
    ''' </summary>
    Protected Sub AddHeaderRow(ByVal table As System.Web.UI.WebControls.Table, ByVal prmValueSelected As Boolean)
        Dim cellDescription As System.Web.UI.WebControls.Literal
        Dim cell As System.Web.UI.WebControls.TableCell
        Dim tableRow As New System.Web.UI.WebControls.TableRow
        table.Rows.Add(tableRow)
        tableRow.CssClass = TitleKey
        cell = New System.Web.UI.WebControls.TableCell
        cell.CssClass = TitleKey
        cell.Text = "Order"
        cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
        tableRow.Cells.Add(cell)
        If prmValueSelected Then
            cell = New System.Web.UI.WebControls.TableCell
            cell.Text = "&nbsp;"
            cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
            tableRow.Cells.Add(cell)
        End If
        cell = New System.Web.UI.WebControls.TableCell
        cell.CssClass = TitleKey
        cellDescription = New System.Web.UI.WebControls.Literal
        cellDescription.Text = "Description&nbsp;&nbsp;"
        cell.Controls.Add(cellDescription)
        If Me._enableSorting And prmValueSelected Then
            '   Add sort order buttons to screen
            Dim downButton As System.Web.UI.WebControls.Button
            Dim upButton As New System.Web.UI.WebControls.Button
            upButton.Text = SortUpText
            cell.Controls.Add(upButton)
            upButton.CssClass = "screenfunctionbutton"
            ' The ID includes the subtable count so each rendering of the control has distinct
            ' sort buttons.
            upButton.ID = "prioritysortup_" + Me.ControlId + "_" + pSubtableCount.ToString
            upButton.UseSubmitBehavior = True
            downButton = New System.Web.UI.WebControls.Button
            downButton.Text = SortDownText
            cell.Controls.Add(downButton)
            downButton.CssClass = "screenfunctionbutton"
            downButton.ID = "prioritysortdown_" + Me.ControlId + "_" + pSubtableCount.ToString
            downButton.UseSubmitBehavior = True
        End If
        tableRow.Cells.Add(cell)
        If Me.UseCodeChoices And prmValueSelected Then
            ' One header per label, which lines up with the rows only when CodeLabels has as many
            ' entries as CodeChoices.
            For Each loopCell As String In Me.CodeLabels
                cell = New System.Web.UI.WebControls.TableCell
                cell.Text = loopCell
                cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
                tableRow.Cells.Add(cell)
            Next
        ElseIf Me.UseCodeChoices And Not prmValueSelected Then
            cell = New System.Web.UI.WebControls.TableCell
            cell.Text = Me.ColumnLabel
            cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
            tableRow.Cells.Add(cell)
        End If
    End Sub

    ''' <summary>
    ''' Emits one row: an order cell, a Move Up cell when editable, the description cell and the
    ''' code cells. Each variant of the order cell carries the hidden priorityItemNo input with the
    ''' row's key, so LoadPostedValue can renumber every row, including locked ones. prmAllowToTop
    ''' and prmAllowToBottom mean the first or last row is pinned and must not move.
    ''' </summary>
    Protected Sub AddItemRow(ByVal table As System.Web.UI.WebControls.Table, ByVal row As DataFieldBase, ByVal itemNumber As Integer, ByVal prmAllowDelete As Boolean, ByVal prmAllowToTop As Boolean, ByVal prmAllowToBottom As Boolean)
        Dim cell As System.Web.UI.WebControls.TableCell
        Dim tableRow As System.Web.UI.WebControls.TableRow
        Dim isFirstItem As Boolean = itemNumber = 1
        Dim isSecondItem As Boolean = itemNumber = 2
        ' Compared with the full list count, so the last row is recognised even when ApplyStyle
        ' skips excluded rows.
        Dim isLastItem As Boolean = itemNumber = Me.Items.Count
        tableRow = New System.Web.UI.WebControls.TableRow
        table.Rows.Add(tableRow)

        '   Add the order
        cell = New System.Web.UI.WebControls.TableCell
        tableRow.Cells.Add(cell)
        ' A dropdown is shown only when editing and the row is not a pinned first or last row;
        ' otherwise the number is shown as plain text.
        If prmAllowDelete And Not (isFirstItem And prmAllowToTop) And Not (isLastItem And prmAllowToBottom) Then
            Dim cellOrder As New System.Web.UI.WebControls.Literal
            cellOrder.Text = showItemOrder(itemNumber, Me.Items.Count, prmAllowToTop, prmAllowToBottom)
            cell.Controls.Add(cellOrder)
            Dim itemOrder As String = ""
            If Me.pMaxDescriptionLength.HasValue Then
                itemOrder = "maxlength=""" & Me.pMaxDescriptionLength.Value.ToString & """ "
            End If
            Dim itemNo As New System.Web.UI.WebControls.Literal
            itemNo.Text = "<input type=""hidden"" id=""priorityItemNo" & Me.ControlId & itemNumber.ToString & """ name=""priorityItemNo" & Me.ControlId & itemNumber.ToString & """ value=""" & row.GetKeyValue & """ " & itemOrder & "/>"
            cell.Controls.Add(itemNo)
        Else
            cell.CssClass = NotAllowedValueKey
            cell.Text = itemNumber.ToString
            cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
            cell.Text &= "<input type=""hidden"" id=""priorityItemNo" & Me.ControlId & itemNumber.ToString & """ name=""priorityItemNo" & Me.ControlId & itemNumber.ToString & """ value=""" & row.GetKeyValue & """ />"
        End If
        If prmAllowDelete Then
            cell = New System.Web.UI.WebControls.TableCell
            tableRow.Cells.Add(cell)
            ' Move Up is left out on row 1, on row 2 when row 1 is pinned, and on the last row
            ' when that row is pinned. For example, with 5 rows and the top pinned, rows 3, 4 and
            ' 5 get the button.
            If Not isFirstItem And Not (isSecondItem And prmAllowToTop) And Not (isLastItem And prmAllowToBottom) Then
                Dim cellMove As New System.Web.UI.WebControls.Literal
                cellMove.Text = showItemOrder("Move Up", itemNumber, -1)
                cell.Controls.Add(cellMove)
            End If
        End If
        cell = New System.Web.UI.WebControls.TableCell
        ' movePriorityRow finds this cell by this ID and swaps its HTML when rows move.
        cell.ID = "tdPriority" & Me.ControlId & itemNumber.ToString
        If Me.pEditDescriptions And prmAllowDelete Then
            ' The text box is named with the item key rather than the row number, so an edited
            ' description follows its item whatever order the rows are posted in.
            cell.Text = "<input type=""text"" id=""priorityDescription" & Me.ControlId & row.GetKeyValue & """ name=""priorityDescription" & Me.ControlId & row.GetKeyValue & """ maxlength=""" & If(Me.pMaxDescriptionLength.HasValue, Me.pMaxDescriptionLength.Value, 50).ToString & """ size=""50"" value=""" & TextProperty.EscapeHtml(row.GetRecord.GetSourceTag) & """ />"
        Else
            cell.Text = "<nobr>" & TextProperty.EscapeHtml(row.GetRecord.GetSourceTag) & "</nobr>"
        End If
        tableRow.Cells.Add(cell)
        If Me.UseCodeChoices And prmAllowDelete Then
            Dim selectedValue As String = row.GetRecord.GetStringOrEmpty(Me.ValueKey3)
            If selectedValue = "" Then
                ' Rows with no code default to the first choice, so code mode requires CodeChoices
                ' to be non-empty.
                selectedValue = CodeChoices(0)
            End If
            Dim invalidValues As String()
            If row.GetRecord.HasValue(ValidCodesKey) Then
                invalidValues = row.GetRecord.GetItemValue(ValidCodesKey)
            Else
                invalidValues = New String() {}
            End If
            For loopIdx As Integer = CodeChoices.GetLowerBound(0) To CodeChoices.GetUpperBound(0)
                cell = New System.Web.UI.WebControls.TableCell
                tableRow.Cells.Add(cell)
                ' A code listed in the row's ValidCodesKey array gets a blank cell instead of a
                ' radio button. The cell still keeps its tdPriorityCode ID so the script can move
                ' it.
                If Array.IndexOf(invalidValues, CodeChoices(loopIdx)) > -1 Then
                    cell.Text = "&nbsp;"
                    cell.ID = "tdPriorityCode" + CodeChoices(loopIdx) + Me.ControlId + itemNumber.ToString
                Else
                    Dim valueRadio As New System.Web.UI.WebControls.RadioButton
                    ' The code is placed after the last underscore of the ID, which
                    ' LoadPostedValue relies on to extract it.
                    valueRadio.ID = "list_" + ColumnName + "_" + row.GetKeyValue + "_" + CodeChoices(loopIdx)
                    valueRadio.GroupName = "radiogroup_" + ColumnName + "_" + row.GetKeyValue
                    valueRadio.Checked = selectedValue = CodeChoices(loopIdx)
                    cell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
                    cell.ID = "tdPriorityCode" + CodeChoices(loopIdx) + Me.ControlId + itemNumber.ToString
                    cell.Controls.Add(valueRadio)
                End If
            Next
        ElseIf Me.UseCodeChoices And Not prmAllowDelete Then
            ' Add one cell for label
            cell = New System.Web.UI.WebControls.TableCell
            tableRow.Cells.Add(cell)
            Dim currentCode As String = row.GetRecord.GetStringOrEmpty(Me.ValueKey3)
            ' The code is mapped to its label by position in CodeChoices; a code not in the list
            ' shows an empty label.
            Dim selectedValueIdx As Integer = Array.IndexOf(CodeChoices, currentCode)
            Dim selectedValue As String = ""
            If selectedValueIdx > -1 Then
                selectedValue = Me.CodeLabels.GetValue(selectedValueIdx).ToString
            End If
            cell.CssClass = NotAllowedValueKey
            cell.Text = "<nobr>" & selectedValue & "</nobr>"
        End If
    End Sub

    ''' <summary>
    ''' Builds the Move Up button, where targettableIdx is the moveBy passed to movePriorityRow; for
    ''' item 4 the click runs movePriorityRow(4,-1,...).
    ''' </summary>
    Private Function showItemOrder(ByVal buttonLabel As String, ByVal item As Integer, ByVal targettableIdx As Integer) As String
        ' Generate button to move the row
        Dim sortEvent As New System.Text.StringBuilder(200)
        sortEvent.Append("<INPUT type=button class=minifunctionbutton")
        sortEvent.Append(" value=""" + buttonLabel + """")
        sortEvent.Append(" onclick=""movePriorityRow(" + item.ToString + "," + targettableIdx.ToString + ",'" + Me.ControlId + "'," + Me.ControlId + "CodeArray);""")
        sortEvent.Append(">")
        showItemOrder = sortEvent.ToString
    End Function

    ''' <summary>
    ''' Builds the position dropdown, leaving out option 1 when the top row is pinned and the last
    ''' option when the bottom row is pinned. onchange turns the selected index back into a move
    ''' distance by adding loopCountStart, the number of the first option. For example, with the top
    ''' pinned, row 4 choosing option "2" has index 0, so moveBy is 0-4+2 = -2 and the target is row
    ''' 2.
    ''' </summary>
    Private Function showItemOrder(ByVal currentItem As Integer, ByVal totalItems As Integer, ByVal prmTopMost As Boolean, ByVal prmBottomMost As Boolean) As String
        Dim loopCount As Integer
        Dim selectEvent As New System.Text.StringBuilder(200)
        Dim loopCountStart As Integer = 1
        If prmTopMost Then
            loopCountStart = 2
        End If
        selectEvent.Append("<SELECT id=""selMove" & Me.ControlId & currentItem & """ class=""" & ValueKey & """ onchange=""movePriorityRow(" & currentItem & ",(this.selectedIndex-" & currentItem & "+" & loopCountStart.ToString & "),'" & Me.ControlId & "'," & Me.ControlId & "CodeArray);"">")
        For loopCount = 1 To totalItems
            If Not (loopCount = 1 And prmTopMost) And Not (loopCount = totalItems And prmBottomMost) Then
                selectEvent.Append(ControlChars.CrLf & ControlChars.Tab & "<OPTION value=""" & loopCount & """")
                If loopCount = currentItem Then
                    selectEvent.Append(" selected")
                End If
                selectEvent.Append(">" & loopCount & "</OPTION>")
            End If
        Next
        selectEvent.Append(ControlChars.CrLf & "</SELECT>")
        showItemOrder = selectEvent.ToString
    End Function

    '   Shows the add item controls
    Protected Sub AddBulkAddRow(ByVal prmTable As System.Web.UI.WebControls.Table)
        Dim savePriorities As System.Web.UI.WebControls.Button
        Dim loopCell As System.Web.UI.WebControls.TableCell
        Dim loopRow As New System.Web.UI.WebControls.TableRow
        prmTable.Rows.Add(loopRow)
        loopRow.CssClass = ValueKey
        loopCell = New System.Web.UI.WebControls.TableCell
        loopCell.VerticalAlign = System.Web.UI.WebControls.VerticalAlign.Top
        loopCell.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Right
        loopRow.Cells.Add(loopCell)
        loopCell.CssClass = NotAllowedValueKey
        Dim addMessage As New System.Web.UI.WebControls.Literal
        addMessage.Text = "<br/><nobr>Bulk Add New Items</nobr><br/><nobr>Enter One per line</nobr><br/><br/>"
        loopCell.Controls.Add(addMessage)
        loopCell.ColumnSpan = 2
        savePriorities = New System.Web.UI.WebControls.Button
        savePriorities.Text = Me.AddButtonText
        loopCell.Controls.Add(savePriorities)
        savePriorities.CssClass = "screenfunctionbutton"
        savePriorities.ID = "priorityaddnew_" + Me.ControlId + "_" + Me.pSubtableCount.ToString
        savePriorities.UseSubmitBehavior = True
        loopCell = New System.Web.UI.WebControls.TableCell
        loopCell.CssClass = NotAllowedValueKey
        loopCell.VerticalAlign = System.Web.UI.WebControls.VerticalAlign.Top
        loopRow.Cells.Add(loopCell)
        Dim txtAddValues As New System.Web.UI.WebControls.TextBox
        txtAddValues.TextMode = System.Web.UI.WebControls.TextBoxMode.MultiLine
        txtAddValues.Height = New System.Web.UI.WebControls.Unit(3, System.Web.UI.WebControls.UnitType.Cm)
        txtAddValues.Width = GetWidth()
        txtAddValues.ID = "priorityAddValues_" + Me.ControlId + "_" + Me.pSubtableCount.ToString
        txtAddValues.Columns = 100
        txtAddValues.Rows = 5
        txtAddValues.Text = Me.pAdditionalValues
        ' View state is off, so the text shown comes only from pAdditionalValues, which
        ' HandlePostBack clears after adding items.
        txtAddValues.EnableViewState = False
        loopCell.Controls.Add(txtAddValues)
        loopCell = New System.Web.UI.WebControls.TableCell
        loopCell.VerticalAlign = System.Web.UI.WebControls.VerticalAlign.Top
        loopCell.CssClass = NotAllowedValueKey
        loopRow.Cells.Add(loopCell)
    End Sub

#End Region

#Region  " CLASS PROPERTIES"

    Public Function GetItems() As EntityList
        Return Items
    End Function
    ''' <summary>
    ''' Replaces the list without the pruning of empty descriptions that the constructors perform.
    ''' </summary>
    Public Sub SetItems(ByVal value As EntityList)
        Items = value
    End Sub

#End Region

#Region " Nested Classes "

    ''' <summary>
    ''' Orders DataFieldBase items by their source tag compared upper-cased, reversed when built
    ''' with prmSortUp set to False. Any pair that is not two DataFieldBase items compares as equal.
    ''' </summary>
    Private NotInheritable Class DescriptionComparer
        Implements System.Collections.IComparer

        Private blnSortDirection As Boolean = True
        Public Sub New(ByVal prmSortUp As Boolean)
            Me.blnSortDirection = prmSortUp
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements System.Collections.IComparer.Compare

            ' Compare items by description and ignore all other objects
            Compare = 0
            If (TypeOf (x) Is DataFieldBase) And (TypeOf (y) Is DataFieldBase) Then

                ' Get the Text to be compared
                Dim ItemX As DataFieldBase = x
                Dim valueX As String = ItemX.GetRecord.GetSourceTag.ToUpper
                Dim ItemY As DataFieldBase = y
                Dim valueY As String = ItemY.GetRecord.GetSourceTag.ToUpper
                ' String.Compare here is culture-sensitive; the ToUpper calls above make case
                ' irrelevant to the order.
                Compare = String.Compare(valueX, valueY)
                If Not blnSortDirection Then
                    Compare = -Compare
                End If

            End If
        End Function

    End Class

#End Region

End Class
