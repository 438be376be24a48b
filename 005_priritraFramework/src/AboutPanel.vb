Imports System.Web.UI.WebControls

Friend NotInheritable Class AboutPanel
    Inherits ScreenBase

    Public Sub New(ByVal previous As ScreenBase, ByVal context As SessionContext)
        MyBase.New(previous, context)
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal container As WebControl)
        ' The spacer row has no cells and sits above the first detail row.
        Dim details As New Table()
        container.Controls.Add(details)
        Dim spacerRow As New TableRow()
        details.Rows.Add(spacerRow)
        addRow(details, "Application", Session.Policy.GetSourceTag())
        addRow(details, "Version", Session.Policy._appVersion.version())
        ' The release date uses the session culture's short date pattern, but the culture rows
        ' below read the current thread's cultures, so the two can differ.
        addRow(details, "Version Release Date", Session.Policy._appVersion.dateReleased().ToString(Session.Culture.DateTimeFormat.ShortDatePattern))
        addBlankRow(details)
        addRow(details, "Licencee", Session.Policy._configController.getSetting("CLIENTNAME").Value)
        addRow(details, "Licencee Code", Session.Policy._configController.getSetting("CLIENTCODE").Value)
        ' CType throws InvalidCastException if the stored setting, or the controller it returns,
        ' is not of the expected type, so this screen depends on the licence setting having this
        ' shape.
        Dim licenceSetting As ProductLicenceSetting = CType(Session.Policy._configController.getSetting("PRODUCTLICENCE"), ProductLicenceSetting)
        Dim licence As LicenseKey = CType(licenceSetting.getAuthorisationController(), LicenseKey)
        addRow(details, "Licence valid until", licence.GetExpiryText())
        addBlankRow(details)
        addRow(details, "Current User Name", Session.Options.GetSourceTag())
        addRow(details, "Current User ID", Session.Caption)
        addRow(details, "Current Database", Session.GetCurrentConnection().Name)
        addRow(details, "Database Version", Session.Policy.GetDatabaseVersion())
        addRow(details, "Current Culture", System.Threading.Thread.CurrentThread.CurrentCulture.DisplayName)
        addRow(details, "Current UI Culture", System.Threading.Thread.CurrentThread.CurrentUICulture.DisplayName)
        addBlankRow(details)
        addLinkRow(details, "Contact Details", "http://www.samplesoftware.example", "http://www.samplesoftware.example")
        addLinkRow(details, "", "info@samplesoftware.example", "mailto:info@samplesoftware.example")
        addBlankRow(details)
        addLinkRow(details, "Support", "http://www.samplesoftware.example/support", "http://www.samplesoftware.example/support")
        addBlankRow(details)
        ' Cell Text is written as markup, so "&copy;" renders as the symbol.
        addRow(details, "Copyright", "Copyright &copy; Sample Software Ltd 2009, All Rights Reserved.")
        addRow(details, "", "Portions Copyright &copy; Partner Systems Ltd 2003-2009. All Rights Reserved.")
        addRow(details, "", "Portions Copyright &copy; ComponentOne, LLC 1991-2009. All Rights Reserved.")
        Dim cell As TableCell
        ' The first cell always holds the Environment button, and its event name "environment" is
        ' the one ProcessEvent matches.
        Dim buttonRow As New TableRow()
        details.Rows.Add(buttonRow)
        cell = New TableCell()
        buttonRow.Cells.Add(cell)
        cell.Controls.Add(New ScreenFunctionButton("Environment", "View system and environmental settings", "environment", ""))
        ' The second cell, for returning, is added only when IsNested() is true.
        If IsNested() Then
            cell = New TableCell()
            buttonRow.Cells.Add(cell)
            cell.Controls.Add(New ReturnToPreviousItem())
        End If
    End Sub

    Private Sub addBlankRow(ByVal details As Table)
        addRow(details, "", "")
    End Sub

    ''' <summary>
    ''' Builds one row with a title cell and a value cell, and writes both texts as markup.
    ''' </summary>
    Private Sub addRow(ByVal details As Table, ByVal title As String, ByVal value As String)
        Dim row As New TableRow()
        details.Rows.Add(row)
        Dim titleCell As New TableCell()
        row.Cells.Add(titleCell)
        ' Empty text becomes "&nbsp;" so the cell still renders. Only non-empty cells get a style
        ' class.
        If title = "" Then
            titleCell.Text = "&nbsp;"
        Else
            titleCell.CssClass = "editfieldtitle"
            titleCell.Text = title
        End If
        Dim valueCell As New TableCell()
        row.Cells.Add(valueCell)
        If value = "" Then
            valueCell.Text = "&nbsp;"
        Else
            valueCell.CssClass = "editnotallowedfieldvalue"
            valueCell.Text = value
        End If
    End Sub

    ''' <summary>
    ''' Unlike addRow, this always gives both cells their style class, even when the title is empty
    ''' as in the email row. The value becomes an anchor that opens in a new window through target
    ''' "_blank".
    ''' </summary>
    Private Sub addLinkRow(ByVal details As Table, ByVal title As String, ByVal linkText As String, ByVal url As String)
        Dim row As New TableRow()
        details.Rows.Add(row)
        Dim titleCell As New TableCell()
        row.Cells.Add(titleCell)
        titleCell.CssClass = "editfieldtitle"
        titleCell.Text = title
        Dim valueCell As New TableCell()
        row.Cells.Add(valueCell)
        valueCell.CssClass = "editnotallowedfieldvalue"
        valueCell.Text = "<a href=""" & url & """ target=""_blank"">" & linkText & "</a>"
    End Sub

    ''' <summary>
    ''' Only the event name is read; request, response, argument and value are ignored, and any
    ''' other event name does nothing.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal eventName As String, ByVal argument As String, ByVal value As String)
        Dim action As String = eventName
        If action = "return" Then
            NavigateBack()
        ElseIf action = "environment" Then
            Session.SetTemplate(New EnvironmentSettingsScreen(Me, Session))
        End If
    End Sub

    ''' <summary>
    ''' The title reuses the same source tag that the Application row shows.
    ''' </summary>
    Public Overrides Function GetScreenTitle() As String
        Return "About " & Session.Policy.GetSourceTag()
    End Function
End Class
