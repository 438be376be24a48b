Imports System.Xml

''' -----------------------------------------------------------------------------
''' <summary>A property that holds a keyed collection of child properties.
''' The collection can be written to and read back from XML.</summary>
''' -----------------------------------------------------------------------------
'''<exclude/>
Friend NotInheritable Class PropertyCollection
	Inherits EntityField

	Public Sub New(ByVal strName As String)
		MyBase.New(strName, New Collection)
	End Sub 'New

	Public Sub New(ByVal objOM As DbConnectionSettings, ByVal xnData As XmlNode)
		MyBase.New(objOM, xnData)
	End Sub 'New

	Public Sub AddProperty(ByVal pProperty As EntityField)
		' Collection.Add throws on a duplicate key, so any old entry is removed first; re-adding a
		' name replaces it and moves it to the end of the order.
		RemoveProperty(pProperty.FieldName)
		Items().Add(pProperty, pProperty.FieldName)
	End Sub 'AddProperty

	Public Sub RemoveProperty(ByVal strPropName As String)
		If HasProperty(strPropName) Then
			Items().Remove(strPropName)
		End If
	End Sub 'RemoveProperty

	Public Function GetProperty(ByVal strPropName As String) As EntityField
		' The Collection indexer throws for an unknown key rather than returning Nothing; check
		' HasProperty first when the name may be absent.
		Return CType(Items()(strPropName), EntityField)
	End Function

	''' <summary>
	''' Returns true if the passed property exists in this collection.
	''' </summary>
	''' <param name="strPropName">Property name to check.</param>
	''' <returns></returns>
	Public Function HasProperty(ByVal strPropName As String) As Boolean
		' Lookup by key throws when the key is missing, so any exception here is read as "not
		' present".
		Try
			Dim objProperty As Object = Items()(strPropName)
			Return True
		Catch e As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns true if the collection contains a text property with the specified value.
	''' </summary>
	''' <param name="pStringValue">Property value to check.</param>
	''' <returns></returns>
	Public Function HasNamedValue(ByVal pStringValue As String) As Boolean
		Dim pProperty As EntityField
		Dim blnRetVal As Boolean

		blnRetVal = False
		For Each pProperty In Items()
			' Only TextProperty items whose value is a String can match; every item is checked,
			' even after a match is found.
			If TypeOf pProperty Is TextProperty And TypeOf pProperty.GetValue() Is String AndAlso CStr(pProperty.GetValue()) = pStringValue Then
				blnRetVal = True
			End If
		Next pProperty

		Return blnRetVal
	End Function

	''' <summary>
	''' Remove any text properties with value equal to the passed string.
	''' </summary>
	''' <param name="pStringValue"></param>
	''' <remarks>
	''' </remarks>
	Public Sub RemoveNamedValue(ByVal pStringValue As String)
		Dim pProperty As EntityField

		For Each pProperty In Items()
			' Only TextProperty items are compared; other property kinds are never removed here.
			If TypeOf pProperty Is TextProperty Then
				If CType(pProperty.GetValue(), String) = pStringValue Then
					Items().Remove(pProperty.FieldName)
				End If
			End If
		Next pProperty
	End Sub 'RemoveNamedValue

	Public Overloads Overrides Function ToXmlNode() As XmlNode
		Dim xdDoc As New XmlDocument
		Dim xnData As XmlNode
		Dim pAttribObjectType As XmlAttribute
		Dim pProperty As EntityField

		' The element's local name is the last token of FieldName, and its namespace URI is the
		' full FieldName, which LoadFromXml reads back as the name.
		xnData = xdDoc.AppendChild(xdDoc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))
		' DMPropertyType records the runtime type name of this collection.
		pAttribObjectType = xdDoc.CreateAttribute("DMPropertyType")
		pAttribObjectType.InnerText = Me.GetType.ToString
		xnData.Attributes.Append(pAttribObjectType)

		For Each pProperty In Items()
			' Each child builds its own node under xnData, so nested collections recurse.
			xnData.AppendChild(pProperty.AppendXmlTo(xnData))
		Next pProperty

		Return xnData
	End Function 'ToXmlNode

	Public Overloads Overrides Function AppendXmlTo(ByVal xnParent As XmlNode) As XmlNode
		Dim xdDoc As XmlDocument
		Dim xnData As XmlNode
		Dim pAttribObjectType As XmlAttribute
		Dim pProperty As EntityField

		xdDoc = xnParent.OwnerDocument
		' The node is created in the parent's owner document so it can be attached under xnParent.
		xnData = xnParent.AppendChild(xdDoc.CreateNode(XmlNodeType.Element, DataNode.GetLastToken(FieldName), FieldName))
		pAttribObjectType = xnParent.OwnerDocument.CreateAttribute("DMPropertyType")
		pAttribObjectType.InnerText = Me.GetType.ToString
		xnData.Attributes.Append(pAttribObjectType)

		For Each pProperty In Items()
			xnData.AppendChild(pProperty.AppendXmlTo(xnData))
		Next pProperty

		Return xnData
	End Function 'AppendXmlTo

	Public Overloads Overrides Sub LoadFromXml(ByVal objOM As DbConnectionSettings, ByVal xnData As XmlNode)
		Dim objChildNode As XmlNode

		' FieldName comes from the namespace URI written by ToXmlNode/AppendXmlTo, not from the
		' element name.
		FieldName = xnData.NamespaceURI
		SetValue(New Collection)

		For Each objChildNode In xnData.ChildNodes
			' Every child must be an element with a DMPropertyType attribute; a type name not
			' listed below is skipped.
			Select Case objChildNode.Attributes("DMPropertyType").InnerText
				Case "DMPropertyString"
					AddProperty(New TextProperty(objOM, objChildNode))
				Case "DMPropertyCollection", GetType(PropertyCollection).ToString
					AddProperty(New PropertyCollection(objOM, objChildNode))
				Case "DMPropertyInteger"
					AddProperty(New XmlFieldValue(objOM, objChildNode))
				Case "DMPropertyList"
					AddProperty(New XmlBackedProperty(objOM, objChildNode))
			End Select
		Next objChildNode

	End Sub 'LoadFromXml

	''' <summary>
	''' The field's value is the keyed Collection itself, keyed by each child's FieldName.
	''' </summary>
	Public Function Items() As Collection
		Return CType(GetValue(), Collection)
	End Function

	Public Overloads Overrides Function CloneForParent(ByVal objParent As DataNode) As EntityField
		Dim pClone As New PropertyCollection(FieldName)
		Dim pProperty As EntityField

		For Each pProperty In Items()
			' A value the parent already holds under the same name takes the place of this
			' collection's own child in the clone.
			If objParent.HasValue(pProperty.FieldName) Then
				pClone.AddProperty(objParent.FindItem(pProperty.FieldName, False).CloneForParent(New ObjectDefinition(objParent.Owner, objParent.GetName2())))
			Else
				pClone.AddProperty(pProperty.CloneForParent(objParent))
			End If
		Next pProperty

		Return pClone
	End Function 'CloneForParent

	''' <summary>
	''' Returns the collection's text as a quoted SQL literal.
	''' </summary>
	''' <param name="objMetadataType"></param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	Public Overrides Function BuildValueText(ByVal objMetadataType As DataNode) As String
		Dim strRaw As String
		Dim strEscaped As String

		strRaw = Me.ToString
		' Single quotes are doubled so the text stays one SQL literal, e.g. it's becomes 'it''s'.
		strEscaped = strRaw.Replace("'", "''")
		Return "'" & strEscaped & "'"
	End Function
End Class 'PropertyCollection
