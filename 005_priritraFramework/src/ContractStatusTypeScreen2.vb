''' <summary>
''' User interface for the Contract Status Type maintenance screen.
''' </summary>
''' <remarks>This represents the UI elements only, not the data that is being edited.</remarks>
Friend NotInheritable Class ContractStatusTypeScreen2
    Inherits EditScreen

    ''True if the Contract Status Type is fixed and cannot be edited.
    Protected _isReadOnly As Boolean
    ''The restricted business units that this user can use.
    Protected _restrictedBusUnits As BusUnitList

    ''' <summary>
    ''' Create the UI for a Contract Status Types screen.
    ''' </summary>
    ''' <param name="objNode">The data being edited.</param>
    ''' <param name="objSession">The current session.</param>
    ''' <param name="objParent">The parent screen.</param>
    ''' <param name="fcMode">The mode of the screen being constructed.</param>
    Public Sub New(ByVal objNode As DataNode, _
                   ByVal objSession As SessionContext, _
                   ByVal objParent As ScreenBase, _
                   ByVal fcMode As ScreenMode)

        MyBase.New(objNode, objSession, objParent, fcMode)
        ShowToolbar = False
    End Sub

    ''' <summary>
    ''' Detail actions do nothing on this screen.
    ''' </summary>
    Protected Overrides Sub ProcessDetailAction(ByVal objPage As System.Web.HttpRequest, _
                                                ByVal strAction As String, _
                                                ByVal strKey As String, _
                                                ByVal strValue As String)
    End Sub

    ''' <summary>
    ''' Draw the web screen for a Contract Status Type Maintenance screen (view, edit or add).
    ''' </summary>
    Public Overrides Sub InitializeScreen()
        Const THELABEL As String = "Description"
        Dim strField As String = DataNode.QualifyWithHash("cm_status_type", "status_descr")
        AddField(New TextFieldControl(THELABEL, strField, Record, True, 50, Session, Me))

        ' The business unit field is only offered in the enterprise edition.
        If Session.Policy.IsEnterpriseEdition() Then
            'Create a list of the restricted business Units that this user can add.
            Dim sURL As String = ""
            ' The access key is looked up by a URL built from the screen mode. Any other mode
            ' leaves sURL empty.
            Select Case DefaultMode
                Case ScreenMode.CreateNew
                    sURL = Definition.GetNamespacedName() & "/locks/Add"
                Case ScreenMode.DisplayOnly
                    sURL = Definition.GetNamespacedName() & "/locks/View"
                Case ScreenMode.Edit
                    sURL = Definition.GetNamespacedName() & "/locks/Edit"
            End Select
            _restrictedBusUnits = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), _
                                                  Session.Options.GetValidLists(sURL, ""), SecurityGroup.GroupScope.None)
            ' The user restriction and the default group exclusion are applied before Load, so the
            ' loaded list already omits those units.
            _restrictedBusUnits.AddLimitingExpression(Session.Options, True)
            _restrictedBusUnits.ExcludeDefaultGroup()
            _restrictedBusUnits.Load()

            AddField(New SelectionField("Business Unit", _
                                        DataNode.QualifyWithHash("cm_status_type", "bus_unit_id"), _
                                        Record, True, _restrictedBusUnits, Session, Me))
        End If
        AddField(New EditableField("Help Text", DataNode.QualifyWithHash("cm_status_type", "status_type_help"), Record, True, 0, Session, Me))

        ' Stored codes O, C and X show as Open, Closed and Cancelled. The field is editable only
        ' when OnInitialize did not mark the status type as fixed.
        AddField(New SelectionField("Internal Code", _
                                    DataNode.QualifyWithHash("cm_status_type", "system_code"), _
                                    Record, Not _isReadOnly, _
                                    New String() {"O", "C", "X"}, _
                                    New String() {"Open", "Closed", "Cancelled"}, Session, Me))
    End Sub

    ''' <summary>
    ''' Get the title of this screen.
    ''' </summary>
    ''' <returns>The title of this screen.</returns>
    Public Overrides Function GetScreenTitle() As String
        Return "Contract Status Type Maintenance Screen"
    End Function

    ''' <summary>
    ''' Can this record be deleted?
    ''' </summary>
    ''' <returns>True if the record can be deleted.</returns>
    Public Overrides Function IsDeleteAllowed() As Boolean
        ' Fixed status types can be edited in part but never deleted.
        Return Not _isReadOnly
    End Function

    ''' <summary>
    '''  Only run this query once: determine if the record is fixed or not.
    ''' </summary>
    Protected Overrides Sub OnInitialize()
        ' A record without status_type_id, such as a new one, keeps _isReadOnly at its default of
        ' False.
        If Record.HasNamedValue("status_type_id") Then
            ' Ids 1, 2 and 3 are the primary statuses. They lock the internal code and block
            ' deletion.
            Select Case CInt(Record.GetRawValue("status_type_id"))
                ' Primary Statuses not editable
                Case 1, 2, 3
                    _isReadOnly = True
                Case Else
                    _isReadOnly = False
            End Select
        End If
    End Sub
End Class
