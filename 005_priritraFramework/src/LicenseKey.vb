''' <summary>
''' Checks a license key made of three dash-separated parts, a product code, a seven-character
''' middle part and a ten-character payload, and exposes its expiry. Assigning StringValue stores
''' the key and runs Validate at once: it parses the expiry from the payload, then checks the date
''' code, the check digits and the product code, and only a key passing all four is valid and keeps
''' its date. Check digits come from the license data, which is not revalidated when it changes, so
''' SetLicenseData must come before StringValue.
''' </summary>
Friend NotInheritable Class LicenseKey
    Inherits priritra.Framework.ConfigurationManager.ConfigKey

    ''' <summary>
    ''' Shared by every instance; IsPerpetual compares the validated expiry with it, so it must be
    ''' assigned before keys are asked about it.
    ''' </summary>
    Public Shared PerpetualDate As DateTime

    Protected _productId As String
    Protected _validFlag As Boolean
    Protected _validatedValue As Object = Nothing
    Protected _licenseData As String
    Protected _rawValue As String = ""
    Protected _alphabet As Char()
    ''' <summary>
    ''' _weights holds the 40 primes from 3 to 179; the checksum indexes it first by alphabet
    ''' position and then by digit position, up to 40 digits.
    ''' </summary>
    Protected _weights As Integer()
    Protected _randomSource As Random

    Public Sub New(ByVal productCode As String)

        ' Initialise Table for encoding the string into numbers
        _alphabet = "<LICENSE_KEY_ALPHABET>".ToCharArray()
        ' int array. less chances of a collision when multiplied by a int array
        _weights = New Integer() {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, _
                                  37, 41, 43, 47, 53, 59, 61, 67, 71, 73, _
                                  79, 83, 89, 97, 101, 103, 107, 109, 113, 127, _
                                  131, 137, 139, 149, 151, 157, 163, 167, 173, 179}
        Me._productId = productCode
        _licenseData = ""
        StringValue = ""
    End Sub

    ''' <summary>
    ''' Each license data character found in the alphabet appends the digits of (its digit value +
    ''' 1) times the weight at its alphabet position; other characters are skipped. Only the last 40
    ''' digits are kept, or '0' if none, and each digit is multiplied by the weight at its position
    ''' and summed. The sum's last two digits become the result: 1205 gives 5, 7 gives 7, 0 gives 0,
    ''' so it is always 0 to 99.
    ''' </summary>
    Protected Function ComputeChecksum() As Integer

        Dim val As Integer = 0, res As Integer
        Dim c As Char
        Dim index As Integer
        Dim encodeString As String = ""

        If _licenseData Is Nothing Then
            _licenseData = ""
        End If

        For Each c In _licenseData

            index = Array.IndexOf(_alphabet, c)
            If index >= 0 Then
                encodeString = encodeString & ((GetAlphabetIndex(c) + 1) * _weights(index)).ToString()
            End If
        Next

        ' take the last 40 characters only.
        If encodeString.Length > 40 Then
            encodeString = Right(encodeString, 40)
        Else
            ' No string data provided.
            If encodeString.Length = 0 Then
                encodeString = "0"
            End If
        End If

        index = -1
        val = 0

        For Each c In encodeString
            index = index + 1
            val = val + CInt(c.ToString()) * _weights(index)
        Next

        If (val > 9) Then
            res = Right(val, 2)
        ElseIf (val > 0) Then
            res = "0" + val.ToString()
        Else
            res = "00"
        End If
        Return res
    End Function

    Protected Function ComputeCheckDigits() As String
        Return ComputeChecksum().ToString.PadLeft(2, "0"c)
    End Function

    ''' <summary>
    ''' Checks stop at the first failure; any failure, including a date that does not parse, clears
    ''' both the flag and the stored date.
    ''' </summary>
    Protected Sub Validate()
        Dim expiry As Object = ParseExpiryDate()
        Dim keyValid As Boolean = True

        If Not TypeOf expiry Is DateTime Then
            keyValid = False
        ElseIf Not ValidateExpiryDate(CDate(expiry)) Then
            keyValid = False
        ElseIf Not ValidateCheckDigits() Then
            keyValid = False
        ElseIf Not ValidateProduct() Then
            keyValid = False
        End If

        If keyValid Then
            _validFlag = True
            _validatedValue = expiry
        Else
            _validFlag = False
            _validatedValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the default False unless the first part equals the constructor's product code
    ''' exactly.
    ''' </summary>
    Protected Function ValidateProduct() As Boolean
        Dim strArray() As String
        Dim strKey As String

        strArray = StringValue.Split("-".ToCharArray())

        If strArray.Length = 3 Then
            'Product Code
            strKey = strArray(0)

            If strKey = _productId Then
                ValidateProduct = True
            End If
        End If
    End Function

    ''' <summary>
    ''' The last two characters of the middle part, mapped to digits, must equal the date code of
    ''' the parsed expiry.
    ''' </summary>
    Protected Function ValidateExpiryDate(ByVal expiry As DateTime) As Boolean
        Dim strArray() As String
        Dim str As String

        ' Get the indiviual key strings.
        strArray = StringValue.Split("-".ToCharArray())
        ' String array must be Key, Date-code, Product-code
        If strArray.Length = 3 Then
            str = strArray(1)

            If str.Length = 7 Then
                Dim decoded As String = EncodeDigits(Right(str, 2))
                Dim expected As String = ComputeDateCode(expiry.Year, expiry.Month, expiry.Day)
                If decoded = expected Then
                    ValidateExpiryDate = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The first two middle characters each give a position in the payload; the payload characters
    ''' there, mapped to digits and joined, must equal the two-character checksum of the license
    ''' data.
    ''' </summary>
    Protected Function ValidateCheckDigits() As Boolean
        Dim strArray() As String
        Dim str As String

        strArray = StringValue.Split("-".ToCharArray())

        If strArray.Length = 3 Then
            str = strArray(1)

            If str.Length = 7 Then
                Dim d1 As Integer = GetAlphabetIndex(str(0))
                Dim d2 As Integer = GetAlphabetIndex(str(1))
                Dim productPart As String = strArray(2)

                If productPart.Length = 10 Then
                    Dim first As String = EncodeDigits(productPart.Substring(d1, 1))
                    Dim second As String = EncodeDigits(productPart.Substring(d2, 1))
                    Dim check As String = first & second
                    Dim expected As String = ComputeCheckDigits()
                    If check = expected Then
                        ValidateCheckDigits = True
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Middle characters three to five give where the four-character year and the two-character
    ''' month and day start in the payload. A start that cannot fit leaves its text empty, IsNumeric
    ''' fails and the result stays Nothing. DateSerial rolls an out-of-range month or day forward
    ''' instead of failing.
    ''' </summary>
    Protected Function ParseExpiryDate() As Object
        Dim result As Object = Nothing
        Dim strArray() As String
        Dim str As String

        strArray = StringValue.Split("-".ToCharArray())

        If strArray.Length = 3 Then
            str = strArray(1)

            If str.Length = 7 Then
                Dim yearPos As Integer = GetAlphabetIndex(str(2))
                Dim monthPos As Integer = GetAlphabetIndex(str(3))
                Dim dayPos As Integer = GetAlphabetIndex(str(4))
                Dim productPart As String = strArray(2)

                If productPart.Length = 10 Then
                    Dim yearText As String = ""
                    If yearPos <= 6 Then
                        yearText = EncodeDigits(productPart.Substring(yearPos, 4))
                    End If
                    Dim monthText As String = ""
                    If monthPos <= 8 Then
                        monthText = EncodeDigits(productPart.Substring(monthPos, 2))
                    End If
                    Dim dayText As String = ""
                    If dayPos <= 8 Then
                        dayText = EncodeDigits(productPart.Substring(dayPos, 2))
                    End If

                    If IsNumeric(yearText) And IsNumeric(monthText) And IsNumeric(dayText) Then
                        result = DateSerial(CInt(yearText), CInt(monthText), CInt(dayText))
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Weights day, month and year by 11, 7 and 3 and keeps the last two digits: day 10, month 5,
    ''' year 100 give 110 + 35 + 300 = 445, so '45'. A total under 10 gives '99'.
    ''' </summary>
    Protected Function ComputeDateCode(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As String

        Dim res As Integer
        res = day * 11 + month * 7 + year * 3

        If res > 9 Then
            ComputeDateCode = Right(res.ToString(), 2)
        Else
            ComputeDateCode = "99"
        End If
    End Function

    ''' <summary>
    ''' Alphabet position divided by four and truncated, so positions 0 to 3 give 0 and 8 to 11 give
    ''' 2; a character not in the alphabet (-1) also gives 0.
    ''' </summary>
    Protected Function GetAlphabetIndex(ByVal c As Char) As Integer
        Dim res As Decimal

        ' Calculations on decimals to prevent precision problems.
        res = Array.IndexOf(_alphabet, c)
        res = res / 4
        Return Convert.ToInt32(Math.Truncate(res))

    End Function

    Protected Function EncodeDigits(ByVal valString As String) As String
        Dim c As Char
        Dim decodeString As String = ""

        For Each c In valString
            decodeString = decodeString & GetAlphabetIndex(c).ToString()
        Next

        Return decodeString
    End Function

    ''' <summary>
    ''' An invalid key holds Nothing, which CDate turns into the default date rather than an error.
    ''' </summary>
    Public Function GetExpiryDate() As DateTime
        Return CDate(_validatedValue)
    End Function

    Public Function GetExpiryText() As String
        If IsPerpetual() Then
            Return "Perpetual"
        Else
            Return GetExpiryDate().ToShortDateString
        End If
    End Function

    Public Function IsPerpetual() As Boolean
        Return GetExpiryDate() = PerpetualDate
    End Function

    Public Function GetLicenseData() As String
        Return _licenseData
    End Function

    Public Sub SetLicenseData(ByVal value As String)
        Me._licenseData = value
    End Sub

    Public Function IsValid() As Boolean
        Return _validFlag
    End Function

    Public Function IsExpired() As Boolean
        Dim result As Boolean = False
        If IsValid() And Not IsPerpetual() Then
            result = GetExpiryDate() < Today
        End If
        Return result
    End Function

    ''' <summary>
    ''' Also true for a date already past, since it only compares with today plus 14 days.
    ''' </summary>
    Public Function IsExpiringSoon() As Boolean
        Dim result As Boolean = False
        If IsValid() And Not IsPerpetual() Then
            result = GetExpiryDate() < Today.AddDays(14)
        End If
        Return result
    End Function

    Public Overrides Property StringValue() As String
        Get
            Return _rawValue
        End Get
        Set(ByVal value As String)
            _rawValue = value
            Validate()
        End Set
    End Property

    ''' <summary>
    ''' Authorises only a valid key whose date is not before today; a perpetual key never counts as
    ''' expired.
    ''' </summary>
    Public Overrides Function Authorised() As Boolean
        Return _validFlag And (Not IsExpired())
    End Function

End Class
