''' <summary>
''' The product licence key check (LicenseKey): a key is product-datecode-data, split on "-". The
''' keys here are built from that format only; none is valid, and no character table is read. A
''' key refused only by its check digits is not built: its check digits and the client code's
''' checksum both go through the hidden character table, so no key is known to fail there alone.
''' </summary>
Public Class LicenceKeyTests

    Private Shared Function NewKey(ByVal clientCode As String, ByVal keyText As String) As LicenseKey
        Dim key As New LicenseKey("CEG3")
        ' The licence data goes in before the key, as ProductLicenceSetting does.
        key.SetLicenseData(clientCode)
        key.StringValue = keyText
        Return key
    End Function

    ''' <summary>One of the key's own checks (Protected), as Validate calls it.</summary>
    Private Shared Function Check(ByVal key As LicenseKey, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(LicenseKey).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(key, args)
    End Function

    <Fact>
    Public Sub MalformedKeyIsRefused()
        ' Two parts instead of three: no expiry date can be read.
        Dim key As LicenseKey = NewKey("DEMO", "CEG3-QQQQQQQ")
        Assert.Null(Check(key, "ParseExpiryDate"))
        Assert.False(key.IsValid())
        Assert.False(key.Authorised())

        ' The Setup Assistant's Product Licence task checks the same way.
        Dim message As String = ""
        Assert.False(LicenceService.CheckLicence("DEMO", "CEG3", "CEG3-QQQQQQQ", "", "5", message))
        Assert.Equal("The client code or product licence key is invalid", message)
    End Sub

    <Fact>
    Public Sub KeyForAnotherProductIsRefused()
        Dim key As LicenseKey = NewKey("DEMO", "CEG2-QQQQQQQ-QQQQQQQQQQ")
        Assert.False(CBool(Check(key, "ValidateProduct")))
        Assert.False(key.IsValid())
        ' The product part is compared exactly, case included.
        Assert.True(CBool(Check(NewKey("DEMO", "CEG3-QQQQQQQ-QQQQQQQQQQ"), "ValidateProduct")))
        Assert.False(CBool(Check(NewKey("DEMO", "ceg3-QQQQQQQ-QQQQQQQQQQ"), "ValidateProduct")))
    End Sub

    <Fact>
    Public Sub WrongDateCodeIsRefused()
        Dim key As LicenseKey = NewKey("DEMO", "CEG3-QQQQQQQ-QQQQQQQQQQ")
        ' 15 June 2030: 15*11 + 6*7 + 2030*3 = 6297, so its date code is 97. The key's last two
        ' date-code characters are the same character, so they read as one digit twice, never 97.
        Assert.Equal("97", Check(key, "ComputeDateCode", 2030, 6, 15))
        Assert.False(CBool(Check(key, "ValidateExpiryDate", New DateTime(2030, 6, 15))))
        Assert.False(key.IsValid())
    End Sub

End Class
