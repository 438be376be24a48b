''' <summary>
''' Shows a list of contracts in edit mode with no selector, in one of two modes that set its title
''' and decide which queries it answers. The constructor passes a title chosen by the mode to the
''' base list and adds View and Edit record columns. BuildGroup then builds five contract value
''' cells for each primary data node. OnDataBound and OnRefresh are empty, and GetFirstContent
''' returns Nothing.
''' </summary>
Friend NotInheritable Class ContractGrid
	Inherits ListViewBase

	''' <summary>
	''' Set once in the constructor and read by OnMatchesDefinition, so the mode cannot change after
	''' construction.
	''' </summary>
	Private m_type As ContractMode

	Public Enum ContractMode
		Child = 0
		Master = 1
	End Enum

	Public Sub New(ByVal sEnclosureType As String, ByVal contractType As ContractMode, ByVal objSource As DataNode, ByVal objContext As SessionContext, ByVal objScreen As ScreenBase)
		' GetTitle has to be Shared because it runs inside the MyBase.New call, before any
		' instance member can be used.
		MyBase.New(sEnclosureType, GetTitle(contractType), objSource, True, True, objContext, objScreen)
		Me._showSelector = False
		Me._isEditMode = True
		m_type = contractType
		Me.NewButtonText = "Change >>>"

		Me.NewButtonWidth = Web.UI.WebControls.Unit.Pixel(150)

		Dim objCustomFunctionItem As ListViewBase.ColumnDefinition

		' View is added before Edit, so the two action columns keep that order.
		objCustomFunctionItem = New ListViewBase.ColumnDefinition("View", "View Contract", "VIEWCONTRACT", True, True, ListViewBase.ColumnKind.ViewRecord)
    Me.AddColumn(objCustomFunctionItem)

    objCustomFunctionItem = New ListViewBase.ColumnDefinition("Edit", "Edit Contract", "EDITCONTRACT", True, True, ListViewBase.ColumnKind.EditRecord)
    Me.AddColumn(objCustomFunctionItem)

  End Sub

  ''' <summary>
  ''' Master mode is titled ChildContracts. Child mode and any other value are titled
  ''' MasterContracts.
  ''' </summary>
  Private Shared Function GetTitle(ByVal contractType As ContractMode) As String
    Select Case contractType
      Case ContractMode.Master : Return EntityList.QualifyListName("ChildContracts")
      Case Else : Return EntityList.QualifyListName("MasterContracts")
    End Select
  End Function

  Protected Overrides Function BuildGroup(ByVal objPrimaryDBO As DataNode, ByVal sSortOrder As String) As Collection
    Dim col As New Collection

    ' The widths 10, 50, 15, 50 and 50 add up to 175. Only Start Date is qualified as virtual; the
    ' other four fields are hash-qualified.
    Dim summaryCol As New ContractValueCell("ID#", DataNode.QualifyWithHash("cm_contract", "contract_id"), objPrimaryDBO, False, 10, Me.Context, Me.Scripts)
    col.Add(summaryCol)

    Dim DateCol As New ContractValueCell("Title", DataNode.QualifyWithHash("cm_contract", "title"), objPrimaryDBO, False, 50, Context, Scripts)
    col.Add(DateCol)

    Dim startDateCol As New ContractValueCell("Start Date", DataNode.QualifyVirtual("cm_contract", "start_date"), objPrimaryDBO, False, 15, Context, Scripts)
    col.Add(startDateCol)

    Dim statusCol As New ContractValueCell("Status", DataNode.QualifyWithHash("cm_contract", "status_type_id"), objPrimaryDBO, False, 50, Context, Scripts)
    col.Add(statusCol)

    Dim typecol As New ContractValueCell("Type", DataNode.QualifyWithHash("cm_contract", "contract_type_id"), objPrimaryDBO, False, 50, Context, Scripts)
    col.Add(typecol)

    Return col
  End Function

  Protected Overrides Function GetFirstContent() As DataNode
    Return Nothing
  End Function

  Protected Overrides Sub OnDataBound()
  End Sub

  Protected Overrides Sub OnRefresh()
  End Sub

  ''' <summary>
  ''' Child mode matches only queries labelled with the master_contract_id field, compared
  ''' case-insensitively. Master mode leaves the Select without returning and defers to the base
  ''' class. Any other mode never matches.
  ''' </summary>
  Protected Overrides Function OnMatchesDefinition(ByVal objQuery As QueryParameters) As Boolean
    Select Case Me.m_type
      Case ContractMode.Child : Return objQuery.Label.ToLower = DataNode.QualifyWithHash("cm_contract", "master_contract_id").ToLower
      Case ContractMode.Master
      Case Else : Return False
    End Select

    Return MyBase.OnMatchesDefinition(objQuery)
  End Function

End Class
