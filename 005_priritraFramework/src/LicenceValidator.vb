' Checks a 38-character dashed licence key against stored key parts. Setting StringValue or
' calling Authorised runs checkAuthentication, which splits the key into an 8-character serial and
' a 24-character body. It then runs four checks in turn, each comparing a checksum of a different
' combination of key parts with two 3-character slots of the body chosen by serial characters.
' ComputeChecksum, CharToValue and unprep all map characters by their position in the shared
' CharTable, and the result of the check is kept in IsValid.
Imports priritra.Framework.ConfigurationManager

Friend NotInheritable Class LicenceValidator
	Inherits ConfigKey

	Protected KeyPartOne As String
	Protected KeyPartTwo As String
	Protected KeyPartThree As String
	Public KeyPartFour As String
	Public LicenceKey As String
	Protected IsValid As Boolean
	Protected CharTable() As Char = New Char() {"S"c, "9"c, "I"c, "1"c, "M"c, "!"c, "N"c, "G"c, "0"c, "*"c, "A"c, "+"c, "R"c, "5"c, "E"c, "?"c, "T"c, "3"c, "4"c, "H"c, "="c, "7"c, "P"c, "D"c, "8"c, "K"c, "2"c, "V"c, "J"c, "C"c, "Q"c, "U"c, "L"c, "F"c, "Y"c, "Z"c, "X"c, "6"c, "W"c, "B"c}
	''' <summary>
	''' Holds as many weights as CharTable has characters, so any table index, and any of the at
	''' most 40 digits kept by ComputeChecksum, has a weight.
	''' </summary>
	Protected WeightTable() As Integer = New Integer() {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41, 43, 47, 53, 59, 61, 67, 71, 73, 79, 83, 89, 97, 101, 103, 107, 109, 113, 127, 131, 137, 139, 149, 151, 157, 163, 167, 173, 179}


	Public Sub New(ByVal pKeyPartOne As String, ByVal pKeyPartTwo As String, ByVal pKeyPartThree As String)
		KeyPartOne = pKeyPartOne
		KeyPartTwo = pKeyPartTwo
		KeyPartThree = pKeyPartThree
	End Sub

	''' <summary>
	''' The first pass appends a weighted number for each known character; the second pass sums the
	''' resulting digits with their own weights.
	''' </summary>
	Protected Function ComputeChecksum(ByVal pInput As String) As String
		Dim lOutput As String = ""

		Dim lChar As Char
		Dim lStartPos As Integer
		Dim lValueInTable As Integer
		Dim lFinalNumber As Integer

		If pInput Is Nothing Then
			pInput = ""
		End If

		For lStartPos = 0 To pInput.Length - 1
			lChar = pInput(lStartPos)
			lValueInTable = Array.IndexOf(CharTable, lChar)
			' Characters missing from CharTable add nothing to the digit string.
			If lValueInTable >= 0 Then
				lOutput = lOutput & ((CharToValue(lChar) + 1) * WeightTable(lValueInTable)).ToString
			End If
		Next

		' Keeping at most 40 digits keeps WeightTable indexes in range in the second pass; an
		' empty string becomes "0", so its sum is 0.
		If lOutput.Length > 40 Then
			lOutput = Right(lOutput, 40)
		ElseIf lOutput.Length = 0 Then
			lOutput = "0"
		End If

		lValueInTable = -1
		lFinalNumber = 0
		For Each lChar In lOutput
			lValueInTable += 1
			lFinalNumber = lFinalNumber + (CInt(lChar.ToString) * WeightTable(lValueInTable))
		Next
		' Sums are cut to two or three digits, e.g. 1234 gives "234", 47 gives "47", 5 gives "05"
		' and 0 gives "00".
		If lFinalNumber > 99 Then
			Return Right(CType(lFinalNumber, String), 3)
		ElseIf lFinalNumber > 9 Then
			Return Right(CType(lFinalNumber, String), 2)
		ElseIf lFinalNumber > 0 Then
			Return "0" & lFinalNumber.ToString
		End If

		Return "00"
	End Function

	Protected Function CharToValue(ByVal pChar As Char) As Integer
		Dim lValueInTable As Decimal
		lValueInTable = System.Array.IndexOf(CharTable, pChar)
		' The table index divided by 4 and truncated gives a digit from 0 to 9, e.g. index 9 gives
		' 2; a missing character's -1 gives -0.25, which truncates to 0.
		Return System.Convert.ToInt32(Decimal.Truncate(lValueInTable / 4))
	End Function

	''' <summary>
	''' Turns each character into one digit, so a 3-character slot becomes a 3-digit string that can
	''' be compared with a checksum.
	''' </summary>
	Private Function unprep(ByVal pInput As String) As String
		Dim lChar As Char
		Dim lStartPos As Integer
		Dim lOutput As String = ""

		For lStartPos = 0 To pInput.Length - 1
			lChar = pInput(lStartPos)
			lOutput = lOutput & CharToValue(lChar).ToString
		Next
		Return lOutput

	End Function

	Public Function GetKeyPartTwo() As String
		Return KeyPartTwo
	End Function

	Public Sub SetKeyPartTwo(ByVal pKeyPartTwo As String)
		KeyPartTwo = pKeyPartTwo
	End Sub

	Public Overrides Property StringValue() As String
		Get
			Return LicenceKey
		End Get
		Set(ByVal value As String)
			' Assigning a key checks it at once, so IsValid always follows the latest key.
			LicenceKey = value
			checkAuthentication()
		End Set
	End Property

	Private Sub checkAuthentication()
		Dim lResult As Boolean = True
		Dim checksumValue As String
		Dim licenceValue As String
		Dim serialValue As String
		Dim serialNumber As String = ""
		Dim licenceString As String = ""

		If LicenceKey.Length <> 38 Then lResult = False

		'positional dash check
		If lResult Then
			If CType(LicenceKey.Chars(2), String) <> "-" Or CType(LicenceKey.Chars(8), String) <> "-" Or CType(LicenceKey.Chars(14), String) <> "-" Or CType(LicenceKey.Chars(20), String) <> "-" Or CType(LicenceKey.Chars(26), String) <> "-" Or CType(LicenceKey.Chars(32), String) <> "-" Then lResult = False
		End If

		If lResult Then
			' The serial is made of characters 0–1, 3–7 and 9; the body is the 24 characters
			' between the dashes from position 10 on, giving eight 3-character slots.
			serialNumber = LicenceKey.Substring(0, 2) & LicenceKey.Substring(3, 5) & LicenceKey.Substring(9, 1)
			licenceString = LicenceKey.Substring(10, 4) & LicenceKey.Substring(15, 5) & LicenceKey.Substring(21, 5) & LicenceKey.Substring(27, 5) & LicenceKey.Substring(33, 5)
			checksumValue = ComputeChecksum(KeyPartOne + GetKeyPartTwo() + KeyPartFour)
			' A serial value v selects the slot starting at (v-1)*3, so only values 1 to 8 land
			' inside the body; other values make Substring throw, which Authorised turns into
			' invalid.
			licenceValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(0)) - 1) * 3, 3))
			serialValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(5)) - 1) * 3, 3))
			lResult = HashCheck(checksumValue, licenceValue, serialValue)
		End If

		' Each later check runs only if the earlier ones passed; across the four checks each of
		' the eight serial characters picks a slot exactly once.
		If lResult Then
			checksumValue = ComputeChecksum(KeyPartThree + GetKeyPartTwo() + KeyPartFour)
			licenceValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(1)) - 1) * 3, 3))
			serialValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(7)) - 1) * 3, 3))
			lResult = HashCheck(checksumValue, licenceValue, serialValue)
		End If

		If lResult Then
			checksumValue = ComputeChecksum(KeyPartThree + KeyPartOne + KeyPartFour)
			licenceValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(3)) - 1) * 3, 3))
			serialValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(6)) - 1) * 3, 3))
			lResult = HashCheck(checksumValue, licenceValue, serialValue)
		End If

		If lResult Then
			checksumValue = ComputeChecksum(KeyPartThree + KeyPartOne + GetKeyPartTwo())
			licenceValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(2)) - 1) * 3, 3))
			serialValue = unprep(licenceString.Substring((CharToValue(serialNumber.Chars(4)) - 1) * 3, 3))
			lResult = HashCheck(checksumValue, licenceValue, serialValue)
		End If

		IsValid = lResult
	End Sub

	''' <summary>
	''' The check runs again on every call, so changes to KeyPartTwo or KeyPartFour are taken into
	''' account; any exception, such as one from a short or Nothing key, counts as not authorised.
	''' </summary>
	Public Overrides Function Authorised() As Boolean
		Try
			checkAuthentication()
		Catch Ex As Exception
			IsValid = False
		End Try
		Return IsValid
	End Function

	Private Function HashCheck(ByVal pNew As String, ByVal pLicence As String, ByVal pSerial As String) As Boolean
		' True only when the checksum and both decoded slots are identical strings.
		Return pNew = pLicence And pLicence = pSerial
	End Function

End Class
