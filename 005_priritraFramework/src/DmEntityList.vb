' Record wrapper whose table name is supplied by the caller and whose inner record is an
' ObjectDefinition. It can be built empty, from a data reader or from an XML element, or given its
' record later through SetEntity. Its key name is whatever is held in Caption.
Imports System.Xml

Friend NotInheritable Class DmEntityList
  Inherits DataFieldBase

  Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pName As String, ByVal pData As IDataReader)
    MyBase.New(pDB, pName, pData)
  End Sub

  Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pName As String)
    MyBase.New(pDB, pName)
  End Sub

  ''' <summary>
  ''' Only "listkey" and "dmentity" children are read; others are ignored, and if a name repeats,
  ''' the last one wins.
  ''' </summary>
  Public Sub New(ByVal pDB As DbConnectionSettings, ByVal pName As String, ByVal pNode As XmlNode)
    MyBase.New(pDB, pName)
    For Each lChild As XmlNode In pNode.ChildNodes
      Select Case lChild.Name
        Case "listkey"
          ' The child's namespace URI is kept as Caption, which GetKeyName then returns as the
          ' key.
          Caption = lChild.NamespaceURI
        Case "dmentity"
          Record = New ObjectDefinition(Connection, lChild)
      End Select
    Next
  End Sub

  Protected Overrides Function CreateEmptyRecord() As DataNode
    ' New records use FieldName, the table name given to the constructor, as their type.
    Return New ObjectDefinition(Connection, FieldName)
  End Function

  Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
    Return New ObjectDefinition(Connection, FieldName, dataReader)
  End Function

  Public Overrides Function GetKeyName() As String
    Return Caption
  End Function

  Friend Sub SetEntity(ByVal pEntity As ObjectDefinition)
    Record = pEntity
  End Sub

End Class
