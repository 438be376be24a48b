''' <summary>
''' The name of the Windows version ("Windows XP", "Windows Server 2003", "Windows Server 2008",
''' "Windows Vista", "Windows 7") and its edition ("Professional", "Home Premium", "Home Premium N",
''' "Starter", "Home", "Home Basic", ...). Another system gets its own version text and no edition.
''' </summary>
Public Module OSInfo

    Private Const CurrentVersionKey As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
    Private Const ProductOptionsKey As String = "SYSTEM\CurrentControlSet\Control\ProductOptions"

    Public ReadOnly Property Name() As String
        Get
            Dim os As OperatingSystem = Environment.OSVersion
            If os.Platform <> PlatformID.Win32NT Then Return os.VersionString

            Dim workstation As Boolean = (ProductType() = "WINNT")
            Select Case os.Version.Major & "." & os.Version.Minor
                Case "5.1"
                    Return "Windows XP"
                Case "5.2"
                    If workstation Then Return "Windows XP"
                    Return "Windows Server 2003"
                Case "6.0"
                    If workstation Then Return "Windows Vista"
                    Return "Windows Server 2008"
                Case "6.1"
                    If workstation Then Return "Windows 7"
                    Return "Windows Server 2008"
                Case Else
                    Return "Windows " & os.Version.ToString(2)
            End Select
        End Get
    End Property

    Public ReadOnly Property Edition() As String
        Get
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return ""

            ' Vista and later name the edition in one word ("HomePremiumN"); the words are spaced.
            Dim editionId As String = ReadValue(CurrentVersionKey, "EditionID")
            If editionId.Length > 0 Then
                Dim spaced As New System.Text.StringBuilder
                For i As Integer = 0 To editionId.Length - 1
                    If i > 0 AndAlso Char.IsUpper(editionId(i)) Then spaced.Append(" ")
                    spaced.Append(editionId(i))
                Next
                Return spaced.ToString
            End If

            ' Windows XP and Server 2003 have no EditionID.
            If ProductType() = "WINNT" Then
                If ReadValue(ProductOptionsKey, "ProductSuite").Contains("Personal") Then Return "Home"
                Return "Professional"
            End If
            Return ""
        End Get
    End Property

    Private Function ProductType() As String
        Return ReadValue(ProductOptionsKey, "ProductType").ToUpper
    End Function

    Private Function ReadValue(ByVal keyPath As String, ByVal valueName As String) As String
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath, False)
        If key Is Nothing Then Return ""
        Try
            Dim value As Object = key.GetValue(valueName)
            If value Is Nothing Then Return ""
            If TypeOf value Is String() Then Return String.Join(" ", CType(value, String()))
            Return value.ToString
        Finally
            key.Close()
        End Try
    End Function

End Module
