Imports priritra.Framework.ConfigurationManager

''' <summary>
''' Class representing the details of a configuration setting
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class XmlConfigSetting
    Inherits ConfigSetting
    ''' <summary>
    ''' Group and source are kept because getNewConfigKey needs both to build the licence key.
    ''' </summary>
    Protected SettingGroup As String
    Protected ParentNode As SettingSource


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="group"></param>
    ''' <param name="index"></param>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal source As SettingSource, ByVal group As String, ByVal index As Integer, ByVal node As Xml.XmlNode)
        MyBase.New(True)
        Me.ParentNode = source
        Me.SettingGroup = group
        ' Child element names match in any case. Unknown children are ignored, a repeated child
        ' overwrites the earlier one, and a missing child leaves that part unset.
        For Each cx As System.Xml.XmlNode In node.ChildNodes
            Select Case cx.Name.ToUpper
                Case "NAME"
                    Me.SettingName = cx.InnerText
                Case "VALUE"
                    Me.SettingValue = cx.InnerText
                Case "KEY"
                    Me.SettingKey = cx.InnerText
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="group"></param>
    ''' <param name="nameText"></param>
    ''' <param name="valueText"></param>
    ''' <param name="keyText"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal source As SettingSource, ByVal group As String, ByVal nameText As String, ByVal valueText As String, ByVal keyText As String)
        MyBase.New(True)
        Me.ParentNode = source
        Me.SettingGroup = group
        Me.SettingName = nameText
        Me.SettingValue = valueText
        Me.SettingKey = keyText
    End Sub

    ''' <summary>
    ''' Returns setting name as string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Name As String
        Get
            Return Me.SettingName
        End Get
    End Property


    ''' <summary>
    ''' Returns a new ConfigKey for this Setting
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getNewConfigKey() As ConfigKey
        ' The key is built from group, the source's Value and the name, so ParentNode must be set.
        ' Value and key are copied after construction.
        Dim cx As New LicenceValidator(Me.SettingGroup, Me.ParentNode.Value, Me.SettingName)
        cx.KeyPartFour = Me.SettingValue
        cx.LicenceKey = Me.SettingKey
        Return cx
    End Function

    ''' <summary>
    ''' The unique identifier for this Setting
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property Key() As String
        Get
            Return MyBase.Key
        End Get
        Set(ByVal value As String)
            ' SettingKey must be assigned first, because getNewConfigKey reads it into LicenceKey.
            ' Swapping these lines would build the controller with the old key.
            Me.SettingKey = value
            Me.AuthorisationController = Me.getNewConfigKey()
        End Set
    End Property

    ''' <summary>
    ''' Returns the source of this Setting
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParentNode() As SettingSource
        Return Me.ParentNode
    End Function

    ''' <summary>
    ''' Returns the group name of this Setting
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSettingGroup() As String
        Return Me.SettingGroup
    End Function


End Class
