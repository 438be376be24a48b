' Sets the current thread's culture and UI culture from configuration overrides, the browser's
' language list and a list of supported cultures, and records which source decided each one.
' SelectCulture applies the precedence order. SetCulture and SetUICulture store the chosen name,
' apply it to Thread.CurrentThread and record the source text; SetCulture also sets the UI culture
' when none has been chosen yet. ReapplyCultures replays the stored names on whichever thread
' calls it. The value "IIS" is stored and reported but not applied, so the thread keeps its
' existing culture.
Imports System.Configuration
Imports System.Globalization
Imports System.Threading

Friend NotInheritable Class CultureSelector

    ''' <summary>
    ''' Holds the thread's culture as it stands after the last SetCulture, even when that call
    ''' applied nothing.
    ''' </summary>
    Public AppliedCulture As CultureInfo = Nothing
    Public CultureList As String() = New String(-1) {}
    Public CultureSource As String = ""
    Public UICultureSource As String = ""
    Private _culture As String = Nothing
    Private _uiCulture As String = Nothing

    ''' <summary>
    ''' Precedence order: OverrideUICulture, then OverrideCulture, then the first browser language
    ''' that matches a supported culture, then the first supported culture. Example: browser entry
    ''' "EN-gb;q=0.8" with "en-GB" supported is cut to "en-gb", matches case-insensitively, and the
    ''' stored form "en-GB" is applied.
    ''' </summary>
    Public Sub SelectCulture(ByVal browserLanguages As String(), ByVal supportedCultures As String())
        Dim languages As New ArrayList(browserLanguages.Length)
        Dim cultureSet As Boolean = False
        Dim culture As String
        Dim browserCulture As String
        Dim uiCultureSet As Boolean = False
        ' Case-insensitive keys let browser tags match whatever casing the supported list uses.
        ' Hashtable.Add throws if two supported names differ only in case.
        Dim cultureLookup As New Hashtable(StringComparer.CurrentCultureIgnoreCase)

        ' Build the lookup of supported cultures
        For Each culture In supportedCultures
            cultureLookup.Add(culture, culture)
        Next

        ' A configured UI culture takes precedence
        If Not uiCultureSet AndAlso System.Configuration.ConfigurationManager.AppSettings("OverrideUICulture") <> "" Then
            Dim overrideUICulture As String = System.Configuration.ConfigurationManager.AppSettings("OverrideUICulture")
            ' With "IIS", only the source is recorded; uiCultureSet stays False.
            If overrideUICulture = "IIS" Then
                SetUICulture(overrideUICulture, "IIS UI Culture Setting Used")
            Else
                SetUICulture(overrideUICulture, "Override UI Culture Defined")
                uiCultureSet = True
            End If
        End If

        ' A configured culture takes precedence
        If Not cultureSet AndAlso System.Configuration.ConfigurationManager.AppSettings("OverrideCulture") <> "" Then
            Dim overrideCulture As String = System.Configuration.ConfigurationManager.AppSettings("OverrideCulture")
            If overrideCulture = "IIS" Then
                ' "IIS" for the culture records both the culture and the UI culture as "IIS",
                ' leaving the thread settings unchanged.
                SetUICulture(overrideCulture, "IIS UI Culture Setting Used")
                SetCulture(overrideCulture, "IIS Culture Setting Used")
            Else
                SetCulture(overrideCulture, "Override Culture Defined")
            End If
            cultureSet = True
        End If

        ' Otherwise match the browser languages to the supported cultures
        If Not cultureSet Then
            For Each browserCulture In browserLanguages
                ' Drops the quality weight after ";" and lowercases the tag before the lookup.
                browserCulture = browserCulture.Split(";".ToCharArray())(0).ToLower()
                If cultureLookup.ContainsKey(browserCulture) Then
                    SetCulture(cultureLookup(browserCulture).ToString(), "Browser culture matched to server")
                    cultureSet = True
                    Exit For
                End If
                Dim language As String = browserCulture.Split("-".ToCharArray())(0)
                If Not languages.Contains(language) Then
                    languages.Add(language)
                End If
            Next
        End If

        ' Fall back on the first supported culture
        If Not cultureSet And supportedCultures.Length > 0 Then
            SetCulture(supportedCultures(0), "First supported culture selected")
            cultureSet = True
        End If
    End Sub

    ''' <summary>
    ''' The name is stored before it is checked, so "IIS" or an empty name is remembered for
    ''' ReapplyCultures. Only real names are applied to the thread, with user overrides when
    ''' ApplyCustomCultureSettings is "Y". An unknown name makes the CultureInfo constructor throw.
    ''' </summary>
    Public Sub SetCulture(ByVal cultureName As String, ByVal source As String)
        _culture = cultureName
        If Not String.IsNullOrEmpty(cultureName) And cultureName <> "IIS" Then
            Dim useUserOverride As Boolean = System.Configuration.ConfigurationManager.AppSettings("ApplyCustomCultureSettings") = "Y"
            Thread.CurrentThread.CurrentCulture = New CultureInfo(cultureName, useUserOverride)
            ' The UI culture follows the culture only when none was chosen earlier, so a
            ' configured UI override survives a later browser match.
            If String.IsNullOrEmpty(_uiCulture) Then
                SetUICulture(cultureName, source)
            End If
        End If
        AppliedCulture = Thread.CurrentThread.CurrentCulture
        CultureSource = source
    End Sub

    Public Sub SetUICulture(ByVal cultureName As String, ByVal source As String)
        _uiCulture = cultureName
        If Not String.IsNullOrEmpty(cultureName) And cultureName <> "IIS" Then
            Dim useUserOverride As Boolean = System.Configuration.ConfigurationManager.AppSettings("ApplyCustomCultureSettings") = "Y"
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(cultureName, useUserOverride)
        End If
        UICultureSource = source
    End Sub

    ''' <summary>
    ''' Reuses the stored source strings so CultureSource and UICultureSource stay as they were
    ''' first recorded.
    ''' </summary>
    Public Sub ReapplyCultures()
        If Not String.IsNullOrEmpty(_culture) Then
            SetCulture(_culture, CultureSource)
        End If
        If Not String.IsNullOrEmpty(_uiCulture) Then
            SetUICulture(_uiCulture, UICultureSource)
        End If
    End Sub

    ''' <summary>
    ''' Formats 31 Dec 2010 as a short date in the current culture. "31/12/2010" gives True;
    ''' "12/31/2010" or "2010/12/31" gives False.
    ''' </summary>
    Public Shared Function UsesDayFirstFormat() As Boolean
        Dim testDate As New DateTime(2010, 12, 31)
        Dim shortDate As String = testDate.ToShortDateString()
        Return shortDate.StartsWith("31")
    End Function

End Class
