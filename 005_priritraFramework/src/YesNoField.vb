Imports System.Web.UI.WebControls

''' <summary>
''' Edit field that converts its value of 'Y' or 'N' from the database to more descriptive strings
''' </summary>
Friend Class YesNoField
    Inherits EditField

    ''' <summary>
    ''' Stored "Y" shows this label and any other value shows the no label; SetLabels replaces both.
    ''' </summary>
    Protected _yesLabel As String = "Yes"
    Protected _noLabel As String = "No"

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="aTableAndColNm">Name of Table and column that this field is bound to, separated by dot</param>
    ''' <param name="aAlias">Descriptive name of this database column, as desired for displaying to the user</param>
    ''' <param name="aCanView">Indicates if the current user has sufficient access rights to view this field</param>
    Public Sub New(ByVal aTableAndColNm As String, ByVal aAlias As String, ByVal aDataNode As DataNode, _
        ByVal aCanView As Boolean, ByVal aSession As SessionContext, ByVal aScreen As ScreenBase)
        MyBase.New(aTableAndColNm, aAlias, aDataNode, aCanView, aSession, aScreen)
    End Sub

    ''' <summary>
    ''' Reads the form key "edit_" plus the column name. If that key was not posted, the entity
    ''' keeps its old value. Choosing the placeholder posts "" and stores "".
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal httpRequest As System.Web.HttpRequest)

        Dim form As System.Collections.Specialized.NameValueCollection
        Dim objVal As Object

        form = httpRequest.Form

        objVal = form("edit_" & ColumnName)
        If objVal IsNot Nothing Then Entity.SetItemValue(ColumnName, objVal)

    End Sub

    Public Overrides Sub ApplyStyle(ByVal aControlContainer As System.Web.UI.WebControls.WebControl)
        Dim lit As Literal

        lit = New Literal
        lit.Text = "<span class=" & NotAllowedValueKey & "><nobr>" & _
            GetDisplayText(Entity.GetItemValue(ColumnName).ToString()) & "</nobr></span>"
        aControlContainer.Controls.Add(lit)
    End Sub

    Protected Function GetDisplayText(ByVal aText As String) As String

        Dim strReturn As String
        ' The match ignores case, so "y" also shows the yes label. Any other value, including ""
        ' and "N", shows the no label.
        Select Case aText.ToUpper()
            Case "Y" : strReturn = _yesLabel
            Case Else : strReturn = _noLabel
        End Select
        Return strReturn

    End Function

    ' to allow custom values other than "Yes" and "No"
    Public Sub SetLabels(ByVal aOldValueString As String, ByVal aNewValueString As String)

        ' The first argument becomes the yes label and the second the no label, whatever the
        ' parameter names say.
        _yesLabel = aOldValueString
        _noLabel = aNewValueString

    End Sub

    Protected Overrides Sub RenderEditor(ByVal aControlContainer As System.Web.UI.WebControls.WebControl)
        Dim listItem As ListItem
        Dim edtCntrl As System.Web.UI.WebControls.DropDownList
        Dim strYN As String

        edtCntrl = New System.Web.UI.WebControls.DropDownList

        ' This item has an empty value and stays selected when nothing is stored, so the user has
        ' to pick explicitly.
        listItem = New ListItem("Please select a value", "")
        edtCntrl.Items.Add(listItem)

        ' Defaults to "" so that a column with no value preselects neither Y nor N.
        strYN = ""
        If Entity.HasValue(ColumnName) Then strYN = Entity.GetItemValue(ColumnName).ToString()

        ' cases: yes selected, no selected, nothing selected

        listItem = New ListItem(GetDisplayText("Y"), "Y")
        ' Only an exact uppercase "Y" or "N" preselects an item.
        If strYN = "Y" Then listItem.Selected = True
        edtCntrl.Items.Add(listItem)

        listItem = New ListItem(GetDisplayText("N"), "N")
        If strYN = "N" Then listItem.Selected = True
        edtCntrl.Items.Add(listItem)

        edtCntrl.Width = Me.GetWidth()

        edtCntrl.CssClass = ValueKey
        AssignControlId(edtCntrl, Me.ColumnName)
        aControlContainer.Controls.Add(edtCntrl)
    End Sub
End Class
