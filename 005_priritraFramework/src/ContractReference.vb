''' <summary>
''' A keyed reference to another record. PopulateKeyAndDescription stores an id prefix with the
''' other node's path, and a description prefix with its source tag, each both joined and as
''' separate parts. Example: the prefix "ct" and the path "17" give Key "ct17", IdPrefix "ct" and
''' IdValue "17". The getters read these values back. Key is the only path part, and FullDescription
''' is the source tag, so the joined values identify and label the reference.
''' </summary>
Friend NotInheritable Class ContractReference
  Inherits DataNode

  Private msKey As String
  Private moValue As Object

  Friend Sub New(ByVal poApp As DbConnectionSettings)

    MyBase.New(poApp, False)

  End Sub
  Friend Sub PopulateKeyAndDescription(ByVal roCurrentColumn As DataNode, ByVal psIdPrefix As String, ByVal psDescriptionPrefix As String)
    ' GetPath and GetSourceTag are each called twice, once for the joined value and once for the
    ' separate part.
    SetValue("Key", psIdPrefix & roCurrentColumn.GetPath())
    SetValue("IdPrefix", psIdPrefix)
    SetValue("IdValue", roCurrentColumn.GetPath())
    SetValue("FullDescription", psDescriptionPrefix & roCurrentColumn.GetSourceTag())
    SetValue("DescriptionPrefix", psDescriptionPrefix)
    SetValue("DescriptionValue", roCurrentColumn.GetSourceTag())
  End Sub
  ''' <summary>
  ''' The item name and kind are both empty strings.
  ''' </summary>
  Protected Overrides Function GetItemName() As String

    GetItemName = ""

  End Function

  Public Overrides Function GetKind() As String

    Return ""

  End Function

  Public Overrides Function GetSourceTag() As String
    Return GetText("FullDescription")
  End Function

  Public Overrides Function GetPathParts() As String()

    Dim rosKeyColumns(0) As String

    rosKeyColumns(0) = "Key"
    GetPathParts = rosKeyColumns

  End Function

  Public Function GetKey() As String
    GetKey = GetText("Key")
  End Function
  Public Function GetIdValue() As String
    GetIdValue = GetText("IdValue")
  End Function
  Public Function GetIdPrefix() As String
    GetIdPrefix = GetText("IdPrefix")
  End Function
  Public Function GetDescriptionValue() As String
    GetDescriptionValue = GetText("DescriptionValue")
  End Function
  Public Function GetDescriptionPrefix() As String
    GetDescriptionPrefix = GetText("DescriptionPrefix")
  End Function
End Class
