''' <summary>
''' Base for edit screens that carry a title and a field name and can be rebound to another record.
''' BindRecord swaps in a new definition, wraps it in an ObjectDefinition and rebuilds sections and
''' the screen. ResetState returns to the mode captured at construction and clears messages.
''' Subclasses fill in the OnReturned and OnCancelled hooks, and reports are switched off.
''' </summary>
Friend MustInherit Class NamedFormBase
    Inherits EditScreen

    Protected FieldName As String
    Protected Title As String

    Public Sub New(ByVal strRelatedTo As String, ByVal strCreateButtonId As String, ByVal eCurRow As DataNode, ByVal ePageParams As SessionContext, ByVal ePanel As EditScreen)
        MyBase.New(eCurRow, ePageParams, ePanel, ePanel.Mode)

        ' DefaultMode keeps the starting mode so ResetState can restore it later.
        Me.DefaultMode = ePanel.Mode

        ' The create-button id becomes FieldName, and the related-to text becomes the title
        ' returned by GetScreenTitle.
        Me.FieldName = strCreateButtonId
        Me.Title = strRelatedTo
    End Sub

    Public Sub New(ByVal strRelatedTo As String, ByVal strCreateButtonId As String, ByVal eCurRow As DataNode, ByVal ePageParams As SessionContext, ByVal parentScreen As ScreenBase, ByVal eActionStatus As ScreenMode)
        MyBase.New(eCurRow, ePageParams, parentScreen, eActionStatus)

        Me.DefaultMode = eActionStatus

        Me.FieldName = strCreateButtonId
        Me.Title = strRelatedTo
    End Sub

    Public Sub AssignForm(ByVal parentScreen As ScreenBase)
        Me.Parent = parentScreen
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return Title
    End Function

    Public Function GetFieldName() As String
        Return FieldName
    End Function

    Public Sub BindRecord(ByVal einstRow As DataNode)
        Me.Definition = einstRow
        Me.Record = New ObjectDefinition(Definition)
        ' Sections are reset before InitializeScreen so the screen is rebuilt from the newly bound
        ' record.
        Me.ResetSections()
        Me.InitializeScreen()
    End Sub

    Public Sub ResetState()
        Me.Mode = DefaultMode
        Me.Messages = New ItemCollection()
    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal httpreq As System.Web.HttpRequest, ByVal strKey As String, ByVal strValue As String, ByVal strExtra As String)
    End Sub

    Public Overridable Function GetColumnNames() As String()
        Dim sb As New System.Text.StringBuilder(1000)
        For Each eRelFld As EditField In Me.GetAllFields()
            If sb.Length = 0 Then
                sb.Append(eRelFld.ColumnName)
            Else
                sb.Append("|" & eRelFld.ColumnName)
            End If
        Next

        ' Names are joined with '|' and split again. With no fields the result is an array holding
        ' one empty string.
        Return sb.ToString.Split("|".ToCharArray)
    End Function

    Public Overrides Sub NavigateBack()
        MyBase.NavigateBack()
        ' After base navigation, a cancelled form calls OnCancelled and any other return calls
        ' OnReturned.
        If Me.IsCancelled Then
            Me.OnCancelled()
        Else
            OnReturned()
        End If
    End Sub

    Public Overridable Sub OnInitialize2()
    End Sub

    Public Overridable Sub OnReturned()
    End Sub

    Public Overridable Sub OnCancelled()
    End Sub

    Public Overrides Function HasReports() As Boolean
        Return False
    End Function

    Protected Overrides Function CreateReport() As ReportPage
        Return Nothing
    End Function

End Class
