' Holds a typed setting value that is stored as text, using the subclass's FormatValue and
' ParseValue to convert each way. Subclasses shape the editor with InitializeList plus
' AddKeyValue, or with SetDecimalRange. GetValue2 loads and parses the stored text once and caches
' it, and SetValue updates the cache and writes the formatted text back.
#Region "   Class ConvertibleProperty    "

Friend MustInherit Class ConvertibleProperty(Of T0)
  Inherits ConfigurableSetting

#Region "   Variable(s) "

  Private _loaded As Boolean = False
  Private _value As T0 = Nothing

#End Region

#Region "      Constructor(s)      "
  Protected Sub New(ByVal pDatabase As DbConnectionSettings, ByVal pAppId As Integer, ByVal pUserId As Integer, ByVal pSettingCode As String, ByVal pCaption As String)
    MyBase.New(pDatabase, pAppId, pUserId, pSettingCode, pCaption)
  End Sub

#End Region

#Region "   Friend Methods"

#Region "   convert "

  Protected MustOverride Function FormatValue(ByVal a_typeAT As T0) As String

  Protected MustOverride Function ParseValue(ByVal a_stringAT As String) As T0


#End Region

#End Region

#Region "   Protected Methods   "

  Private Sub SetDefault(ByVal a_typeAT As T0)
    DefaultValue = FormatValue(a_typeAT)
    Kind = ConfigurableSetting.SettingKind.Simple
  End Sub

  ''' <summary>
  ''' Must run before AddKeyValue, since it creates the Options list that AddKeyValue appends to.
  ''' </summary>
  Protected Sub InitializeList(ByVal a_typeAT As T0)
    Options = New List(Of KeyValuePair(Of String, String))()
    DefaultValue = FormatValue(a_typeAT)
    Kind = ConfigurableSetting.SettingKind.List
  End Sub

  Protected Sub AddKeyValue(ByVal a_typeAT As T0, ByVal a_stringAT As String)
    Options.Add(New KeyValuePair(Of String, String)(FormatValue(a_typeAT), a_stringAT))
  End Sub

  Protected Sub SetDecimalRange(ByVal pStep As Nullable(Of Decimal), ByVal pMinimum As Nullable(Of Decimal), ByVal pMaximum As Nullable(Of Decimal), ByVal pDecimals As Integer)
    StepValue = pStep
    ' The step doubles as the default; a step with no value gives an empty default string.
    DefaultValue = pStep.ToString()
    Kind = ConfigurableSetting.SettingKind.Numeric
    MinimumValue = pMinimum
    MaximumValue = pMaximum
    DecimalPlaces = pDecimals
  End Sub

#End Region

#Region "   Public Methods  "

  Public Function GetValue2() As T0
    ' _loaded stays True afterwards, so later reads return the cached value without touching
    ' storage.
    If Not _loaded Then
      _value = ParseValue(LoadStoredValue(Database, AppId, UserId, SettingCode))
      _loaded = True
    End If
    Return _value
  End Function

  Public Sub SetValue(ByVal a_typeAT As T0)
    _value = a_typeAT
    StoreValue(Database, AppId, UserId, SettingCode, FormatValue(a_typeAT))
  End Sub

#End Region


End Class

#End Region
